Imports System.ComponentModel
Imports System.Configuration.Install

<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Friend WithEvents SQLBackupProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents SQLBackupServiceInstaller As System.ServiceProcess.ServiceInstaller
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SQLBackupProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller
        Me.SQLBackupServiceInstaller = New System.ServiceProcess.ServiceInstaller
        '
        'SQLBackupProcessInstaller
        '
        Me.SQLBackupProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.SQLBackupProcessInstaller.Password = Nothing
        Me.SQLBackupProcessInstaller.Username = Nothing
        '
        'SQLBackupServiceInstaller
        '
        ' The name that the window's ServiceController asks for.
        Me.SQLBackupServiceInstaller.ServiceName = "SQLBackupService"
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.SQLBackupProcessInstaller, Me.SQLBackupServiceInstaller})

    End Sub

#End Region

End Class
