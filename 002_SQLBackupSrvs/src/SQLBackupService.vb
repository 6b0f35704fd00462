Imports System.ServiceProcess
Imports System.Timers
Imports System.Configuration
Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports System.Text


Public Class SQLBackupService
    Inherits System.ServiceProcess.ServiceBase

    Private ServiceTimer As New Timer
    Private myXmlDocument As XmlDocument = Nothing
    Private myXmlNodeReader As XmlNodeReader = Nothing
    Dim strAppPath As String = ""
    ''' <summary>
    ''' Every call to WriteEventLog except the one in RenameBackupFiles is gated on this flag.
    ''' </summary>
    Dim bolDebug As Boolean = True
    Dim strIntervalTime As String = ""
    Dim strSqlServer As String = ""
    Dim strSqlUsername As String = ""
    Dim strSqlPassword As String = ""
    Dim strSqlSourceDir As String = ""
    Dim strFTPServer As String = ""
    Dim strFTPUsername As String = ""
    Dim strFTPPassword As String = ""
    Dim strFTPPort As String = ""
    Dim strFTPDestDir As String = ""
    Dim timProcessTime As Date
    Dim mstrXmlDoc As String = ""
    Dim strDBName As String = ""
    Dim blnUpLoadTheFile As Boolean
    Dim blnDownLoadTheFile As Boolean
    Public strDirectoryName As String ' Holds Local Directory Name
    Public strOrginalName As String ' Holds Local Filename
    Public strNewName As String ' Holds Remote Filename 
    Dim commandSocket As Socket ' Control Socket
    Dim ASCIIEncode As New System.Text.ASCIIEncoding
    Dim blnIsConnected As Boolean = False
    Dim shrtResponseCode As Int16 = 0
    Dim shrtResponseType As Int16 = 0
    Dim strResponseMessage As String = ""
    Dim strHostDirectory As String = ""
    Dim blnPassiveTransfers As Boolean
    Private intRemoteFileCount As Integer
    Private DataSocket As Socket
    Private localIp As IPAddress
    Private HostIP As IPAddress

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    'Required by the Component Designer 
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun As System.ServiceProcess.ServiceBase()

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SQLBackupService}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        ' 
        ' SqlBackupService
        ' 
        Me.CanPauseAndContinue = True
        Me.CanShutdown = True
        Me.ServiceName = "SQLBackupService"

    End Sub

#End Region

   
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            ' The folder of this exe, whatever host runs it and however its name is cased. The
            ' folder keeps its trailing separator.
            strAppPath = Replace(System.Reflection.Assembly.GetExecutingAssembly().Location, "sqlbackupsrvs.exe", "", Compare:=CompareMethod.Text)
            mstrXmlDoc = strAppPath & "sqlbakconf.xml"
            If bolDebug Then
                WriteEventLog("SqlBackupService started reading configuration file " & mstrXmlDoc)
            End If
            ReadConfiguration()
            ' If this parse is skipped or throws, timProcessTime keeps the Date default of
            ' midnight, so processing then runs at 00:00.
            If strIntervalTime <> "" Then
                timProcessTime = Date.Parse(strIntervalTime)
            End If
        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & " caused error in SqlBackupService:OnStart:SetIntervalTime")
            End If
        End Try

        ' This goes to the Windows event log. The messages from WriteEventLog go to the daily file
        ' next to the executable.
        EventLog.WriteEntry("SQL Backup Service starting.")
        Try
            ' Set up a timer to trigger every minute.  
            ServiceTimer.Interval = 60000
            ServiceTimer.Enabled = True
            AddHandler ServiceTimer.Elapsed, AddressOf ServiceTimer_Elapsed
        Catch ex As Exception
            EventLog.WriteEntry(ex.Message & " caused error in SqlBackupService:OnStart:StartTimer")
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        EventLog.WriteEntry("SQL Backup Service stopping.")
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread on each tick. Exceptions are logged and never stop the timer.
    ''' </summary>
    Private Sub ServiceTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Try

            ' Only hour and minute are compared. With a 60-second tick this normally matches on
            ' one tick per day.
            If Hour(timProcessTime) = Hour(Date.Now) And Minute(timProcessTime) = Minute(Date.Now) Then
                If bolDebug Then
                    WriteEventLog("SqlBackupService started SQL database processing.")
                End If
                If strSqlServer <> "" And strSqlUsername <> "" And strSqlPassword <> "" And strSqlSourceDir <> "" Then
                    ProcessDatabases()
                Else
                    If bolDebug Then
                        WriteEventLog("SqlBackupService has invalid information in the SQL configuration.")
                    End If
                End If
                If bolDebug Then
                    WriteEventLog("SqlBackupService completed SQL database processing.")
                End If
                ' FTP upload and local renaming are alternatives. The backup files are renamed
                ' only when an FTP setting is missing.
                If strFTPServer <> "" And strFTPUsername <> "" And strFTPPassword <> "" And strFTPPort <> "" And strFTPDestDir <> "" Then
                    If bolDebug Then
                        WriteEventLog("SqlBackupService started FTP processing.")
                    End If
                    FTPProcessing()
                Else
                    If bolDebug Then
                        WriteEventLog("SqlBackupService is renaming backups.")
                    End If
                    RenameBackupFiles()
                End If
            End If
        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & " caused error in SqlBackupService:ServiceTimer_Elapsed")
            End If
        End Try
    End Sub

    Public Sub ReadConfiguration()
        ' If the file is missing, every setting stays empty. The timer then skips the SQL step and
        ' takes the rename branch.
        If Not File.Exists(mstrXmlDoc) Then Exit Sub

        ' A failure stops reading at that element. Settings read before it keep their values, and
        ' later ones stay empty.
        Try
            myXmlDocument = New XmlDocument
            myXmlDocument.Load(mstrXmlDoc)

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/processtime"))
            myXmlNodeReader.Read()
            ' ReadString returns the text, so a value written escaped as &amp; or &lt; comes back
            ' as & or <. This matters for passwords.
            strIntervalTime = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/sqlmachine"))
            myXmlNodeReader.Read()
            strSqlServer = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/sqlusername"))
            myXmlNodeReader.Read()
            strSqlUsername = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/sqlpassword"))
            myXmlNodeReader.Read()
            strSqlPassword = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/backupdir"))
            myXmlNodeReader.Read()
            strSqlSourceDir = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/ftpmachine"))
            myXmlNodeReader.Read()
            strFTPServer = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/ftpusername"))
            myXmlNodeReader.Read()
            strFTPUsername = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/ftppassword"))
            myXmlNodeReader.Read()
            strFTPPassword = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/ftpport"))
            myXmlNodeReader.Read()
            strFTPPort = myXmlNodeReader.ReadString()

            myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/ftpdestdir"))
            myXmlNodeReader.Read()
            strFTPDestDir = myXmlNodeReader.ReadString()

        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & " caused error in SQLBackupService:ReadConfiguration")
            End If
        Finally
            If Not (myXmlNodeReader Is Nothing) Then
                myXmlNodeReader.Close()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Lists databases with sp_databases on master and backs up the user databases. System
    ''' databases are skipped.
    ''' </summary>
    Public Sub ProcessDatabases()
        Dim intLogCounter As Integer = 1
        Dim strSqlCommand As String
        ' The credentials are placed directly into the connection string, so a value containing
        ' ';' would be split into separate keywords.
        Dim strConnection As String = "workstation id=ANYONE;packet size=4096;user id=" & strSqlUsername & _
            ";data source=" & strSqlServer & ";persist security info=True;initial catalog=master;password=" & strSqlPassword
        Dim sqlConnection As New SqlConnection(strConnection)
        Dim sqlCmd As SqlCommand
        Dim sqlReader As SqlDataReader
        Try
            'select from a master query
            strSqlCommand = "use master" & vbCrLf & "exec sp_databases"
            sqlConnection.Open()
            sqlCmd = New SqlCommand(strSqlCommand, sqlConnection)
            sqlReader = sqlCmd.ExecuteReader()
            If sqlReader.HasRows Then
                While sqlReader.Read()
                    ' Column 0 of the sp_databases result is the database name.
                    strDBName = Trim(sqlReader.GetValue(0))
                    If strDBName <> "master" And strDBName <> "model" And strDBName <> "msdb" And strDBName <> "tempdb" Then
                        If strDBName.Length > 0 And Err.Number = 0 Then
                            ' ShrinkDatabase and DoBackup take the database name from the
                            ' strDBName field, not from a parameter, so it must be set before both
                            ' calls. Each one opens its own connection because this reader keeps
                            ' the first connection busy.
                            ShrinkDatabase()
                            DoBackup()
                            intLogCounter = intLogCounter + 1
                            ' The counter starts at 1, so the loop stops after two user databases
                            ' have been shrunk and backed up. Any later rows from sp_databases are
                            ' not processed.
                            If intLogCounter >= 3 Then
                                Exit While
                            End If
                        End If
                    End If
                End While
            End If

        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & " caused error in SQLBackupService:ProcessDatabases")
            End If
        Finally
            sqlConnection.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Adds a disk dump device, takes a full backup to &lt;backupdir&gt;\&lt;database&gt;.dat,
    ''' truncates the log and drops the device, all in one batch.
    ''' </summary>
    Private Sub DoBackup()
        Dim strSqlCommand As String
        Dim strConnection As String = "workstation id=ANYONE;packet size=4096;user id=" & strSqlUsername & _
            ";data source=" & strSqlServer & ";persist security info=True;initial catalog=master;password=" & strSqlPassword
        Dim sqlConnection As New SqlConnection(strConnection)
        Dim sqlCmd As SqlCommand

        strSqlCommand = "-- Create the db backup device for full backup" & vbCrLf
        strSqlCommand = strSqlCommand & "use master" & vbCrLf
        strSqlCommand = strSqlCommand & "exec sp_addumpdevice 'disk', @DeviceName, @PhysicalName" & vbCrLf
        strSqlCommand = strSqlCommand & "-- Back up the full database" & vbCrLf
        strSqlCommand = strSqlCommand & "BACKUP DATABASE @DBName TO @DeviceName" & vbCrLf
        strSqlCommand = strSqlCommand & "--Turncate the transaction log" & vbCrLf
        ' The log is truncated only after the full backup in the same batch has run.
        strSqlCommand = strSqlCommand & "BACKUP LOG @DBName WITH TRUNCATE_ONLY" & vbCrLf
        strSqlCommand = strSqlCommand & "--Drop the backup device" & vbCrLf
        ' If the batch stops before this line, the dump device stays registered under the name
        ' <database>_bck.
        strSqlCommand = strSqlCommand & "exec sp_dropdevice @DeviceName" & vbCrLf

        Try
            sqlConnection.Open()
            sqlCmd = New SqlCommand(strSqlCommand, sqlConnection)
            sqlCmd.Parameters.Add(New SqlParameter("@DBName", strDBName))
            sqlCmd.Parameters.Add(New SqlParameter("@DeviceName", strDBName & "_bck"))
            sqlCmd.Parameters.Add(New SqlParameter("@PhysicalName", strSqlSourceDir & "\" & strDBName & ".dat "))
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            ' Errors whose message contains this text are not written to the log file. Every other
            ' backup error is logged.
            If InStr(ex.Message, "Add device request denied") = 0 Then
                If bolDebug Then
                    WriteEventLog(ex.Message & " occurred in DoBackup")
                End If
            End If
        Finally
            sqlConnection.Close()
        End Try

    End Sub

    Private Sub ShrinkDatabase()
        Dim strSqlCommand As String
        Dim strConnection As String = "workstation id=ANYONE;packet size=4096;user id=" & strSqlUsername & _
                    ";data source=" & strSqlServer & ";persist security info=True;initial catalog=master;password=" & strSqlPassword
        Dim sqlConnection As New SqlConnection(strConnection)
        Dim sqlCmd As SqlCommand

        strSqlCommand = "DBCC SHRINKDATABASE (@DBName)"

        Try
            sqlConnection.Open()
            sqlCmd = New SqlCommand(strSqlCommand, sqlConnection)
            sqlCmd.Parameters.Add(New SqlParameter("@DBName", strDBName))
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & " occurred in ShrinkDatabase")
            End If
        Finally
            sqlConnection.Close()
        End Try

    End Sub

    Private Sub FTPProcessing()
        Try
            ' The returned status is not checked here. UploadBackupDir checks the connection flag
            ' itself and returns early when it is not set.
            fnOpenConnection()
            ' "I" selects a binary transfer. Any other value sends the files as ASCII.
            UploadBackupDir(strSqlSourceDir, "I", strFTPDestDir)

        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & " occurred in FTPProcessing")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Uploads the .dat files from the backup folder to the FTP destination, then sends QUIT. No
    ''' value is ever assigned to the result.
    ''' </summary>
    Private Function UploadBackupDir(ByVal strDirectoryName As String, ByVal strStreamMode As String, ByVal strServerDirectoryPath As String)
        Dim strFileNames() As String
        Dim blnConnectStatus As Boolean
        Dim blnRtnValue As Boolean
        Dim intTransmissionTries As Integer = 1
        Dim strRemoteFilename As String
        Dim strOrginalFilename As String
        Dim intFileCount As Integer
        Dim intCounter As Integer

        Try

            blnConnectStatus = fnCheckConnection()

            If Not blnConnectStatus Then
                If bolDebug Then
                    WriteEventLog("FTP connection closed try again")
                End If
                Exit Function
            End If

            If strServerDirectoryPath <> "/" Then fnChangeToDir(strServerDirectoryPath)

            strFileNames = Directory.GetFiles(strDirectoryName)
            intFileCount = strFileNames.Length
            If bolDebug Then
                WriteEventLog("SQLBackupService started uploading " & intFileCount.ToString & " files")
            End If
            If intFileCount > 0 Then
                For intCounter = 0 To intFileCount - 1
                    ' Removing the prefix works only when the configured directory has no trailing
                    ' separator. Otherwise the whole path is kept as the file name.
                    strOrginalFilename = strFileNames(intCounter).Replace(strDirectoryName & Path.DirectorySeparatorChar, "")
                    ' The comparison is case-sensitive, so only files ending in lower-case ".dat"
                    ' are uploaded.
                    If Right(strOrginalFilename, 4) = ".dat" Then
                        ' Month, day and year are joined without padding or separators. For month
                        ' 3 and day 15 the suffix begins with "315", followed by the four-digit
                        ' year.
                        strRemoteFilename = Left(strOrginalFilename, strOrginalFilename.Length - 4) & "_" & Month(DateTime.Today()) & Day(DateTime.Today()) & Year(DateTime.Today()) & ".dat"
                        blnRtnValue = fnExchangeFile(strRemoteFilename, strDirectoryName & "\" & strOrginalFilename, strStreamMode)
                        If blnRtnValue = False Then
                            If bolDebug Then
                                WriteEventLog("SQLBackupService failed to upload " & strOrginalFilename)
                            End If
                            ' The counter starts at 1, so the loop ends at the second failed
                            ' upload. Files that are not sent are not tried again.
                            intTransmissionTries = intTransmissionTries + 1
                            If intTransmissionTries >= 3 Then
                                Exit For
                            End If
                        Else
                            If bolDebug Then
                                WriteEventLog("SQLBackupService successed uploading " & strOrginalFilename)
                            End If
                        End If
                    End If
                Next
            End If
            If bolDebug Then
                WriteEventLog("SQLBackupService completed FTP processing")
            End If

            ' QUIT is sent only while the connection flag is still set, because fnDisconnect
            ' throws when it is not.
            blnConnectStatus = fnCheckConnection()
            If Not blnConnectStatus Then
                Exit Function
            End If

            blnConnectStatus = fnDisconnect()

        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & " caused error in SQLBackupService:UploadBackupDir")
            End If
        End Try

    End Function

#Region "Public Methods..."
    ' Open Connection function
    ' Purpose: Connects to the FTP server and returns the connection status
    Public Function fnOpenConnection() As String

        Dim blnConnectStatus As Boolean
        Try
            fnConnect()
            blnConnectStatus = fnCheckConnection()
            If Not blnConnectStatus Then
                Return "NotConnected"
            End If
        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & "occurred in fnOpenConnection")
            End If
            Return ex.Message
        End Try
        Return "Connected"

    End Function
    ' Exchange File Function
    ' Purpose: Uploads a local file to the server 
    ' Inputs:
    ' strRemote - The name of the remote file
    ' strLocal - The name of the local file
    ' strStreamMode - The streaming mode to use for the transfer
    Public Function fnExchangeFile(ByVal strRemote As String, _
        ByVal strLocal As String, ByVal strStreamMode As String) As Boolean
        Dim blnConnectStatus As Boolean = fnCheckConnection()
        Dim blnTransferStatus As Boolean

        If Not blnConnectStatus Then
            Throw New System.Exception("Connection closed")
        End If

        blnTransferStatus = fnUploadFile(strLocal, strRemote, _
            strStreamMode)

        Try
            Return blnTransferStatus
        Catch ex As Exception
            Return False
        End Try
    End Function
    ' Status Function
    ' Purpose: Returns whether the control socket is connected to its host
    Public Function fnCheckConnection() As Boolean
        fnCheckConnection = blnIsConnected
    End Function
#End Region

#Region "Private Methods..."
    'IsValidResponse function
    ' Outputs: Returns the status of a FTP response.  True if the server has completed
    ' responding to a command, false otherwise.  
    Private Function IsValidResponse(ByVal strInput As String) As Boolean
        Dim strInputArray() As String = strInput.Split(ControlChars.Cr)


        ' If there is more than one criterias in array then the response is complete
        ' However, this is not always true.  Some responses (Such as the help response) contain
        ' cariage returns that confuse the response checking.  To make sure, we check
        ' the message header of the last line of the response against the first three
        ' characters of the response.
        '*** Server help responses contain a space in the 3rd character of the final
        ' line, Others contain a dash.  We check for the space in this function
        If strInputArray.Length > 1 Then
            Try
                ' Remove the ControlLineFeed that appears at the end of the process input.
                If strInputArray(strInputArray.Length - 2).Replace(ControlChars.CrLf, "").Substring(3, 1).Equals(" ") Then
                    IsValidResponse = True
                Else
                    Return False
                End If
            Catch
                Return False
            End Try
        Else
            Return False
        End If


    End Function

    ' Wait for reply function.
    ' Purpose: Waits for a response from the server after issuing a command
    Private Function fnWaitForReply()
        Dim tmrEnd As Date
        ' A VB array bound of 1024 holds 1025 bytes, and only one Receive is kept, so at most 1025
        ' bytes of a reply are read per wait.
        Dim bytData(1024) As Byte
        Dim intResults As Integer
        Dim strResponse As String = ""
        tmrEnd = Date.UtcNow.AddSeconds(1.0)

        ' Spins for about one second before reading, on the UTC clock, which does not wrap at
        ' midnight.
        Do
        Loop While Date.UtcNow < tmrEnd
        ' Check to see if there is a working connection available.
        If blnIsConnected = False Then
            Throw New Exception("Connection Closed")
        End If
        Do
            Try
                intResults = commandSocket.Receive(bytData)
                Exit Do
            Catch ex As Exception
                If bolDebug Then
                    WriteEventLog(ex.Message & " occurred in fnWaitForReply")
                End If
                Throw
            End Try
        Loop Until IsValidResponse(strResponse)

        strResponse &= ASCIIEncode.GetString(bytData, 0, intResults)

        If bolDebug Then
            WriteEventLog(strResponse)
        End If

        strResponseMessage = strResponse

        If strResponse.Length >= 3 Then
            ' Int16.Parse throws if the first three characters are not digits. The exception
            ' reaches the caller.
            shrtResponseCode = Int16.Parse(strResponse.Substring(0, 3))
        Else
            shrtResponseCode = 0
        End If

        ' Keeps only the first digit of the reply code, so 331 gives type 3 and 550 gives type 5.
        ' Types 4 and 5 are the FTP failure classes tested by the callers.
        shrtResponseType = Math.Floor(shrtResponseCode / 100)
    End Function

    ' Command Function
    ' Purpose: Issues commands to the server
    Private Function fnSendCommand(ByVal Command As String)

        Try

            ' Check to see if there is a working connection available.
            If blnIsConnected = False Then
                Throw New Exception("Connection Closed")
            End If

            ' FTP commands are terminated with CRLF.
            commandSocket.Send(ASCIIEncode.GetBytes(Command & ControlChars.CrLf))

            If bolDebug Then
                ' Keeps the FTP password out of the log file.
                If Command.StartsWith("PASS ") Then
                    WriteEventLog("PASS ****")
                Else
                    WriteEventLog(Command)
                End If
            End If

            fnWaitForReply() ' This function gets the response from the server after the command is sent

        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & "occurred in fnSendCommand")
            End If
            blnIsConnected = False
            shrtResponseCode = 0
            shrtResponseType = 0
            strResponseMessage = ""
        End Try
    End Function

    ' Connect Function
    ' Purpose: Connects to the FTP server
    Public Function fnConnect()
        Try
            HostIP = Dns.Resolve(strFTPServer).AddressList(0)
            commandSocket = New System.Net.Sockets.Socket( _
                HostIP.AddressFamily, _
                SocketType.Stream, _
                ProtocolType.Tcp)
            ' A port value that is not numeric makes CType throw. The connection is then marked
            ' closed and the method returns.
            commandSocket.Connect(New IPEndPoint(HostIP, CType(strFTPPort, Integer)))
            blnIsConnected = True
        Catch ex As Exception
            If bolDebug Then
                WriteEventLog("fnConnect:Error:" & ex.Message)
            End If
            blnIsConnected = False
            Exit Function
        End Try

        ' Wait for connection reply
        fnWaitForReply()

        ' Send the username
        fnSendCommand("USER " & strFTPUsername)

        ' At this point a response of 33X indicates we need to provide a 
        ' password for authentication.  See http://www.freesoft.org/CIE/RFC/959/40.htm
        If shrtResponseType = 4 Or shrtResponseType = 5 Then
            blnIsConnected = False
        Else
            ' Send the password
            fnSendCommand("PASS " & strFTPPassword)
            If shrtResponseType = 4 Or shrtResponseType = 5 Then
                blnIsConnected = False
            End If
        End If
        If Not blnIsConnected Then commandSocket.Close()
    End Function

    ' Upload function
    ' Purpose: Uploads a file to the FTP server.  Uses the supplied stream mode for transfer (ASCII vs. BINARY)
    ' See RFC 959 for further information (http://www.w3.org/Protocols/rfc959/)
    ' Inputs:
    ' strLocalFile - The name of the local file
    ' strRemoteFile - The name of the remote file
    ' strstreamModes - The streaming mode to use for the transfer
    ' Outputs:
    ' Boolean - True if success, false otherwise
    Public Function fnUploadFile(ByVal strLocalFile As String, ByVal strRemoteFile As String, ByVal strStreamModes As String) As Boolean
        ' Sends TYPE, then PORT, then STOR, then accepts the server's data connection and writes
        ' the file. The socket order follows active-mode FTP.
        Dim TotalBytes As Int64
        Dim LocalFileStream As FileStream
        Dim BytesSent As Integer
        Dim ListeningPort As Integer
        Dim newSocket As Socket
        Dim ListeningAddress As IPEndPoint

        'First we need to set the type to either BINARY or ASCII

        ' Check to see if there is a working connection available.
        If blnIsConnected = False Then
            Throw New Exception("Connection Closed")
        End If

        If strStreamModes = "I" Then
            ' &H49 is the character I, for the image (binary) type. &H41 is A, for the ASCII type.
            fnSendCommand("TYPE " & Convert.ToChar(&H49))
            If bolDebug Then
                WriteEventLog("TYPE " & Convert.ToChar(&H49))
            End If
        Else
            fnSendCommand("TYPE " & Convert.ToChar(&H41))
            If bolDebug Then
                WriteEventLog("TYPE " & Convert.ToChar(&H41))
            End If
        End If

        ' Now we need to create a data socket for the server to connect to.
        ' Setup a listening socket for the server to connect to

        Try

            ' This socket is IPv4 only, so the first address returned for the local host must be
            ' IPv4 for Bind to succeed.
            DataSocket = New Socket( _
                AddressFamily.InterNetwork, _
                SocketType.Stream, _
                ProtocolType.Tcp)

            ' This address is the one sent in PORT, so the FTP server must be able to reach it.
            localIp = Dns.Resolve(Dns.GetHostName).AddressList(0)

            ' Bind a listening socket to port 0.  This will force the networking 
            ' stack to give us a free listening port on the local address.
            DataSocket.Bind(New System.Net.IPEndPoint(localIp, 0))

            ' Tell the socket to start listening for connections (Max 5)
            DataSocket.Listen(5)

            ' get the port we are listening on.
            ListeningAddress = DataSocket.LocalEndPoint
            ' FTP PORT sends the port as two bytes, high then low; port 50123 is sent as 195,203
            ' because 195 * 256 + 203 = 50123.
            ListeningPort = Math.Floor(ListeningAddress.Port / 256)

            ' We need to tell the server ip address and port we are listening on
            fnSendCommand("PORT " & ListeningAddress.Address.ToString.Replace(".", ",") & "," & _
                (ListeningPort).ToString & "," & (ListeningAddress.Port Mod 256).ToString)

        Catch ex As Exception
            If bolDebug Then
                WriteEventLog("Winsock error: " & ex.ToString)
            End If
        End Try


        ' Send the STOR command
        fnSendCommand("STOR " & strRemoteFile)
        If bolDebug Then
            WriteEventLog("STOR " & strRemoteFile)
        End If

        Dim LocalFileAttributes As FileAttributes = _
        File.GetAttributes(strLocalFile)

        Try
            LocalFileStream = File.Open(strLocalFile, FileMode.OpenOrCreate)
        Catch ex As Exception
            If bolDebug Then
                WriteEventLog(ex.Message & " occurred in fnUploadFile")
            End If
            DataSocket.Close()
            Return False
        End Try

        TotalBytes = LocalFileStream.Length

        ' The data transfer happens only when the server did not refuse STOR with a 4xx or 5xx
        ' reply.
        If Not shrtResponseType = 4 And Not shrtResponseType = 5 Then

            Try
                ' The file is sent in pieces of at most 65536 bytes, so its size is not bound by
                ' the largest array or Integer count.
                Dim bytFileBuffer(65535) As Byte

                ' Waiting for a connection from the server.
                newSocket = DataSocket.Accept()
                If newSocket Is Nothing Then
                    If bolDebug Then
                        WriteEventLog("Winsock error: New " & Convert.ToString(System.Runtime.InteropServices.Marshal.GetLastWin32Error))
                    End If
                End If
                ' Read data from local file into byte array
                LocalFileStream.Seek(0, SeekOrigin.Begin)
                BytesSent = LocalFileStream.Read(bytFileBuffer, 0, bytFileBuffer.Length)
                Do While BytesSent > 0
                    newSocket.Send(bytFileBuffer, BytesSent, SocketFlags.None)
                    BytesSent = LocalFileStream.Read(bytFileBuffer, 0, bytFileBuffer.Length)
                Loop

            Catch ex As Exception
                If bolDebug Then
                    WriteEventLog(ex.Message & " occurred in fnUploadFile")
                End If
            Finally
                Try
                    newSocket.Shutdown(SocketShutdown.Both)
                    newSocket.Close()
                    LocalFileStream.Close()
                Catch
                    newSocket.Close()
                End Try
            End Try


            ' In stream mode the server treats the closing of the data connection as the end of
            ' the file, so the data socket is shut down above before the final transfer reply is
            ' awaited here.
            fnWaitForReply()
        End If
        LocalFileStream.Close()
        DataSocket.Close()
        ' The result reflects only the last reply received, which is the transfer completion when
        ' the upload ran.
        If Not shrtResponseType = 4 And Not shrtResponseType = 5 Then
            Return True
        Else
            Return False
        End If

    End Function

    ' Disconnect function
    ' Purpose: Quits the connection with the FTP Server
    Public Function fnDisconnect() As Boolean

        ' Check to see if there is a working connection available.
        If blnIsConnected = False Then
            Throw New Exception("Connection Closed")
        End If

        ' QUIT is sent before the control socket is closed. The flag is cleared even if Shutdown
        ' throws.
        fnSendCommand("QUIT")
        Try
            commandSocket.Shutdown(SocketShutdown.Both)
        Finally
            commandSocket.Close()
            blnIsConnected = False
        End Try

        If Not shrtResponseType = 4 And Not shrtResponseType = 5 Then
            Return True
        Else
            Return False
        End If
    End Function

    ' Change Dir Function
    ' Purpose: Changes to the requested directory 
    ' Inputs:
    ' strNewDirectory - The name of the directory to change to
    Public Function fnChangeToDir(ByVal strNewDirectory As String)

        ' Check to see if there is a working connection available.
        If blnIsConnected = False Then
            Throw New Exception("Connection Closed")
        End If

        fnSendCommand("CWD " & strNewDirectory)


    End Function

    ' Change Dir Function
    ' Purpose: Changes to Root Directory
    Public Function fnMoveToRoot()
        ' Check to see if there is a working connection available.
        If blnIsConnected = False Then
            Throw New Exception("Connection Closed")
        End If

        fnSendCommand("CWD " & "\")

    End Function
#End Region

    Public Sub RenameBackupFiles()
        Dim strFileNames() As String
        Dim strSourceName As String
        Dim strDestName As String

        Try
            strFileNames = Directory.GetFiles(strSqlSourceDir, "*.dat")
            For Each strSourceName In strFileNames
                ' "C:\bak\sales.dat" becomes "C:\bak\sales_" plus the date digits plus ".bkf".
                strDestName = Left(strSourceName, strSourceName.Length - 4) & "_" & Month(DateTime.Now()).ToString & Day(DateTime.Now()).ToString & Year(DateTime.Now()).ToString & ".bkf"
                ' Rename throws if the target already exists. Because the loop sits inside the
                ' Try, the remaining files are then left unrenamed.
                Rename(strSourceName, strDestName)
            Next
        Catch ex As Exception
            WriteEventLog(ex.Message)
        End Try
    End Sub

    Public Sub WriteEventLog(ByVal errMsg As String)
        ' Deal with error internally 
        On Error Resume Next

        Dim evtlgFile As StreamWriter
        Dim m_strDataFile As String
        ' There is one log file per day, appended to by every call, named event_ plus month, day
        ' and year without padding.
        m_strDataFile = strAppPath & "\event_" & Month(DateTime.Now()) & _
            Day(DateTime.Now()) & Year(DateTime.Now()) & ".log"

        ' Append mode
        evtlgFile = File.AppendText(m_strDataFile)
        evtlgFile.WriteLine(Now & ": " & errMsg & ControlChars.CrLf)

        ' Cleanup 
        evtlgFile.Close()

        ' Reset error handler 
        On Error GoTo 0
    End Sub

End Class
