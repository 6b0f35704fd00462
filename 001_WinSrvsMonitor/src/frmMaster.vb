' A Windows Forms control panel for a Windows backup service. It loads and saves the backup and
' FTP settings through clsConfXml, finds InstallUtil.exe under the .NET Framework folder to
' install or uninstall the service through a generated batch file, and starts, stops and watches
' the service through a ServiceController. Load reads the config file from the startup folder,
' finds the installer directory, sets the help text and then calls isInstalled, which enables
' buttons and calls SrvStatus when the service exists. SrvStatus polls until the service is
' running or stopped, or until bolTimedout is set by the two-minute TimeoutTimer or by a failed
' status read. Edits enable the owning tab's Apply button, and every Apply writes all ten settings
' back to the same file.
Imports System.IO
Imports System.ServiceProcess

Public Class frmMaster

    'Service vars.
    Private WithEvents TimeoutTimer As New System.Timers.Timer
    ''' <summary>
    ''' Set by isInstalled and reused by the Start and Stop handlers, so those handlers rely on
    ''' isInstalled having run first.
    ''' </summary>
    Private myController As ServiceController
    Private EventErrorLogs As New clsLogging
    Private ProcessXML As New clsConfXml
    ''' <summary>
    ''' Shared between the timer's Elapsed handler and the SrvStatus loop; True ends polling even
    ''' when no final state was reached.
    ''' </summary>
    Private bolTimedout As Boolean = False
    ''' <summary>
    ''' Last selected tab index (0 to 4), which picks the help text shown by ChangedInstructions.
    ''' </summary>
    Private intTabIndex As Integer = 0
    ''' <summary>
    ''' Directory that holds InstallUtil.exe, filled by RetrieveInstalUtil; stays empty when no
    ''' installer is found, which then blocks install and uninstall.
    ''' </summary>
    Private strExePath As String = ""
    ''' <summary>
    ''' Set once in Load and reused by UpdateXMLConfigFile so reads and writes hit the same file.
    ''' </summary>
    Private strCONFFile As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        TimeoutTimer.Interval = 120000
        TimeoutTimer.Enabled = True
        ' Elapsed has no Handles clause, so this AddHandler is the only subscription; without it
        ' the timer would never end a stuck status poll.
        AddHandler TimeoutTimer.Elapsed, AddressOf TimeoutTimer_Elapsed

    End Sub

    ''' <summary>
    ''' Filling the text boxes here fires their TextChanged handlers, so the Apply buttons come on
    ''' and the process time is validated during load.
    ''' </summary>
    Private Sub frmMaster_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Set defaults.
        txtService.Text = ""
        txtStatus.Text = ""
        lblAttemptMsg.Text = ""

        'Set CONF file location.
        strCONFFile = Application.StartupPath & "\sqlbakconf.xml"

        'Read and populate form with config vals.
        With ProcessXML
            .XmlDoc = strCONFFile
            .ReadConfiguration()
            txtMachine.Text = .SQLServer
            txtUsername.Text = .ServerUsername
            txtPassword.Text = .ServerPassword
            txtSourceDir.Text = .BackupDir
            txtFTPServer.Text = .FTPServer
            txtFTUser.Text = .FTPUsername
            txtFTPPassword.Text = .FTPPassword
            txtFTPPort.Text = .FTPPort
            txtDestDir.Text = .FTPDestDir
            txtProcessTime.Text = .ProcessTime
        End With

        Dim rDirInfo As DirectoryInfo
        Dim strSysDir As String = Environment.SystemDirectory
        ' Strips the system folder name from the system directory to reach the Windows folder,
        ' e.g. C:\Windows\system32 becomes C:\Windows\, and then Microsoft.NET\Framework is
        ' appended.
        Dim strNewDir As String = Replace(strSysDir, "system32", "")

        'Get directory of the installutil executable
        rDirInfo = New DirectoryInfo(strNewDir & "Microsoft.NET\Framework")

        'Retrieve installutil directory string.
        RetrieveInstalUtil(rDirInfo)

        'Set Directory text box.
        txtDir.Text = strExePath


        'Populate Help instructions.
        ChangedInstructions()

        'Call to isInstalled()
        isInstalled()

    End Sub

    Private Sub isInstalled()

        txtStatus.Text = ""

        ' The constructor does not check that the service exists; reading Status throws when no
        ' service by that name is present, which sends control to the Catch branch that marks it
        ' not installed.
        Try
            myController = New ServiceController("SQLBackupService")
            myController.Refresh()

            'Retrieve status.
            Dim strCurrentStatus As String = myController.Status.ToString

            'Set fields.
            txtService.Text = "INSTALLED"
            txtServiceStatus.Text = "INSTALLED"
            btnInstallService.Enabled = False
            btnUninstallService.Enabled = True

            'Call to Service status.
            Call SrvStatus(0)

        Catch ex As Exception

            'Set fields.
            txtService.Text = "NOT INSTALLED"
            txtServiceStatus.Text = "NOT INSTALLED"
            btnStartService.Enabled = False
            btnStopService.Enabled = False
            btnInstallService.Enabled = True
            btnUninstallService.Enabled = False

        End Try

        Exit_Button.Focus()

    End Sub

    ''' <summary>
    ''' intStat picks the message shown while polling: 1 for stopping, 2 for starting, anything else
    ''' for a plain check.
    ''' </summary>
    Private Sub SrvStatus(ByVal intStat As Integer)

        'Reset timedout flag
        bolTimedout = False

        'Reset timer
        TimeoutTimer.Enabled = True

        'Set defaults
        txtStatus.Text = ""

' Busy loop driven by GoTo; DoEvents on each pass keeps the form responsive and lets the timer
' flag be seen.
Recheck:

        'Start checking status
        Application.DoEvents()

        'Retrieve status.
        If intStat = 1 Then
            lblAttemptMsg.Text = "Stopping may take a few moments. Attempting to stop service..."
        ElseIf intStat = 2 Then
            lblAttemptMsg.Text = "Starting may take a few moments. Attempting to start service..."
        Else
            lblAttemptMsg.Text = ""
        End If

        Try
            ' Status names are upper-cased, so Running becomes RUNNING and StartPending becomes
            ' STARTPENDING, which keeps the loop going.
            myController.Refresh()
            txtStatus.Text = UCase(myController.Status.ToString)
        Catch ex As Exception
            bolTimedout = True
            EventErrorLogs.WriteErrorLog(ex.Message)
        End Try

        'Select OPTION.
        Select Case txtStatus.Text
            Case "RUNNING", "STOPPED"
                GoTo Completed
            Case Else
                ' A pending or paused state loops until the timer fires or a status read fails,
                ' which can take up to two minutes.
                If bolTimedout = True Then GoTo Completed
        End Select

        GoTo Recheck

Completed:

        'Disable timer.
        TimeoutTimer.Enabled = False

        'Clear msg text.
        lblAttemptMsg.Text = ""

        'If running.
        If txtStatus.Text.Trim = "RUNNING" Then
            ' When polling ends on a timeout, neither branch runs and the Start and Stop buttons
            ' keep their previous state.
            btnStartService.Enabled = False
            btnStopService.Enabled = True
        End If

        'If stopped.
        If txtStatus.Text.Trim = "STOPPED" Then
            btnStopService.Enabled = False
            btnStartService.Enabled = True
        End If

        Exit_Button.Focus()

    End Sub

    ''' <summary>
    ''' Only indices 0 to 4 change the text; any other index leaves Label1 as it was.
    ''' </summary>
    Private Sub ChangedInstructions()

        'Set help instructions.
        Select Case intTabIndex
            Case 0
                Label1.Text = "Service is an indicator that shows whether the service is installed or not. If the Service is not installed, select the Install Tab." & vbCrLf & vbCrLf & _
                              "Sattus is an indicator that shows whether the service is running or not. Use the appropriate button to stop or start the service." & vbCrLf & vbCrLf & _
                              "For assistance select the Help Tab."

                Label1.TextAlign = ContentAlignment.TopLeft
            Case 1
                Label1.Text = "Server IP is the address of the SQL Server machine." & vbCrLf & vbCrLf & _
                            "Username and Password is SQL Service account user with backup permissions." & vbCrLf & vbCrLf & _
                            "Directory is a LOCAL directory where the database backup files will be stored."

                Label1.TextAlign = ContentAlignment.TopLeft
            Case 2
                Label1.Text = "FTP IP is the IP address or name of the FTP Server. Do not prefix with ftp://." & vbCrLf & vbCrLf & _
                            "Username and Password is the person who has write access on the FTP Server." & vbCrLf & vbCrLf & _
                            "Port (typically 21) is FTP Server's Port." & vbCrLf & vbCrLf & _
                            "Directory is the destination folder on the FTP Server."

                Label1.TextAlign = ContentAlignment.TopLeft
            Case 3
                Label1.Text = "Service is an indicator that shows whether the service is installed or not." & vbCrLf & vbCrLf & _
                            "Directory is the location of the Windows Service installer." & vbCrLf & vbCrLf & _
                            "If the Directory is not populated with a directory below the Windows directory, you may not have .NET Framework installed. " & _
                            "If you feel this is an error, contact me via the link on the Help Tab."

                Label1.TextAlign = ContentAlignment.TopLeft
            ' The About tab also fills lblHelp and centers Label1, so the other tabs reset the
            ' alignment to top left.
            Case 4
                lblHelp.Text = "I hope you enjoy this application. It was built on the .NET Framework with VB.NET. I would be glad to hear your comments or suggestions. " & _
                                "Please click the link below to purchase or for support." & vbCrLf & vbCrLf & _
                                "This UI is specific to the SQLBackupSrvs Windows Service application, which provides backup, shrinking and truncating logs for " & _
                                "all user databases on a MSSQL Server and optionally provides FTP transfer of the backed up databases." & vbCrLf & vbCrLf & _
                                "The Service performs a full backup of each database and names the file beginning with the db name followed by today's date, e.g., " & _
                                "dbname_01012004.bkf"

                Label1.Text = "SQL Backup Service Demo" & vbCrLf & vbCrLf & _
                              "Version " & Application.ProductVersion & vbCrLf & vbCrLf & _
                              "Copyright " & ChrW(169) & " 2004" & vbCrLf & vbCrLf & _
                              "DravaTro Inc." & vbCrLf & vbCrLf & _
                              "All Rights Reserved."

                Label1.TextAlign = ContentAlignment.MiddleCenter

        End Select

    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so it only sets the flag and touches no controls.
    ''' </summary>
    Private Sub TimeoutTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        bolTimedout = True
    End Sub

    Private Sub Exit_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Exit_Button.Click
        ' The timer is stopped before End ends the process at once, without the normal form
        ' closing events.
        TimeoutTimer.Enabled = False
        End
    End Sub

    ''' <summary>
    ''' Entering tabs 1 to 3 turns off that tab's Apply button, so it comes back on only after a
    ''' further edit on that tab.
    ''' </summary>
    Private Sub tabContrl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabContrl.SelectedIndexChanged
        'Change Help instructions based on selected tab.
        intTabIndex = tabContrl.SelectedIndex
        ChangedInstructions()

        'Disable apply buttons on each tab.
        Select Case intTabIndex
            Case 0
                'Don't disable button.
            Case 1
                Apply_Button2.Enabled = False
            Case 2
                Apply_Button.Enabled = False
            Case 3
                Apply_Button3.Enabled = False
            Case 4
                'Don't disable button.
        End Select
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        'Open web site.
        Try
            ' Passing a URL to Process.Start opens it in the default browser; a failure is only
            ' logged.
            Process.Start("http://www.dravatro.example")
        Catch ex As Exception
            EventErrorLogs.WriteErrorLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The check is on txtDir, which Load fills from strExePath, so an empty value means no
    ''' InstallUtil.exe was found.
    ''' </summary>
    Private Sub btnInstallService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstallService.Click
        If txtDir.Text.Trim = "" Then
            MsgBox("Directory is required to Install the service.")
        Else
            Try
                Dim lPID As Integer
                ' The batch file written by CreateBatchFile is run hidden (style 0), and Shell
                ' waits for it to finish before the status check below.
                Dim strBatchFile As String = Application.StartupPath & "\srv.bat"

                'Create batch file to install service.
                Call EventErrorLogs.CreateBatchFile(strExePath & "\InstallUtil SQLBackupSrvs.exe")

                'Wait briefly.
                Call WaitFor()

                'Call the installer.
                lPID = Shell(strBatchFile, 0, True)

            Catch ex As Exception
                EventErrorLogs.WriteErrorLog(ex.Message)
            End Try
        End If

        'Wait briefly.
        Call WaitFor()

        'Check service.
        Call isInstalled()

    End Sub

    ''' <summary>
    ''' Spins for 0.2 seconds of the UTC clock, which does not wrap at midnight, with DoEvents
    ''' keeping the form alive.
    ''' </summary>
    Private Sub WaitFor()
        Dim nTime As Date

        'If we don't wait, installutil fails and the controller status fails.
        nTime = Date.UtcNow.AddSeconds(0.2)

        Do While Date.UtcNow < nTime
            Application.DoEvents()
        Loop

    End Sub

    ''' <summary>
    ''' Depth-first search of the folder tree; Exit For only leaves the current level, so a later
    ''' match in a sibling folder overwrites strExePath and the last match found wins.
    ''' </summary>
    Private Sub RetrieveInstalUtil(ByVal dir As DirectoryInfo)

        Dim nextdir As Object
        Dim rFile As FileInfo
        Dim FTEx As Exception

        'Parse directories.
        For Each nextdir In dir.GetFileSystemInfos()
            Application.DoEvents()
            If TypeOf nextdir Is FileInfo Then
                'Set the file info into the variable.
                rFile = nextdir

                'Is it the filename we desire?
                If rFile.Name = "InstallUtil.exe" Then
                    ' DirectoryName gives the folder without the file name, which the install
                    ' command then joins with \InstallUtil.
                    strExePath = rFile.DirectoryName
                    Exit For
                End If
            Else
                'Call back to retrieve installutil path str.
                Try
                    ' A folder that cannot be listed throws here; the error is logged and the
                    ' search moves on to the next entry.
                    RetrieveInstalUtil(nextdir)
                Catch FTEx
                    EventErrorLogs.WriteErrorLog(FTEx.Message)
                End Try
            End If
        Next


    End Sub

    ''' <summary>
    ''' Same path as install, except that the -u switch makes InstallUtil remove the service, after
    ''' which isInstalled refreshes the buttons.
    ''' </summary>
    Private Sub btnUninstallService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUninstallService.Click

        If txtDir.Text.Trim = "" Then
            MsgBox("Directory is required to Uninstall the service.")
        Else
            Try
                Dim lPID As Integer
                Dim strBatchFile As String = Application.StartupPath & "\srv.bat"

                'Create batch file to uninstall service.
                Call EventErrorLogs.CreateBatchFile(strExePath & "\InstallUtil SQLBackupSrvs.exe -u")

                'Wait briefly.
                Call WaitFor()

                'Call the uninstaller.
                lPID = Shell(strBatchFile, 0, True)

            Catch ex As Exception
                EventErrorLogs.WriteErrorLog(ex.Message)
            End Try
        End If

        'Wait briefly.
        Call WaitFor()

        'Check service.
        Call isInstalled()

    End Sub

    ''' <summary>
    ''' Only text longer than four characters is checked, e.g. 02:30 (five characters) is checked
    ''' while 2:30 is not and leaves Apply_Button3 as it was.
    ''' </summary>
    Private Sub txtProcessTime_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcessTime.TextChanged
        Dim tempTime As DateTime = Nothing

        'If text length is > 4
        If txtProcessTime.Text.Length > 4 Then

            ' Assigning the string to a DateTime converts it implicitly and throws on text that is
            ' not a date or time, so the button is enabled only after a successful conversion.
            Try
                'Check validity of date.
                tempTime = txtProcessTime.Text
                Apply_Button3.Enabled = True

            Catch ex As Exception
                MsgBox("Process Time is invalid. Enter time as XX:XX")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Start throws when the service cannot be started, and then SrvStatus is skipped and only the
    ''' message is shown.
    ''' </summary>
    Private Sub btnStartService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartService.Click

        txtStatus.Text = ""

        Try
            myController.Start()
            Call SrvStatus(2)
        Catch ex As Exception
            MsgBox("Could not start service")
        End Try

    End Sub

    Private Sub btnStopService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopService.Click

        txtStatus.Text = ""

        ' CanStop is checked first so a service that refuses stop requests gets the message
        ' without a Stop call.
        If myController.CanStop = True Then
            Try
                myController.Stop()
                Call SrvStatus(1)
            Catch ex As Exception
                MsgBox("Could not stop service")
            End Try
        Else
            MsgBox("Could not stop service")
        End If

    End Sub

    ''' <summary>
    ''' All ten fields are written on each call, so saving from one tab also saves unsaved edits on
    ''' the other tabs.
    ''' </summary>
    Private Sub UpdateXMLConfigFile()
        'Update or create the XML Config file.

        Try
            With ProcessXML
                .XmlDoc = strCONFFile
                .FTPServer = txtFTPServer.Text
                .FTPUsername = txtFTUser.Text
                .FTPPassword = txtFTPPassword.Text
                .FTPPort = txtFTPPort.Text
                .FTPDestDir = txtDestDir.Text
                .SQLServer = txtMachine.Text
                .ServerUsername = txtUsername.Text
                .ServerPassword = txtPassword.Text
                .BackupDir = txtSourceDir.Text
                .ProcessTime = txtProcessTime.Text
                .WriteConfiguration()
            End With
        Catch ex As Exception
            EventErrorLogs.WriteErrorLog(ex.Message)
            MsgBox("Could not save settings: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Each FTP field enables the FTP tab's Apply button, which tab 2 selection turns off again.
    ''' </summary>
    Private Sub txtFTPServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFTPServer.TextChanged
        Apply_Button.Enabled = True
    End Sub

    Private Sub txtFTUser_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFTUser.TextChanged
        Apply_Button.Enabled = True
    End Sub

    Private Sub txtFTPPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFTPPassword.TextChanged
        Apply_Button.Enabled = True
    End Sub

    Private Sub txtFTPPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFTPPort.TextChanged
        Apply_Button.Enabled = True
    End Sub

    Private Sub txtDestDir_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDestDir.TextChanged
        Apply_Button.Enabled = True
    End Sub

    ''' <summary>
    ''' The button is disabled before saving. A failed write is logged and shown, and the button stays
    ''' off until the next edit.
    ''' </summary>
    Private Sub Apply_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Apply_Button.Click
        'Disable
        Apply_Button.Enabled = False
        'Save the FTP settings.
        Call UpdateXMLConfigFile()
    End Sub


    ''' <summary>
    ''' The database fields drive Apply_Button2, which selecting tab 1 turns off.
    ''' </summary>
    Private Sub txtMachine_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMachine.TextChanged
        Apply_Button2.Enabled = True
    End Sub

    Private Sub txtUsername_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUsername.TextChanged
        Apply_Button2.Enabled = True
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        Apply_Button2.Enabled = True
    End Sub

    Private Sub txtSourceDir_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSourceDir.TextChanged
        Apply_Button2.Enabled = True
    End Sub

    ''' <summary>
    ''' Turned off before saving, like the other Apply buttons, so it comes back only on the next
    ''' edit.
    ''' </summary>
    Private Sub Apply_Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Apply_Button2.Click
        'Disable
        Apply_Button2.Enabled = False
        'Save the DB settings.
        Call UpdateXMLConfigFile()
    End Sub

    ''' <summary>
    ''' Apply_Button3 is enabled only by a valid process time, so this save follows a time that
    ''' passed the conversion check.
    ''' </summary>
    Private Sub Apply_Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Apply_Button3.Click
        'Disable
        Apply_Button3.Enabled = False
        'Save the installation settings.
        Call UpdateXMLConfigFile()
    End Sub

End Class
