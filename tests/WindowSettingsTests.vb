''' <summary>
''' These tests check how the monitor window loads and saves sqlbakconf.xml. Every opened window is
''' tracked so that Dispose can close it, and Dispose then deletes the config file. Fields and
''' Elements pair each text box with its config element by position. For each of tabs 1 to 3, the
''' tests type distinct values into all ten fields, including &amp; and &lt;, click that tab's
''' Apply, and expect a new window to show every value again. A folder placed at the config path
''' makes saving fail, and a 200 ms timer closes and records any other form that opens during the
''' click. The last test checks that each Apply button turns off when its tab is shown and back on
''' after an edit there.
''' </summary>
Public Class WindowSettingsTests
    Implements IDisposable

    Private ReadOnly forms As New List(Of Form)

    Private Function OpenWindow() As Form
        Dim f As Form = Window.Open()
        forms.Add(f)
        Return f
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In forms
            f.Dispose()
        Next
        File.Delete(ConfigFile)
    End Sub

    <Fact>
    Public Sub LoadFillsEveryFieldFromTheConfigFile()
        Dim values As String() = {"13:45", "sqlhost", "sa", "secret", "/var/bak", "ftphost", "ftpuser", "ftppass", "2121", "/up"}
        WriteConfig(values)

        Dim f As Form = OpenWindow()

        For i As Integer = 0 To Fields.Length - 1
            Assert.Equal(values(i), Text(f, Fields(i)))
        Next
    End Sub

    <Fact>
    Public Sub ApplyOnEachTabSavesAllFieldsForTheNextWindow()
        ' Tab index, its Apply button and a field of that tab.
        For Each tab As Object() In {New Object() {1, "Apply_Button2", "txtMachine"},
                                     New Object() {2, "Apply_Button", "txtFTPServer"},
                                     New Object() {3, "Apply_Button3", "txtProcessTime"}}
            File.Delete(ConfigFile)
            Dim f As Form = OpenWindow()
            SelectTab(f, tab(0))
            Dim values As String() = {"0" & tab(0) & ":30", "sql" & tab(0), "user" & tab(0), "p&w<" & tab(0), "/bak" & tab(0),
                                      "ftp" & tab(0), "fuser" & tab(0), "fpw" & tab(0), "21" & tab(0), "/dest" & tab(0)}
            For i As Integer = 0 To Fields.Length - 1
                Type(f, Fields(i), values(i))
            Next
            Click(f, tab(1))

            Dim reopened As Form = OpenWindow()
            For i As Integer = 0 To Fields.Length - 1
                Assert.Equal(values(i), Text(reopened, Fields(i)))
            Next
        Next
    End Sub

    <Fact>
    Public Sub ApplyThatCannotWriteTheConfigFileSaysSo()
        ' A folder stands where the file would be written.
        Directory.CreateDirectory(ConfigFile)
        Try
            Dim f As Form = OpenWindow()
            SelectTab(f, 1)
            Type(f, "txtMachine", "sqlhost")
            Dim shown As New List(Of String)
            Dim closer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each other As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot f).ToList()
                                            shown.Add(other.Text)
                                            other.Close()
                                        Next
                                    End Sub
            closer.Start()
            Click(f, "Apply_Button2")
            closer.Stop()

            Assert.NotEmpty(shown)
        Finally
            Directory.Delete(ConfigFile)
        End Try
    End Sub

    <Fact>
    Public Sub ApplyGoesOffWhenItsTabIsShownAndOnAfterAnEditThere()
        WriteConfig("13:45", "sqlhost", "sa", "secret", "/var/bak", "ftphost", "ftpuser", "ftppass", "21", "/up")
        Dim f As Form = OpenWindow()

        For Each tab As Object() In {New Object() {1, "Apply_Button2", "txtUsername", "dba"},
                                     New Object() {2, "Apply_Button", "txtFTPPort", "2121"},
                                     New Object() {3, "Apply_Button3", "txtProcessTime", "14:00"}}
            Dim apply As Button = Ctl(Of Button)(f, tab(1))
            Assert.True(apply.Enabled)
            SelectTab(f, tab(0))
            Assert.False(apply.Enabled)
            Type(f, tab(2), tab(3))
            Assert.True(apply.Enabled)
        Next
    End Sub

End Class
