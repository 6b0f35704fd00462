' A plain stand-in SQL Server, for a machine where none can be had. It answers, over TDS 7.4
' without encryption, only what SQLBackupService sends: a login, "use master" / "exec
' sp_databases", and DBCC SHRINKDATABASE, sp_addumpdevice, BACKUP DATABASE, BACKUP LOG and
' sp_dropdevice with their parameters. Its databases are the <name>.mdf files of its data folder.
'
'   mono SqlServerStub.exe --user NAME --password PASSWORD [--data FOLDER] [--port PORT]
'
' It listens on 127.0.0.1 at PORT (1433 when none; 0 takes a free one) and prints
' "listening on 127.0.0.1,<port>" once it does.

Module Program

    Function Main(ByVal args() As String) As Integer
        Dim settings As New Dictionary(Of String, String) From {{"--data", "."}, {"--port", "1433"}}
        For i As Integer = 0 To args.Length - 2 Step 2
            settings(args(i)) = args(i + 1)
        Next
        If Not settings.ContainsKey("--user") OrElse Not settings.ContainsKey("--password") Then
            Console.WriteLine("Usage: SqlServerStub --user NAME --password PASSWORD [--data FOLDER] [--port PORT]")
            Return 1
        End If

        Dim server As New Server(settings("--user"), settings("--password"), settings("--data"))
        Console.WriteLine("listening on 127.0.0.1," & server.Start(Integer.Parse(settings("--port"))))
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

End Module
