Imports System.Net.Sockets

Public Class FtpUploadTests
    Implements IDisposable

    ''' <summary>
    ''' bak is the folder the service reads backups from; root is the folder the FTP server serves,
    ''' so uploaded files land under its up subfolder.
    ''' </summary>
    Private ReadOnly bak As String = NewFolder()
    Private ReadOnly root As String = NewFolder()
    Private ReadOnly port As Integer
    Private ReadOnly ftp As Diagnostics.Process

    ''' <summary>Starts a real FTP server, pyftpdlib, on a free port of 127.0.0.1.</summary>
    Public Sub New()
        ' Binding port 0 lets the OS choose a free port, and the listener stops at once so the FTP
        ' server can bind that same port.
        Dim probe As New TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Directory.CreateDirectory(Path.Combine(root, "up"))
        ' With -w the server accepts writes into root for the single user backup with password
        ' secret, which are the credentials the tests pass to RunOnce.
        Dim run As New Diagnostics.ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & port & " -w -d " & root & " -u backup -P secret")
        run.UseShellExecute = False
        run.RedirectStandardError = True
        ftp = Diagnostics.Process.Start(run)
        ftp.BeginErrorReadLine()
        ' Connects up to 100 times, 100 ms apart, for about ten seconds in all, so that tests
        ' begin only once the server accepts connections.
        For tries As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit after Kill lets the server release root before it is deleted.
        ftp.Kill()
        ftp.WaitForExit()
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub AtTheProcessTimeEachBackupIsUploadedUnderTodaysName()
        ' The bytes include 255 and CR LF, so a transfer that changed line endings or high bytes
        ' would fail the comparison.
        Dim bytes As Byte() = {0, 1, 2, 255, 13, 10}
        File.WriteAllBytes(Path.Combine(bak, "sales.dat"), bytes)
        File.WriteAllBytes(Path.Combine(bak, "stock.dat"), bytes.Reverse().ToArray())

        ' The arguments follow the order of the config elements: process time, then empty SQL
        ' machine, user and password, backup folder, FTP host, user, password, port and
        ' destination folder.
        RunOnce(ThisMinute(), "", "", "", bak, "127.0.0.1", "backup", "secret", port, "/up")

        Dim up As String = Path.Combine(root, "up")
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(up, "sales_" & DateSuffix & ".dat")))
        Assert.Equal(bytes.Reverse(), File.ReadAllBytes(Path.Combine(up, "stock_" & DateSuffix & ".dat")))
    End Sub

    <Fact>
    Public Sub ABackupOfMoreThanTwoGigabytesIsUploadedWhole()
        ' 2 GiB plus one byte is 2147483649, which is one more than Int32.MaxValue.
        Dim size As Long = 2L * 1024 * 1024 * 1024 + 1
        Using big As FileStream = File.Create(Path.Combine(bak, "big.dat"))
            big.SetLength(size)
        End Using

        RunOnce(ThisMinute(), "", "", "", bak, "127.0.0.1", "backup", "secret", port, "/up")

        Assert.Equal(size, New FileInfo(Path.Combine(root, "up", "big_" & DateSuffix & ".dat")).Length)
    End Sub

    <Fact>
    Public Sub WithAWrongFtpPasswordNothingLandsAndTheLogSaysSo()
        File.WriteAllBytes(Path.Combine(bak, "sales.dat"), {1})

        Dim log As String = RunOnce(ThisMinute(), "", "", "", bak, "127.0.0.1", "backup", "wrong", port, "/")

        ' Only the up folder made in the constructor may exist under root, so any file uploaded to
        ' "/" would show up here.
        Assert.Empty(Directory.GetFileSystemEntries(root).Where(Function(f) Not f.EndsWith("up")))
        ' 530 is the FTP reply code for a login that was not accepted.
        Assert.Contains("530", log)
        Assert.Contains("FTP connection closed try again", log)
    End Sub

End Class
