Imports System.Reflection
Imports System.ServiceProcess

' Drives SQLBackupService as its host does: OnStart, then the handler of its minute timer.
Friend Module Service

    Friend ReadOnly Folder As String = Application.StartupPath

    Friend ReadOnly Property DateSuffix As String
        Get
            Return Today.Month & Today.Day & Today.Year
        End Get
    End Property

    Friend ReadOnly Property EventLogFile As String
        Get
            Return Path.Combine(Folder, "event_" & DateSuffix & ".log")
        End Get
    End Property

    ''' <summary>A new empty folder whose path has a dot.</summary>
    Friend Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "bak." & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>The current minute as HH:mm, far enough from its end for one run.</summary>
    Friend Function ThisMinute() As String
        Do While Now.Second >= 50
            Threading.Thread.Sleep(1000)
        Loop
        Return Now.ToString("HH:mm")
    End Function

    ''' <summary>
    ''' Starts the service with the settings given in sqlbakconf.xml's order, lets its timer fire
    ''' once, and returns what it wrote to its event log.
    ''' </summary>
    Friend Function RunOnce(ParamArray settings As String()) As String
        WriteConfig(settings)
        File.Delete(EventLogFile)
        Dim svc As New SQLBackupSrvs.SQLBackupService
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        GetType(ServiceBase).GetMethod("OnStart", flags).Invoke(svc, {New String() {}})
        Dim timer As Timers.Timer = GetType(SQLBackupSrvs.SQLBackupService).GetField("ServiceTimer", flags).GetValue(svc)
        timer.Enabled = False
        GetType(SQLBackupSrvs.SQLBackupService).GetMethod("ServiceTimer_Elapsed", flags).Invoke(svc, {timer, Nothing})
        File.Delete(ConfigFile)
        Return File.ReadAllText(EventLogFile)
    End Function

End Module
