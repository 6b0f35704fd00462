' Stand-in for System.ServiceProcess.ServiceController, for a machine with no Windows service
' manager: only what the window calls. A service is installed when the stand-in InstallUtil has
' recorded it (the file that the SERVICE_RECORD setting names, else services.txt in the current
' folder, stubs/windows for the window). Start runs the recorded exe under mono-service with the
' lock file <ServiceName>.lock beside the exe; the service runs while the process whose id that
' file holds lives, and Stop sends that process SIGTERM, so its OnStop runs.

Public Enum ServiceControllerStatus
    Stopped = 1
    StartPending = 2
    StopPending = 3
    Running = 4
    ContinuePending = 5
    PausePending = 6
    Paused = 7
End Enum

Public Class ServiceController

    Private ReadOnly mstrName As String
    Private mstrExe As String
    Private datStarting As Date = Date.MinValue
    Private bolStopping As Boolean = False

    Public Sub New(ByVal name As String)
        mstrName = name
    End Sub

    ''' <summary>Reads the record again; a service that is not recorded is not found.</summary>
    Public Sub Refresh()
        mstrExe = Nothing
        Dim record As String = Environment.GetEnvironmentVariable("SERVICE_RECORD")
        If String.IsNullOrEmpty(record) Then record = "services.txt"
        If Not File.Exists(record) Then Exit Sub
        For Each line As String In File.ReadAllLines(record)
            Dim parts As String() = line.Split(ControlChars.Tab)
            If parts.Length = 2 AndAlso String.Equals(parts(0), mstrName, StringComparison.OrdinalIgnoreCase) Then mstrExe = parts(1)
        Next
    End Sub

    Public ReadOnly Property Status() As ServiceControllerStatus
        Get
            If mstrExe Is Nothing Then Refresh()
            If mstrExe Is Nothing Then
                Throw New InvalidOperationException("Service " & mstrName & " was not found on computer '.'.")
            End If
            Dim pid As Integer = ProcessId()
            If pid = 0 Then
                bolStopping = False
                ' Until mono-service writes its lock file.
                If Now < datStarting.AddMinutes(1) Then Return ServiceControllerStatus.StartPending
                Return ServiceControllerStatus.Stopped
            End If
            datStarting = Date.MinValue
            If bolStopping Then Return ServiceControllerStatus.StopPending
            ' mono-service catches SIGTERM once OnStart has run.
            If Not CatchesSigterm(pid) Then Return ServiceControllerStatus.StartPending
            Return ServiceControllerStatus.Running
        End Get
    End Property

    Private Shared Function CatchesSigterm(ByVal pid As Integer) As Boolean
        For Each line As String In File.ReadAllLines("/proc/" & pid & "/status")
            If line.StartsWith("SigCgt:") Then Return (Convert.ToUInt64(line.Substring(7).Trim(), 16) And (1UL << 14)) <> 0
        Next
        Return False
    End Function

    Public ReadOnly Property CanStop() As Boolean
        Get
            Return Status = ServiceControllerStatus.Running
        End Get
    End Property

    Public Sub Start()
        If Status <> ServiceControllerStatus.Stopped Then
            Throw New InvalidOperationException("An instance of the service " & mstrName & " is already running.")
        End If
        ' mono-service will not start while a lock file is left from a process that has ended.
        File.Delete(LockFile())
        Dim folder As String = Path.GetDirectoryName(mstrExe)
        Dim host As New ProcessStartInfo("mono-service", "-l:""" & LockFile() & """ -d:""" & folder & """ """ & mstrExe & """")
        host.UseShellExecute = False
        host.EnvironmentVariables("MONO_IOMAP") = "all"
        datStarting = Now
        ' mono-service leaves the service running in the background and returns.
        Process.Start(host).WaitForExit()
    End Sub

    Public Sub [Stop]()
        Dim pid As Integer = ProcessId()
        If pid <= 0 Then
            Throw New InvalidOperationException("Cannot stop " & mstrName & " service on computer '.'.")
        End If
        bolStopping = True
        Process.Start("kill", "-TERM " & pid).WaitForExit()
    End Sub

    Private Function LockFile() As String
        Return Path.Combine(Path.GetDirectoryName(mstrExe), mstrName & ".lock")
    End Function

    ''' <summary>The id of the live mono-service process that holds the lock file, else 0.</summary>
    Private Function ProcessId() As Integer
        Dim pid As Integer
        Try
            If Not Integer.TryParse(File.ReadAllText(LockFile()).Trim(), pid) Then Return 0
            If File.ReadAllText("/proc/" & pid & "/cmdline").Contains("mono-service") Then Return pid
        Catch ex As IOException
        End Try
        Return 0
    End Function

End Class
