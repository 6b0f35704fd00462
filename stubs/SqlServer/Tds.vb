' The TDS 7.4 messages that the stand-in SQL Server reads and writes (part of SqlServerStub).

''' <summary>Reads client messages from, and writes server messages to, one connection.</summary>
Public Class TdsStream

    Public Const PreLogin As Byte = &H12
    Public Const Login7 As Byte = &H10
    Public Const SqlBatch As Byte = &H1
    Public Const Rpc As Byte = &H3
    Private Const Reply As Byte = &H4
    ''' <summary>
    ''' Replies always use 4096-byte packets. The packet size a client asks for in LOGIN7 is
    ''' ignored, and no packet-size change is sent as SQL Server would send one.
    ''' </summary>
    Private Const PacketSize As Integer = 4096

    Private ReadOnly net As Stream

    Public Sub New(ByVal net As Stream)
        Me.net = net
    End Sub

    ''' <summary>One whole message, put together from its packets; Nothing when the client has gone.</summary>
    Public Function Read(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not Fill(header) Then Return Nothing
            type = header(0)
            Dim body(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            If Not Fill(body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function Fill(ByVal buffer As Byte()) As Boolean
        Dim count As Integer = 0
        Do While count < buffer.Length
            Dim got As Integer = net.Read(buffer, count, buffer.Length - count)
            If got = 0 Then Return False
            count += got
        Loop
        Return True
    End Function

    ''' <summary>Sends a reply message in packets of at most the packet size.</summary>
    Public Sub Write(ByVal message As Byte())
        Dim offset As Integer = 0
        Dim id As Byte = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, message.Length - offset)
            Dim last As Boolean = offset + size = message.Length
            Dim packet(size + 7) As Byte
            packet(0) = Reply
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = id
            Array.Copy(message, offset, packet, 8, size)
            net.Write(packet, 0, packet.Length)
            offset += size
            id = CByte((id + 1) Mod 256)
        Loop While offset < message.Length
        net.Flush()
    End Sub

End Class

''' <summary>Builds the tokens of one reply.</summary>
Public Class TdsReply

    Private Const DoneMore As Short = &H1
    Private Const DoneError As Short = &H2
    Private Const DoneCount As Short = &H10
    ' Latin1_General_CI_AS
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly buffer As New MemoryStream
    Private ReadOnly w As New BinaryWriter(buffer, Encoding.Unicode)

    Public Function ToArray() As Byte()
        Return buffer.ToArray()
    End Function

    ''' <summary>The PRELOGIN answer: version 13.0, no encryption, no MARS.</summary>
    Public Shared Function PreLoginAnswer() As Byte()
        ' Token, offset and length of each option, then 0xFF, then the option data.
        Dim options As Byte()() = {New Byte() {13, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim tokens As Byte() = {0, 1, 2, 3, 4}
        Dim m As New MemoryStream
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            m.Write({tokens(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length)}, 0, 5)
            offset += options(i).Length
        Next
        m.WriteByte(&HFF)
        For Each data As Byte() In options
            m.Write(data, 0, data.Length)
        Next
        Return m.ToArray()
    End Function

    Private Sub BVarChar(ByVal text As String)
        w.Write(CByte(text.Length))
        w.Write(text.ToCharArray())
    End Sub

    Public Sub DatabaseChanged(ByVal newName As String, ByVal oldName As String)
        w.Write(CByte(&HE3))
        w.Write(CShort(3 + 2 * (newName.Length + oldName.Length)))
        w.Write(CByte(1))
        BVarChar(newName)
        BVarChar(oldName)
    End Sub

    ''' <summary>The server's collation, which the client writes with its string parameters.</summary>
    Public Sub CollationChanged()
        w.Write(CByte(&HE3))
        w.Write(CShort(1 + 1 + Collation.Length + 1))
        w.Write(CByte(7))
        w.Write(CByte(Collation.Length))
        w.Write(Collation)
        w.Write(CByte(0))
    End Sub

    Public Sub LoginAck()
        Const Name As String = "SqlServerStub"
        w.Write(CByte(&HAD))
        w.Write(CShort(1 + 4 + 1 + 2 * Name.Length + 4))
        w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, 4})
        BVarChar(Name)
        w.Write(New Byte() {13, 0, 0, 0})
    End Sub

    Public Sub [Error](ByVal number As Integer, ByVal severity As Byte, ByVal message As String, ByVal line As Integer)
        Dim server As String = Environment.MachineName
        w.Write(CByte(&HAA))
        w.Write(CShort(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * server.Length + 1 + 4))
        w.Write(number)
        w.Write(CByte(1))
        w.Write(severity)
        w.Write(CShort(message.Length))
        w.Write(message.ToCharArray())
        BVarChar(server)
        BVarChar("")
        w.Write(line)
    End Sub

    ''' <summary>COLMETADATA for nvarchar and int columns; a column name ending in "?" is nullable.</summary>
    Public Sub Columns(ByVal ParamArray columns As Object())
        w.Write(CByte(&H81))
        w.Write(CShort(columns.Length \ 2))
        For i As Integer = 0 To columns.Length - 1 Step 2
            Dim name As String = columns(i)
            w.Write(0)
            w.Write(If(name.EndsWith("?"), CShort(1), CShort(0)))
            If columns(i + 1) Is GetType(Integer) Then
                w.Write(New Byte() {&H26, 4})
            Else
                w.Write(CByte(&HE7))
                w.Write(CShort(256))
                w.Write(Collation)
            End If
            BVarChar(name.TrimEnd("?"c))
        Next
    End Sub

    ''' <summary>A ROW of string, integer and Nothing (NULL nvarchar) values.</summary>
    Public Sub Row(ByVal ParamArray values As Object())
        w.Write(CByte(&HD1))
        For Each value As Object In values
            If TypeOf value Is Integer Then
                w.Write(CByte(4))
                w.Write(CInt(value))
            ElseIf value Is Nothing Then
                w.Write(CShort(-1))
            Else
                w.Write(CShort(CStr(value).Length * 2))
                w.Write(CStr(value).ToCharArray())
            End If
        Next
    End Sub

    ''' <summary>DONE (token &amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF).</summary>
    Public Sub Done(ByVal token As Byte, ByVal more As Boolean, ByVal failed As Boolean, Optional ByVal rows As Integer = -1)
        w.Write(token)
        w.Write(CShort(If(more, DoneMore, 0) Or If(failed, DoneError, 0) Or If(rows >= 0, DoneCount, 0)))
        w.Write(CShort(0))
        w.Write(CLng(Math.Max(rows, 0)))
    End Sub

    Public Sub ReturnStatus(ByVal value As Integer)
        w.Write(CByte(&H79))
        w.Write(value)
    End Sub

End Class
