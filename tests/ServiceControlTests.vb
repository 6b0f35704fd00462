''' <summary>
''' These tests exercise the service status tab of the monitor window against a service that is
''' registered by running InstallUtil under mono. The constructor and Dispose both delete the record
''' file that InstallUtil writes through SERVICE_RECORD, so an install never carries over into the
''' next test. Dispose also closes the window and, if the lock file exists, runs kill on the process
''' id read from it. One test installs the service, checks that it shows as stopped, starts it,
''' checks that the event log appears, and stops it again. The other test installs and then
''' uninstalls, and expects only the install button to be enabled.
''' </summary>
Public Class ServiceControlTests
    Implements IDisposable

    Private ReadOnly LockFile As String = Path.Combine(Application.StartupPath, "SQLBackupService.lock")
    Private window As Form

    Public Sub New()
        File.Delete(RecordFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If window IsNot Nothing Then window.Dispose()
        If File.Exists(LockFile) Then Diagnostics.Process.Start("kill", File.ReadAllText(LockFile).Trim()).WaitForExit()
        File.Delete(RecordFile)
    End Sub

    <Fact>
    Public Sub TheStatusTabStartsAndStopsTheInstalledService()
        Assert.Equal(0, RunInstallUtil("SQLBackupSrvs.exe"))
        File.Delete(EventLogFile)
        window = Open()

        Assert.Equal("INSTALLED", Text(window, "txtService"))
        Assert.Equal("STOPPED", Text(window, "txtStatus"))
        Assert.True(Ctl(Of Button)(window, "btnStartService").Enabled)
        Assert.False(Ctl(Of Button)(window, "btnStopService").Enabled)

        Click(window, "btnStartService")
        Assert.Equal("RUNNING", Text(window, "txtStatus"))
        Assert.True(Ctl(Of Button)(window, "btnStopService").Enabled)
        Assert.True(File.Exists(EventLogFile))

        Click(window, "btnStopService")
        Assert.Equal("STOPPED", Text(window, "txtStatus"))
        Assert.True(Ctl(Of Button)(window, "btnStartService").Enabled)
    End Sub

    <Fact>
    Public Sub AnUninstalledServiceIsNotInstalled()
        Assert.Equal(0, RunInstallUtil("SQLBackupSrvs.exe"))
        Assert.Equal(0, RunInstallUtil("SQLBackupSrvs.exe -u"))
        window = Open()

        Assert.Equal("NOT INSTALLED", Text(window, "txtService"))
        Assert.Equal("NOT INSTALLED", Text(window, "txtServiceStatus"))
        Assert.True(Ctl(Of Button)(window, "btnInstallService").Enabled)
        Assert.False(Ctl(Of Button)(window, "btnUninstallService").Enabled)
    End Sub

End Class
