Public Class SqlBackupTests
    Implements IDisposable

    Private ReadOnly data As String = NewFolder()
    Private ReadOnly bak As String = NewFolder()
    Private ReadOnly sql As New SqlServerStub.Server("sa", "se&cret<", data)
    Private ReadOnly machine As String = "127.0.0.1," & sql.Start(0)
    Private ReadOnly random As New Random

    Public Sub Dispose() Implements IDisposable.Dispose
        sql.Stop()
    End Sub

    Private Function NewDatabase(name As String) As Byte()
        ' 4999 as upper bound gives 5000 bytes; random content makes each backup's bytes match
        ' only its own database.
        Dim bytes(4999) As Byte
        random.NextBytes(bytes)
        File.WriteAllBytes(Path.Combine(data, name & ".mdf"), bytes)
        Return bytes
    End Function

    <Fact>
    Public Sub AtTheProcessTimeTwoUserDatabasesAreBackedUp()
        Dim a As Byte() = NewDatabase("a")
        Dim b As Byte() = NewDatabase("b")
        NewDatabase("c")

        ' Values follow Elements' order: processtime is this minute so the one timer run acts, and
        ' the five empty values leave FTP unset.
        RunOnce(ThisMinute(), machine, "sa", "se&cret<", bak, "", "", "", "", "")

        ' With no FTP settings the service then renames each .dat to .bkf.
        Assert.Equal({"a_" & DateSuffix & ".bkf", "b_" & DateSuffix & ".bkf"},
                     Directory.GetFiles(bak).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal(a, File.ReadAllBytes(Path.Combine(bak, "a_" & DateSuffix & ".bkf")))
        Assert.Equal(b, File.ReadAllBytes(Path.Combine(bak, "b_" & DateSuffix & ".bkf")))
    End Sub

    <Fact>
    Public Sub WithAWrongSqlPasswordNothingIsBackedUpAndTheLogSaysWhy()
        NewDatabase("a")

        Dim log As String = RunOnce(ThisMinute(), machine, "sa", "wrong", bak, "", "", "", "", "")

        Assert.Empty(Directory.GetFiles(bak))
        Assert.Contains("Login failed for user 'sa'.", log)
    End Sub

End Class
