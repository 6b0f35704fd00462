''' <summary>
''' These tests fire the service timer once with only a backup folder configured. At the process
''' time, with no SQL or FTP settings, sales.dat becomes sales_DateSuffix.bkf, notes.txt stays as it
''' is, and the log reports invalid SQL information. When the process time is two minutes away, the
''' file stays unchanged and the log never says processing.
''' </summary>
Public Class ServiceTests

    <Fact>
    Public Sub AtTheProcessTimeWithoutSqlOrFtpSettingsTheBackupsAreRenamed()
        Dim bak As String = NewFolder()
        File.WriteAllText(Path.Combine(bak, "sales.dat"), "s")
        File.WriteAllText(Path.Combine(bak, "notes.txt"), "n")

        Dim log As String = RunOnce(ThisMinute(), "", "", "", bak, "", "", "", "", "")

        Assert.Equal({"notes.txt", "sales_" & DateSuffix & ".bkf"},
                     Directory.GetFiles(bak).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Contains("invalid information in the SQL configuration", log)
    End Sub

    <Fact>
    Public Sub AtAnotherMinuteNothingChanges()
        Dim bak As String = NewFolder()
        File.WriteAllText(Path.Combine(bak, "sales.dat"), "s")

        Dim log As String = RunOnce(Now.AddMinutes(2).ToString("HH:mm"), "", "", "", bak, "", "", "", "", "")

        Assert.True(File.Exists(Path.Combine(bak, "sales.dat")))
        Assert.DoesNotContain("processing", log)
    End Sub

End Class
