' Drives frmMaster as a user does: opens it, finds its controls by name, selects its tabs,
' types into its fields and clicks its buttons.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Window

    Friend ReadOnly ConfigFile As String = Path.Combine(Application.StartupPath, "sqlbakconf.xml")

    Friend ReadOnly Fields As String() = {"txtProcessTime", "txtMachine", "txtUsername", "txtPassword", "txtSourceDir",
                                          "txtFTPServer", "txtFTUser", "txtFTPPassword", "txtFTPPort", "txtDestDir"}

    Friend ReadOnly Elements As String() = {"processtime", "sqlmachine", "sqlusername", "sqlpassword", "backupdir",
                                            "ftpmachine", "ftpusername", "ftppassword", "ftpport", "ftpdestdir"}

    ''' <summary>The stand-in Windows folder, the current folder of the README's start command.</summary>
    Friend ReadOnly WindowsFolder As String = Path.GetFullPath(Path.Combine(Application.StartupPath, "../../../../stubs/windows"))

    ''' <summary>Where the stand-in InstallUtil records services for these tests.</summary>
    Friend ReadOnly RecordFile As String = Path.Combine(Application.StartupPath, "services.txt")

    Friend Function Open() As Form
        Environment.CurrentDirectory = WindowsFolder
        Environment.SetEnvironmentVariable("SERVICE_RECORD", RecordFile)
        Dim f As New WinSrvsMonitor.frmMaster
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Runs InstallUtil of the stand-in Windows folder in the tests' folder, as srv.bat does.</summary>
    Friend Function RunInstallUtil(args As String) As Integer
        Environment.SetEnvironmentVariable("SERVICE_RECORD", RecordFile)
        Dim run As New Diagnostics.ProcessStartInfo("mono", Path.Combine(WindowsFolder, "Microsoft.NET/Framework/v4.0.30319/InstallUtil.exe") & " " & args)
        run.UseShellExecute = False
        run.WorkingDirectory = Application.StartupPath
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(run)
        p.WaitForExit()
        Return p.ExitCode
    End Function

    Friend Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return DirectCast(f.Controls.Find(name, True)(0), T)
    End Function

    Friend Function Text(f As Form, name As String) As String
        Return Ctl(Of Control)(f, name).Text
    End Function

    Friend Sub Type(f As Form, name As String, value As String)
        Ctl(Of TextBox)(f, name).Text = value
        Application.DoEvents()
    End Sub

    Friend Sub SelectTab(f As Form, index As Integer)
        Ctl(Of TabControl)(f, "tabContrl").SelectedIndex = index
        Application.DoEvents()
    End Sub

    Friend Sub Click(f As Form, name As String)
        Ctl(Of Button)(f, name).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Writes sqlbakconf.xml with the given values, escaped, in the order of Elements.</summary>
    Friend Sub WriteConfig(ParamArray values As String())
        Dim xml As String = "<?xml version=""1.0""?><config><params>"
        For i As Integer = 0 To Elements.Length - 1
            xml &= "<" & Elements(i) & ">" & Security.SecurityElement.Escape(values(i)) & "</" & Elements(i) & ">"
        Next
        File.WriteAllText(ConfigFile, xml & "</params></config>")
    End Sub

End Module
