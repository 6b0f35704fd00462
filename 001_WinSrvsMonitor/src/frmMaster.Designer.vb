Partial Class frmMaster
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tabContrl As System.Windows.Forms.TabControl
    Friend WithEvents tabStatus As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtService As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents txtDestDir As System.Windows.Forms.TextBox
    Friend WithEvents btnStartService As System.Windows.Forms.Button
    Friend WithEvents btnStopService As System.Windows.Forms.Button
    Friend WithEvents tabDatabase As System.Windows.Forms.TabPage
    Friend WithEvents tabFTP As System.Windows.Forms.TabPage
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMachine As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtSourceDir As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtFTPServer As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnUninstallService As System.Windows.Forms.Button
    Friend WithEvents txtFTUser As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtFTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtFTPPort As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Apply_Button As System.Windows.Forms.Button
    Friend WithEvents tabInstall As System.Windows.Forms.TabPage
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtServiceStatus As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtDir As System.Windows.Forms.TextBox
    Friend WithEvents btnInstallService As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtProcessTime As System.Windows.Forms.TextBox
    Friend WithEvents Exit_Button As System.Windows.Forms.Button
    Friend WithEvents lblAttemptMsg As System.Windows.Forms.Label
    Friend WithEvents tabHelp As System.Windows.Forms.TabPage
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents Apply_Button3 As System.Windows.Forms.Button
    Friend WithEvents Apply_Button2 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMaster))
        Me.tabContrl = New System.Windows.Forms.TabControl
        Me.tabStatus = New System.Windows.Forms.TabPage
        Me.lblAttemptMsg = New System.Windows.Forms.Label
        Me.btnStopService = New System.Windows.Forms.Button
        Me.btnStartService = New System.Windows.Forms.Button
        Me.txtStatus = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtService = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.tabDatabase = New System.Windows.Forms.TabPage
        Me.Apply_Button2 = New System.Windows.Forms.Button
        Me.txtSourceDir = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtMachine = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.tabFTP = New System.Windows.Forms.TabPage
        Me.Apply_Button = New System.Windows.Forms.Button
        Me.txtDestDir = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtFTPPort = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtFTPPassword = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtFTUser = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtFTPServer = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.tabInstall = New System.Windows.Forms.TabPage
        Me.Apply_Button3 = New System.Windows.Forms.Button
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtProcessTime = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.btnUninstallService = New System.Windows.Forms.Button
        Me.btnInstallService = New System.Windows.Forms.Button
        Me.txtDir = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtServiceStatus = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.tabHelp = New System.Windows.Forms.TabPage
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.lblHelp = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Exit_Button = New System.Windows.Forms.Button
        Me.tabContrl.SuspendLayout()
        Me.tabStatus.SuspendLayout()
        Me.tabDatabase.SuspendLayout()
        Me.tabFTP.SuspendLayout()
        Me.tabInstall.SuspendLayout()
        Me.tabHelp.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabContrl
        '
        Me.tabContrl.Controls.Add(Me.tabStatus)
        Me.tabContrl.Controls.Add(Me.tabDatabase)
        Me.tabContrl.Controls.Add(Me.tabFTP)
        Me.tabContrl.Controls.Add(Me.tabInstall)
        Me.tabContrl.Controls.Add(Me.tabHelp)
        Me.tabContrl.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabContrl.Location = New System.Drawing.Point(24, 8)
        Me.tabContrl.Name = "tabContrl"
        Me.tabContrl.SelectedIndex = 0
        Me.tabContrl.Size = New System.Drawing.Size(328, 256)
        Me.tabContrl.TabIndex = 0
        '
        'tabStatus
        '
        Me.tabStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabStatus.Controls.Add(Me.lblAttemptMsg)
        Me.tabStatus.Controls.Add(Me.btnStopService)
        Me.tabStatus.Controls.Add(Me.btnStartService)
        Me.tabStatus.Controls.Add(Me.txtStatus)
        Me.tabStatus.Controls.Add(Me.Label3)
        Me.tabStatus.Controls.Add(Me.txtService)
        Me.tabStatus.Controls.Add(Me.Label2)
        Me.tabStatus.Location = New System.Drawing.Point(4, 22)
        Me.tabStatus.Name = "tabStatus"
        Me.tabStatus.Size = New System.Drawing.Size(320, 230)
        Me.tabStatus.TabIndex = 0
        Me.tabStatus.Text = "Status"
        '
        'lblAttemptMsg
        '
        Me.lblAttemptMsg.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAttemptMsg.Location = New System.Drawing.Point(48, 104)
        Me.lblAttemptMsg.Name = "lblAttemptMsg"
        Me.lblAttemptMsg.Size = New System.Drawing.Size(208, 32)
        Me.lblAttemptMsg.TabIndex = 11
        '
        'btnStopService
        '
        Me.btnStopService.Enabled = False
        Me.btnStopService.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStopService.Location = New System.Drawing.Point(80, 184)
        Me.btnStopService.Name = "btnStopService"
        Me.btnStopService.Size = New System.Drawing.Size(118, 23)
        Me.btnStopService.TabIndex = 10
        Me.btnStopService.Text = "Stop Service"
        '
        'btnStartService
        '
        Me.btnStartService.Enabled = False
        Me.btnStartService.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStartService.Location = New System.Drawing.Point(80, 152)
        Me.btnStartService.Name = "btnStartService"
        Me.btnStartService.Size = New System.Drawing.Size(118, 23)
        Me.btnStartService.TabIndex = 9
        Me.btnStartService.Text = "Start Service"
        '
        'txtStatus
        '
        Me.txtStatus.BackColor = System.Drawing.Color.CornflowerBlue
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStatus.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatus.ForeColor = System.Drawing.Color.White
        Me.txtStatus.Location = New System.Drawing.Point(112, 72)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.Size = New System.Drawing.Size(120, 21)
        Me.txtStatus.TabIndex = 8
        Me.txtStatus.Text = ""
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(16, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Status :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtService
        '
        Me.txtService.BackColor = System.Drawing.Color.CornflowerBlue
        Me.txtService.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtService.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtService.ForeColor = System.Drawing.Color.White
        Me.txtService.Location = New System.Drawing.Point(112, 32)
        Me.txtService.Name = "txtService"
        Me.txtService.ReadOnly = True
        Me.txtService.Size = New System.Drawing.Size(120, 21)
        Me.txtService.TabIndex = 6
        Me.txtService.Text = ""
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Service :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabDatabase
        '
        Me.tabDatabase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabDatabase.Controls.Add(Me.Apply_Button2)
        Me.tabDatabase.Controls.Add(Me.txtSourceDir)
        Me.tabDatabase.Controls.Add(Me.Label12)
        Me.tabDatabase.Controls.Add(Me.txtPassword)
        Me.tabDatabase.Controls.Add(Me.Label6)
        Me.tabDatabase.Controls.Add(Me.txtUsername)
        Me.tabDatabase.Controls.Add(Me.Label5)
        Me.tabDatabase.Controls.Add(Me.txtMachine)
        Me.tabDatabase.Controls.Add(Me.Label4)
        Me.tabDatabase.Location = New System.Drawing.Point(4, 22)
        Me.tabDatabase.Name = "tabDatabase"
        Me.tabDatabase.Size = New System.Drawing.Size(320, 230)
        Me.tabDatabase.TabIndex = 1
        Me.tabDatabase.Text = "SQL Server"
        '
        'Apply_Button2
        '
        Me.Apply_Button2.Enabled = False
        Me.Apply_Button2.Location = New System.Drawing.Point(100, 192)
        Me.Apply_Button2.Name = "Apply_Button2"
        Me.Apply_Button2.TabIndex = 23
        Me.Apply_Button2.Text = "Apply"
        '
        'txtSourceDir
        '
        Me.txtSourceDir.Location = New System.Drawing.Point(112, 120)
        Me.txtSourceDir.Name = "txtSourceDir"
        Me.txtSourceDir.Size = New System.Drawing.Size(120, 20)
        Me.txtSourceDir.TabIndex = 19
        Me.txtSourceDir.Text = ""
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label12.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label12.Location = New System.Drawing.Point(16, 120)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(80, 16)
        Me.Label12.TabIndex = 18
        Me.Label12.Text = "Directory:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(112, 88)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(120, 20)
        Me.txtPassword.TabIndex = 17
        Me.txtPassword.Text = ""
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label6.Location = New System.Drawing.Point(16, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 16)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Password:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(112, 56)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(120, 20)
        Me.txtUsername.TabIndex = 15
        Me.txtUsername.Text = ""
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(16, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 16)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Username:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMachine
        '
        Me.txtMachine.Location = New System.Drawing.Point(112, 24)
        Me.txtMachine.Name = "txtMachine"
        Me.txtMachine.Size = New System.Drawing.Size(120, 20)
        Me.txtMachine.TabIndex = 13
        Me.txtMachine.Text = ""
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(16, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 16)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Server IP:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabFTP
        '
        Me.tabFTP.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabFTP.Controls.Add(Me.Apply_Button)
        Me.tabFTP.Controls.Add(Me.txtDestDir)
        Me.tabFTP.Controls.Add(Me.Label10)
        Me.tabFTP.Controls.Add(Me.txtFTPPort)
        Me.tabFTP.Controls.Add(Me.Label11)
        Me.tabFTP.Controls.Add(Me.txtFTPPassword)
        Me.tabFTP.Controls.Add(Me.Label7)
        Me.tabFTP.Controls.Add(Me.txtFTUser)
        Me.tabFTP.Controls.Add(Me.Label8)
        Me.tabFTP.Controls.Add(Me.txtFTPServer)
        Me.tabFTP.Controls.Add(Me.Label9)
        Me.tabFTP.Location = New System.Drawing.Point(4, 22)
        Me.tabFTP.Name = "tabFTP"
        Me.tabFTP.Size = New System.Drawing.Size(320, 230)
        Me.tabFTP.TabIndex = 2
        Me.tabFTP.Text = "FTP Server"
        '
        'Apply_Button
        '
        Me.Apply_Button.Enabled = False
        Me.Apply_Button.Location = New System.Drawing.Point(100, 192)
        Me.Apply_Button.Name = "Apply_Button"
        Me.Apply_Button.TabIndex = 22
        Me.Apply_Button.Text = "Apply"
        '
        'txtDestDir
        '
        Me.txtDestDir.Location = New System.Drawing.Point(112, 152)
        Me.txtDestDir.Name = "txtDestDir"
        Me.txtDestDir.Size = New System.Drawing.Size(120, 20)
        Me.txtDestDir.TabIndex = 21
        Me.txtDestDir.Text = "/"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label10.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label10.Location = New System.Drawing.Point(16, 152)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(80, 16)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "Directory:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFTPPort
        '
        Me.txtFTPPort.Location = New System.Drawing.Point(112, 120)
        Me.txtFTPPort.Name = "txtFTPPort"
        Me.txtFTPPort.Size = New System.Drawing.Size(32, 20)
        Me.txtFTPPort.TabIndex = 19
        Me.txtFTPPort.Text = "21"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label11.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label11.Location = New System.Drawing.Point(16, 120)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(80, 16)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Port:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFTPPassword
        '
        Me.txtFTPPassword.Location = New System.Drawing.Point(112, 88)
        Me.txtFTPPassword.Name = "txtFTPPassword"
        Me.txtFTPPassword.Size = New System.Drawing.Size(120, 20)
        Me.txtFTPPassword.TabIndex = 17
        Me.txtFTPPassword.Text = ""
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label7.Location = New System.Drawing.Point(16, 88)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 16)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Password:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFTUser
        '
        Me.txtFTUser.Location = New System.Drawing.Point(112, 56)
        Me.txtFTUser.Name = "txtFTUser"
        Me.txtFTUser.Size = New System.Drawing.Size(120, 20)
        Me.txtFTUser.TabIndex = 15
        Me.txtFTUser.Text = ""
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(16, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(80, 16)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Username:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFTPServer
        '
        Me.txtFTPServer.Location = New System.Drawing.Point(112, 24)
        Me.txtFTPServer.Name = "txtFTPServer"
        Me.txtFTPServer.Size = New System.Drawing.Size(120, 20)
        Me.txtFTPServer.TabIndex = 13
        Me.txtFTPServer.Text = ""
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label9.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label9.Location = New System.Drawing.Point(16, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(80, 16)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Server IP:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabInstall
        '
        Me.tabInstall.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabInstall.Controls.Add(Me.Apply_Button3)
        Me.tabInstall.Controls.Add(Me.Label16)
        Me.tabInstall.Controls.Add(Me.txtProcessTime)
        Me.tabInstall.Controls.Add(Me.Label15)
        Me.tabInstall.Controls.Add(Me.btnUninstallService)
        Me.tabInstall.Controls.Add(Me.btnInstallService)
        Me.tabInstall.Controls.Add(Me.txtDir)
        Me.tabInstall.Controls.Add(Me.Label14)
        Me.tabInstall.Controls.Add(Me.txtServiceStatus)
        Me.tabInstall.Controls.Add(Me.Label13)
        Me.tabInstall.Location = New System.Drawing.Point(4, 22)
        Me.tabInstall.Name = "tabInstall"
        Me.tabInstall.Size = New System.Drawing.Size(320, 230)
        Me.tabInstall.TabIndex = 3
        Me.tabInstall.Text = "Install"
        '
        'Apply_Button3
        '
        Me.Apply_Button3.Enabled = False
        Me.Apply_Button3.Location = New System.Drawing.Point(100, 192)
        Me.Apply_Button3.Name = "Apply_Button3"
        Me.Apply_Button3.TabIndex = 31
        Me.Apply_Button3.Text = "Apply"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Label16.Location = New System.Drawing.Point(160, 160)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(126, 16)
        Me.Label16.TabIndex = 30
        Me.Label16.Text = "24 Hour Format as 00:00"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtProcessTime
        '
        Me.txtProcessTime.Location = New System.Drawing.Point(112, 160)
        Me.txtProcessTime.Name = "txtProcessTime"
        Me.txtProcessTime.Size = New System.Drawing.Size(44, 20)
        Me.txtProcessTime.TabIndex = 29
        Me.txtProcessTime.Text = ""
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label15.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label15.Location = New System.Drawing.Point(24, 160)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(80, 16)
        Me.Label15.TabIndex = 28
        Me.Label15.Text = "Time:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnUninstallService
        '
        Me.btnUninstallService.Enabled = False
        Me.btnUninstallService.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUninstallService.Location = New System.Drawing.Point(90, 120)
        Me.btnUninstallService.Name = "btnUninstallService"
        Me.btnUninstallService.Size = New System.Drawing.Size(118, 23)
        Me.btnUninstallService.TabIndex = 27
        Me.btnUninstallService.Text = "Uninstall Service"
        '
        'btnInstallService
        '
        Me.btnInstallService.Enabled = False
        Me.btnInstallService.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInstallService.Location = New System.Drawing.Point(90, 90)
        Me.btnInstallService.Name = "btnInstallService"
        Me.btnInstallService.Size = New System.Drawing.Size(118, 23)
        Me.btnInstallService.TabIndex = 26
        Me.btnInstallService.Text = "Install Service"
        '
        'txtDir
        '
        Me.txtDir.Location = New System.Drawing.Point(112, 55)
        Me.txtDir.Name = "txtDir"
        Me.txtDir.Size = New System.Drawing.Size(121, 20)
        Me.txtDir.TabIndex = 25
        Me.txtDir.Text = ""
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label14.Location = New System.Drawing.Point(24, 55)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(80, 16)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Directory:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtServiceStatus
        '
        Me.txtServiceStatus.BackColor = System.Drawing.Color.CornflowerBlue
        Me.txtServiceStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtServiceStatus.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServiceStatus.ForeColor = System.Drawing.Color.White
        Me.txtServiceStatus.Location = New System.Drawing.Point(112, 24)
        Me.txtServiceStatus.Name = "txtServiceStatus"
        Me.txtServiceStatus.ReadOnly = True
        Me.txtServiceStatus.Size = New System.Drawing.Size(120, 21)
        Me.txtServiceStatus.TabIndex = 23
        Me.txtServiceStatus.TabStop = False
        Me.txtServiceStatus.Text = ""
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label13.Location = New System.Drawing.Point(24, 24)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(80, 16)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "Service :"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabHelp
        '
        Me.tabHelp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabHelp.Controls.Add(Me.LinkLabel1)
        Me.tabHelp.Controls.Add(Me.lblHelp)
        Me.tabHelp.Location = New System.Drawing.Point(4, 22)
        Me.tabHelp.Name = "tabHelp"
        Me.tabHelp.Size = New System.Drawing.Size(320, 230)
        Me.tabHelp.TabIndex = 4
        Me.tabHelp.Text = "Help"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.DisabledLinkColor = System.Drawing.Color.Blue
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.LinkLabel1.Location = New System.Drawing.Point(120, 208)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(71, 16)
        Me.LinkLabel1.TabIndex = 1
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "DravaTro"
        Me.LinkLabel1.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lblHelp
        '
        Me.lblHelp.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHelp.Location = New System.Drawing.Point(8, 8)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(304, 184)
        Me.lblHelp.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(368, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 200)
        Me.Label1.TabIndex = 1
        '
        'Exit_Button
        '
        Me.Exit_Button.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Exit_Button.Location = New System.Drawing.Point(440, 240)
        Me.Exit_Button.Name = "Exit_Button"
        Me.Exit_Button.TabIndex = 2
        Me.Exit_Button.Text = "Exit"
        '
        'frmMaster
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(584, 277)
        Me.Controls.Add(Me.Exit_Button)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tabContrl)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMaster"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQL Backup Service Interface - Demo"
        Me.tabContrl.ResumeLayout(False)
        Me.tabStatus.ResumeLayout(False)
        Me.tabDatabase.ResumeLayout(False)
        Me.tabFTP.ResumeLayout(False)
        Me.tabInstall.ResumeLayout(False)
        Me.tabHelp.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
