' The stand-in SQL Server's listener and what it does for each connection (part of SqlServerStub).

Public Class Server

    Private Shared ReadOnly SystemDatabases As String() = {"master", "model", "msdb", "tempdb"}
    Private Const Value As String = "(@\w+|N?'(?:[^']|'')*'|\[?\w+\]?)"
    Private Shared ReadOnly Statements As Regex() = {
        New Regex("^use\s+" & Value & "$", RegexOptions.IgnoreCase),
        New Regex("^exec(?:ute)?\s+sp_databases$", RegexOptions.IgnoreCase),
        New Regex("^dbcc\s+shrinkdatabase\s*\(\s*" & Value & "\s*\)$", RegexOptions.IgnoreCase),
        New Regex("^exec(?:ute)?\s+sp_addumpdevice\s+" & Value & "\s*,\s*" & Value & "\s*,\s*" & Value & "$", RegexOptions.IgnoreCase),
        New Regex("^backup\s+database\s+" & Value & "\s+to\s+" & Value & "$", RegexOptions.IgnoreCase),
        New Regex("^backup\s+log\s+" & Value & "\s+with\s+truncate_only$", RegexOptions.IgnoreCase),
        New Regex("^exec(?:ute)?\s+sp_dropdevice\s+" & Value & "$", RegexOptions.IgnoreCase)}

    Private ReadOnly loginName As String
    Private ReadOnly loginPassword As String
    Private ReadOnly dataFolder As String
    ''' <summary>Backup devices by name: their physical names. Every connection shares them.</summary>
    Private ReadOnly devices As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private listener As TcpListener

    Public Sub New(ByVal login As String, ByVal password As String, ByVal dataFolder As String)
        loginName = login
        loginPassword = password
        Me.dataFolder = Path.GetFullPath(dataFolder)
    End Sub

    ''' <summary>Listens on 127.0.0.1 at the port (0 for a free one) and returns the port.</summary>
    Public Function Start(ByVal port As Integer) As Integer
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim accepter As New Thread(AddressOf Accept)
        accepter.IsBackground = True
        accepter.Start()
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    Private Sub Accept()
        Try
            Do
                Dim client As TcpClient = listener.AcceptTcpClient()
                Dim session As New Thread(Sub() Serve(client))
                session.IsBackground = True
                session.Start()
            Loop
        Catch ex As SocketException
            ' Stopped.
        End Try
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim tds As New TdsStream(client.GetStream())
            Dim database As String = Nothing
            Dim type As Byte
            Try
                Do
                    Dim message As Byte() = tds.Read(type)
                    If message Is Nothing Then Exit Do
                    If type = TdsStream.PreLogin Then
                        tds.Write(TdsReply.PreLoginAnswer())
                    ElseIf type = TdsStream.Login7 Then
                        Dim reply As New TdsReply
                        database = LogIn(message, reply)
                        tds.Write(reply.ToArray())
                        If database Is Nothing Then Exit Do
                    ElseIf database IsNot Nothing AndAlso type = TdsStream.SqlBatch Then
                        Dim headers As Integer = HeadersLength(message)
                        Dim text As String = Encoding.Unicode.GetString(message, headers, message.Length - headers)
                        tds.Write(Execute(text, New Dictionary(Of String, String), database, False))
                    ElseIf database IsNot Nothing AndAlso type = TdsStream.Rpc Then
                        tds.Write(ExecuteRpc(message, database))
                    Else
                        ' Any other message type ends the connection. That includes an attention
                        ' packet, which SQL Server answers by cancelling the running request.
                        Exit Do
                    End If
                Loop
            Catch ex As IOException
                ' The client has gone.
            End Try
        End Using
    End Sub

    ''' <summary>Checks LOGIN7's login and password; the database it starts in, or Nothing.</summary>
    Private Function LogIn(ByVal message As Byte(), ByVal reply As TdsReply) As String
        Dim user As String = LoginText(message, 40)
        Dim secret As Byte() = New Byte(BitConverter.ToUInt16(message, 46) * 2 - 1) {}
        For i As Integer = 0 To secret.Length - 1
            ' The client swaps the halves of each byte, then XORs it with &HA5.
            Dim b As Integer = message(BitConverter.ToUInt16(message, 44) + i) Xor &HA5
            secret(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        If Not String.Equals(user, loginName, StringComparison.OrdinalIgnoreCase) OrElse Encoding.Unicode.GetString(secret) <> loginPassword Then
            reply.Error(18456, 14, "Login failed for user '" & user & "'.", 1)
            reply.Done(&HFD, False, True)
            Return Nothing
        End If
        Dim database As String = FindDatabase(LoginText(message, 68))
        ' When the database named in LOGIN7 is not found, the login falls back to master here,
        ' whereas SQL Server refuses the login.
        If database Is Nothing Then database = "master"
        reply.DatabaseChanged(database, "master")
        reply.CollationChanged()
        reply.LoginAck()
        reply.Done(&HFD, False, False)
        Return database
    End Function

    Private Shared Function LoginText(ByVal message As Byte(), ByVal at As Integer) As String
        Return Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, at), BitConverter.ToUInt16(message, at + 2) * 2)
    End Function

    ''' <summary>The length of the ALL_HEADERS that begin a batch or an RPC request.</summary>
    Private Shared Function HeadersLength(ByVal message As Byte()) As Integer
        Return BitConverter.ToInt32(message, 0)
    End Function

    ''' <summary>An RPC call of sp_executesql: its statement, then its parameters' declarations and values.</summary>
    Private Function ExecuteRpc(ByVal message As Byte(), ByVal database As String) As Byte()
        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        r.ReadBytes(HeadersLength(message))
        Dim nameLength As Integer = r.ReadUInt16()
        ' A procedure id other than 10 becomes "?" and fails as an unknown procedure, though SQL
        ' Server runs its other numbered system procedures.
        Dim procedure As String = If(nameLength = &HFFFF, If(r.ReadUInt16() = 10, "sp_executesql", "?"), New String(r.ReadChars(nameLength)))
        r.ReadUInt16()
        Dim values As New List(Of KeyValuePair(Of String, String))
        Try
            Do While r.BaseStream.Position < message.Length
                Dim name As New String(r.ReadChars(r.ReadByte()))
                r.ReadByte()
                values.Add(New KeyValuePair(Of String, String)(name, ReadValue(r)))
            Loop
        Catch ex As NotSupportedException
            Dim refused As New TdsReply
            refused.Error(8016, 16, ex.Message, 0)
            refused.Done(&HFE, False, True)
            Return refused.ToArray()
        End Try
        If Not procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse values.Count < 1 Then
            Dim unknown As New TdsReply
            unknown.Error(2812, 16, "Could not find stored procedure '" & procedure & "'.", 1)
            unknown.Done(&HFE, False, True)
            Return unknown.ToArray()
        End If
        Dim parameters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' The second value, the parameter declarations, is skipped, so declared names and types
        ' are never checked against the values as SQL Server checks them.
        For Each p As KeyValuePair(Of String, String) In values.Skip(2)
            parameters(p.Key) = p.Value
        Next
        Return Execute(values(0).Value, parameters, database, True)
    End Function

    ''' <summary>A parameter's TYPE_INFO and value: nvarchar, the type of the service's strings.</summary>
    Private Shared Function ReadValue(ByVal r As BinaryReader) As String
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &HE7
                Dim maxLength As Integer = r.ReadUInt16()
                r.ReadBytes(5)
                Dim data As Byte()
                If maxLength = &HFFFF Then
                    ' Partially length-prefixed: a total length, then chunks up to one of length 0.
                    If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
                    Dim chunks As New MemoryStream
                    Dim chunk As Integer = r.ReadInt32()
                    Do While chunk > 0
                        chunks.Write(r.ReadBytes(chunk), 0, chunk)
                        chunk = r.ReadInt32()
                    Loop
                    data = chunks.ToArray()
                Else
                    Dim length As Integer = r.ReadUInt16()
                    If length = &HFFFF Then Return Nothing
                    data = r.ReadBytes(length)
                End If
                Return Encoding.Unicode.GetString(data)
            Case Else
                Throw New NotSupportedException("The stand-in takes no parameter of TDS type &H" & Hex(type) & ".")
        End Select
    End Function

    ''' <summary>
    ''' Runs a batch, a statement a line. A statement that it does not know fails the whole batch,
    ''' as a syntax error does; a statement that fails when it runs does not stop the ones after it.
    ''' </summary>
    Private Function Execute(ByVal text As String, ByVal parameters As Dictionary(Of String, String), ByRef database As String, ByVal inProcedure As Boolean) As Byte()
        Dim reply As New TdsReply
        Dim doneToken As Byte = If(inProcedure, CByte(&HFF), CByte(&HFD))
        Dim lines As String() = text.Replace(vbCr, "").Split(vbLf(0))
        Dim batch As New List(Of KeyValuePair(Of Integer, Match))
        For n As Integer = 0 To lines.Length - 1
            ' This pattern also cuts at a -- inside a quoted string, which SQL Server keeps as
            ' text.
            Dim statement As String = Regex.Replace(lines(n), "--.*$", "").Trim().TrimEnd(";"c)
            If statement = "" Then Continue For
            Dim found As Match = Nothing
            For kind As Integer = 0 To Statements.Length - 1
                found = Statements(kind).Match(statement)
                If found.Success Then
                    batch.Add(New KeyValuePair(Of Integer, Match)(kind, found))
                    Exit For
                End If
            Next
            If Not found.Success Then
                reply.Error(102, 15, "Incorrect syntax near '" & statement & "'.", n + 1)
                reply.Done(&HFD, False, True)
                Return reply.ToArray()
            End If
        Next

        Dim failed As Boolean = False
        For i As Integer = 0 To batch.Count - 1
            Dim more As Boolean = inProcedure OrElse i < batch.Count - 1
            Try
                Dim args As String() = batch(i).Value.Groups.Cast(Of Group)().Skip(1).Select(Function(g) Resolve(g.Value, parameters)).ToArray()
                Select Case batch(i).Key
                    Case 0
                        Dim target As String = Existing(args(0))
                        reply.DatabaseChanged(target, database)
                        database = target
                        reply.Done(doneToken, more, False)
                    Case 1
                        reply.Columns("DATABASE_NAME", GetType(String), "DATABASE_SIZE?", GetType(Integer), "REMARKS?", GetType(String))
                        Dim names As List(Of String) = Databases()
                        For Each name As String In names
                            Dim file As String = Path.Combine(dataFolder, name & ".mdf")
                            ' Sizes come only from an .mdf file, so a database without one, such
                            ' as a system database, reports size 0, unlike SQL Server.
                            reply.Row(name, If(IO.File.Exists(file), CInt(New FileInfo(file).Length \ 1024), 0), Nothing)
                        Next
                        reply.Done(doneToken, more, False, names.Count)
                    ' DBCC SHRINKDATABASE and BACKUP LOG only check that the database exists, so
                    ' no file shrinks and no result set comes back. SQL Server of the 13.0 version
                    ' reported here rejects TRUNCATE_ONLY outright.
                    Case 2, 5
                        Existing(args(0))
                        reply.Done(doneToken, more, False)
                    Case 3
                        If Not args(0).Equals("disk", StringComparison.OrdinalIgnoreCase) Then
                            Throw New SqlError(15044, "'" & args(0) & "' is an unknown device type. Use 'disk', 'tape', or 'virtual_device'.")
                        End If
                        SyncLock devices
                            If devices.ContainsKey(args(1)) Then
                                Throw New SqlError(15061, "Add device request denied. A device with that name already exists.")
                            End If
                            ' Devices live only in this process's memory, shared by every
                            ' connection and lost when it exits, whereas SQL Server keeps them in
                            ' master.
                            devices(args(1)) = args(2)
                        End SyncLock
                        reply.Done(doneToken, more, False)
                    Case 4
                        Dim source As String = Path.Combine(dataFolder, Existing(args(0)) & ".mdf")
                        ' The physical name is a path as SQL Server on Windows reads it.
                        Dim target As String = Device(args(1)).Replace("\"c, "/"c).TrimEnd(" "c)
                        Try
                            ' The backup is a plain copy of the .mdf file that overwrites the
                            ' target. SQL Server writes a backup set and by default appends it to
                            ' the device.
                            File.Copy(source, target, True)
                        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                            Throw New SqlError(3201, "Cannot open backup device '" & target & "'. Operating system error: " & ex.Message)
                        End Try
                        reply.Done(doneToken, more, False)
                    Case 6
                        Device(args(0))
                        SyncLock devices
                            devices.Remove(args(0))
                        End SyncLock
                        reply.Done(doneToken, more, False)
                End Select
            Catch ex As SqlError
                failed = True
                reply.Error(ex.Number, 16, ex.Message, i + 1)
                reply.Done(doneToken, more, True)
            End Try
        Next
        If inProcedure Then
            reply.ReturnStatus(If(failed, 1, 0))
            reply.Done(&HFE, False, failed)
        End If
        Return reply.ToArray()
    End Function

    ''' <summary>A statement's value: a parameter, a quoted string or a name.</summary>
    Private Shared Function Resolve(ByVal token As String, ByVal parameters As Dictionary(Of String, String)) As String
        If token.StartsWith("@") Then
            If Not parameters.ContainsKey(token) Then Throw New SqlError(137, "Must declare the scalar variable """ & token & """.")
            Return parameters(token)
        End If
        If token.EndsWith("'") Then Return token.Substring(token.IndexOf("'"c) + 1, token.Length - token.IndexOf("'"c) - 2).Replace("''", "'")
        Return token.Trim("["c, "]"c)
    End Function

    ''' <summary>The system databases and one user database for each .mdf file of the data folder, by name.</summary>
    Private Function Databases() As List(Of String)
        Dim names As New List(Of String)(SystemDatabases)
        For Each file As String In Directory.GetFiles(dataFolder, "*.mdf")
            Dim name As String = Path.GetFileNameWithoutExtension(file)
            If Not names.Contains(name, StringComparer.OrdinalIgnoreCase) Then names.Add(name)
        Next
        names.Sort(StringComparer.OrdinalIgnoreCase)
        Return names
    End Function

    Private Function FindDatabase(ByVal name As String) As String
        Return Databases().FirstOrDefault(Function(d) d.Equals(name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function Existing(ByVal name As String) As String
        Dim found As String = FindDatabase(name)
        If found Is Nothing Then
            Throw New SqlError(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
        End If
        Return found
    End Function

    Private Function Device(ByVal name As String) As String
        SyncLock devices
            If Not devices.ContainsKey(name) Then
                Throw New SqlError(15012, "The device '" & name & "' does not exist. Use sys.backup_devices to show available devices.")
            End If
            Return devices(name)
        End SyncLock
    End Function

    Private Class SqlError
        Inherits Exception

        Public ReadOnly Number As Integer

        Public Sub New(ByVal number As Integer, ByVal message As String)
            MyBase.New(message)
            Me.Number = number
        End Sub
    End Class

End Class
