' Loads and saves one flat set of SQL Server, backup and FTP settings as an XML file whose path is
' set through XmlDoc. ReadConfiguration copies the text of each config/params child element into
' the private fields. WriteConfiguration rewrites the whole file from those same fields, so a
' read, then edits through the properties, then a write round-trips the settings. XmlDoc must be
' assigned before either call. Failures on both paths go to the error log through clsLogging, and
' only the write passes the error on to its caller.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Windows.Forms

Public Class clsConfXml

    ''' <summary>
    ''' Every exception caught in this class goes here, so its message lands in error.log beside the
    ''' executable rather than in front of the user.
    ''' </summary>
    Dim EventErrorLogs As New clsLogging

    Dim myXmlDocument As XmlDocument = Nothing
    ''' <summary>
    ''' All the reads in ReadConfiguration share this field, and each read assigns a new reader over
    ''' a single element.
    ''' </summary>
    Dim myXmlNodeReader As XmlNodeReader = Nothing
    Dim myXmlTextWriter As XmlTextWriter = Nothing

    Dim strSQLServer As String = ""
    Dim strServerUsername As String = ""
    Dim strServerPassword As String = ""
    Dim strBackupDir As String = ""

    Dim strFTPServer As String = ""
    Dim strFTPUsername As String = ""
    Dim strFTPPassword As String = ""
    Dim strFTPPort As String = ""
    Dim strFTPDestDir As String = ""

    ''' <summary>
    ''' Path of the XML file. Both methods use it as given, so a relative path is resolved against
    ''' the process's current directory.
    ''' </summary>
    Dim mstrXmlDoc As String = ""
    Dim mstrProcessTime As String = ""

    Public Property SQLServer() As String
        Get
            Return strSQLServer
        End Get

        Set(ByVal Value As String)
            strSQLServer = Value
        End Set
    End Property

    Public Property ServerUsername() As String
        Get
            Return strServerUsername
        End Get

        Set(ByVal Value As String)
            strServerUsername = Value
        End Set
    End Property

    Public Property ServerPassword() As String
        Get
            Return strServerPassword
        End Get

        Set(ByVal Value As String)
            strServerPassword = Value
        End Set
    End Property

    Public Property BackupDir() As String
        Get
            Return strBackupDir
        End Get

        Set(ByVal Value As String)
            strBackupDir = Value
        End Set
    End Property

    Public Property XmlDoc() As String
        Get
            Return mstrXmlDoc
        End Get

        Set(ByVal Value As String)
            mstrXmlDoc = Value
        End Set
    End Property

    Public Property ProcessTime() As String
        Get
            Return mstrProcessTime
        End Get

        Set(ByVal Value As String)
            mstrProcessTime = Value
        End Set
    End Property

    Public Property FTPServer() As String
        Get
            Return strFTPServer
        End Get

        Set(ByVal Value As String)
            strFTPServer = Value
        End Set
    End Property

    Public Property FTPUsername() As String
        Get
            Return strFTPUsername
        End Get

        Set(ByVal Value As String)
            strFTPUsername = Value
        End Set
    End Property

    Public Property FTPPassword() As String
        Get
            Return strFTPPassword
        End Get

        Set(ByVal Value As String)
            strFTPPassword = Value
        End Set
    End Property

    Public Property FTPPort() As String
        Get
            Return strFTPPort
        End Get

        Set(ByVal Value As String)
            strFTPPort = Value
        End Set
    End Property

    Public Property FTPDestDir() As String
        Get
            Return strFTPDestDir
        End Get

        Set(ByVal Value As String)
            strFTPDestDir = Value
        End Set
    End Property

    Public Sub ReadConfiguration()

        ' A missing file, or an XmlDoc still empty (File.Exists gives False for that), skips the
        ' read silently and leaves every field at its previous value.
        If (File.Exists(mstrXmlDoc)) Then
            Try
                myXmlDocument = New XmlDocument
                ' Keeps Load from fetching any external DTD or entity that the file refers to.
                myXmlDocument.XmlResolver = Nothing
                myXmlDocument.Load(mstrXmlDoc)

                ' Fields are filled in this order. If any step throws, the fields already read
                ' keep their new values and the rest keep their old ones, because the Catch only
                ' logs.
                myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/processtime"))
                ' Read moves the reader onto the element itself. Without it, ReadString returns
                ' an empty string.
                myXmlNodeReader.Read()
                ' ReadString returns the text, so a value stored as "a&amp;b" comes back as "a&b".
                mstrProcessTime = myXmlNodeReader.ReadString()

                ' Same three steps as for processtime: select the element, step onto it, take its
                ' text.
                myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/sqlmachine"))
                myXmlNodeReader.Read()
                strSQLServer = myXmlNodeReader.ReadString()

                myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/sqlusername"))
                myXmlNodeReader.Read()
                strServerUsername = myXmlNodeReader.ReadString()

                myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/sqlpassword"))
                myXmlNodeReader.Read()
                strServerPassword = myXmlNodeReader.ReadString()

                myXmlNodeReader = New XmlNodeReader(myXmlDocument.SelectSingleNode("config/params/backupdir"))
                myXmlNodeReader.Read()
                strBackupDir = myXmlNodeReader.ReadString()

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

            Catch expXmlError As Exception

                ' The error is logged and swallowed, so a caller can tell a failed read from a
                ' good one only by the field values.
                EventErrorLogs.WriteErrorLog(expXmlError.Message & " caused error in clsConfXml:ReadConfiguration")

            Finally
                If Not myXmlNodeReader Is Nothing Then
                    myXmlNodeReader.Close()
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The writer replaces the whole file with the current field values. The element names and the
    ''' config/params nesting are what ReadConfiguration's paths expect. An empty or bad path, or a
    ''' file that cannot be written, makes the writer throw; that error is logged and thrown again.
    ''' </summary>
    Public Sub WriteConfiguration()
        Try
            ' A Nothing encoding makes the writer use UTF-8 and leave the encoding attribute out
            ' of the declaration. The file is created, or truncated if it already exists.
            myXmlTextWriter = New XmlTextWriter(mstrXmlDoc, Nothing)
            myXmlTextWriter.Formatting = Formatting.Indented

            myXmlTextWriter.WriteStartDocument()
            myXmlTextWriter.WriteStartElement("config")
            ' Nothing as the namespace writes the element with no namespace, which matches the
            ' unprefixed paths that ReadConfiguration selects.
            myXmlTextWriter.WriteStartElement("params", Nothing)
            ' WriteElementString escapes markup characters, so a value "a&b" is stored as
            ' "a&amp;b" and read back as "a&b".
            myXmlTextWriter.WriteElementString("processtime", mstrProcessTime)
            myXmlTextWriter.WriteElementString("sqlmachine", strSQLServer)
            myXmlTextWriter.WriteElementString("sqlusername", strServerUsername)
            myXmlTextWriter.WriteElementString("sqlpassword", strServerPassword)
            myXmlTextWriter.WriteElementString("backupdir", strBackupDir)
            myXmlTextWriter.WriteElementString("ftpmachine", strFTPServer)
            myXmlTextWriter.WriteElementString("ftpusername", strFTPUsername)
            myXmlTextWriter.WriteElementString("ftppassword", strFTPPassword)
            myXmlTextWriter.WriteElementString("ftpport", strFTPPort)
            myXmlTextWriter.WriteElementString("ftpdestdir", strFTPDestDir)
            ' The first call closes params and the second closes config; WriteEndDocument then
            ' closes anything still left open.
            myXmlTextWriter.WriteEndElement()
            myXmlTextWriter.WriteEndElement()
            myXmlTextWriter.WriteEndDocument()

            ' Flush pushes buffered output to the file before Close; the Finally block covers the
            ' path where an earlier call threw.
            myXmlTextWriter.Flush()
            myXmlTextWriter.Close()

        Catch expXmlError As Exception

            EventErrorLogs.WriteErrorLog(expXmlError.Message & " caused error in clsConfXml:WriteConfiguration")
            ' Rethrows the original exception with its stack, unlike ReadConfiguration, which only
            ' logs.
            Throw

        Finally
            If Not myXmlTextWriter Is Nothing Then
                myXmlTextWriter.Close()
            End If
        End Try

    End Sub

End Class
