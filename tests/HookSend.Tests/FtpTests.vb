Imports System.Net
Imports System.Net.Sockets

''' <summary>Debian's pyftpdlib on 127.0.0.1, on a free port, with a user, a password and a folder of its own.</summary>
Public Class LocalFtpServer
    Implements IDisposable
    Public Const User As String = "hook"
    Public Const Password As String = "send"
    Public ReadOnly Port As Integer
    Public ReadOnly Root As String = NewFolder()
    Private ReadOnly mServer As Process

    Public Sub New()
        ' Binding to port 0 makes the system pick a free port, which is read and then released so
        ' the server can bind it.
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        Port = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
        ' pyftpdlib listens on the loopback interface at that port. -w allows writes, and the
        ' user, password and Root folder come from this class.
        Dim oStart As New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -w -u " & User & " -P " & Password & " -d """ & Root & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        mServer = Process.Start(oStart)
        ' Reading both streams asynchronously keeps the redirected pipes drained, so the server
        ' doesn't stall on a full buffer.
        mServer.BeginOutputReadLine()
        mServer.BeginErrorReadLine()
        ' The server is polled every 100 ms until it accepts a connection. After 15 seconds the
        ' When filter stops catching, so the SocketException escapes and the fixture fails.
        Dim dEnd As Date = Now.AddSeconds(15)
        Do
            Try
                Using oClient As New TcpClient("127.0.0.1", Port)
                    Exit Do
                End Using
            Catch ex As SocketException When Now < dEnd
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is killed and then awaited, so it is gone before the fixture is done.
        mServer.Kill()
        mServer.WaitForExit()
    End Sub
End Class

Public Class FtpTests
    Implements IClassFixture(Of LocalFtpServer)
    Private ReadOnly mServer As LocalFtpServer

    Public Sub New(ByVal pServer As LocalFtpServer)
        mServer = pServer
    End Sub

    Private Function NewFtp(Optional ByVal psPassive As String = "Y", Optional ByVal psPassword As String = LocalFtpServer.Password) As FitsFTP
        ' The port is passed as a string; by default the connection is passive and uses the right
        ' password.
        Return New FitsFTP("127.0.0.1", LocalFtpServer.User, psPassword, psPassive, mServer.Port.ToString())
    End Function

    <Theory>
    <InlineData("Y")>
    <InlineData("N")>
    Public Sub FilesGoUpAreListedAndComeDownWithTheirServerCopiesMarked(ByVal psPassive As String)
        ' Each mode works in its own folder, so the passive and active runs don't see each other's
        ' files.
        Dim sMode As String = If(psPassive = "Y", "passive", "active")
        Dim sLocal As String = NewFolder()
        Dim ftp As FitsFTP = NewFtp(psPassive)
        Assert.Equal(psPassive = "Y", ftp.PassiveMode)
        Assert.True(ftp.Open())
        Assert.True(ftp.MKDir(sMode))
        Assert.True(ftp.ChDir(sMode))
        ' The names include a '#', a space and a '%' followed by digits; each must reach the
        ' server unchanged, as the check on the server's copy of b#1.txt shows.
        For Each sName As String In {"a.txt", "b#1.txt", "c 50%41.dat"}
            File.WriteAllText(Path.Combine(sLocal, sName), "content of " & sName)
            Assert.True(ftp.PutFile(Path.Combine(sLocal, sName), sName))
        Next
        Assert.Equal("content of b#1.txt", File.ReadAllText(Path.Combine(mServer.Root, sMode, "b#1.txt")))
        Dim oList As New List(Of String)
        Assert.True(ftp.ListFile("*.txt", oList))
        Assert.Equal({"a.txt", "b#1.txt"}, oList.OrderBy(Function(s) s).ToArray())
        ' ListFile ends its search by logging in again, back in the login folder.
        Assert.True(ftp.ChDir(sMode))

        Dim sDown As String = NewFolder()
        File.WriteAllText(Path.Combine(sDown, "c 50%41.dat"), "old")
        ' GetFile overwrites the local file that is already there.
        Assert.True(ftp.GetFile(sDown, "c 50%41.dat"))
        Assert.Equal("content of c 50%41.dat", File.ReadAllText(Path.Combine(sDown, "c 50%41.dat")))
        Dim oFetched As New List(Of String)
        ' With a wildcard, GetFile fills the list with the names it fetched: the two .txt files.
        Assert.True(ftp.GetFile(sDown, "*.txt", oFetched))
        Assert.Equal(2, oFetched.Count)
        Assert.Equal("content of b#1.txt", File.ReadAllText(Path.Combine(sDown, "b#1.txt")))

        Assert.True(ftp.ChDir(sMode))
        Assert.True(ftp.ReNameFile("c 50%41.dat", "c.txt"))
        Dim sRenamed As String = NewFolder()
        oFetched.Clear()
        ' GetRenameFile fetches all three .txt files, counting the renamed c.txt. Afterwards the
        ' server folder holds only a.OK, b#1.OK and c.OK, so each fetched file is renamed to the
        ' .OK extension.
        Assert.True(ftp.GetRenameFile(sRenamed, "*.txt", oFetched))
        Assert.Equal(3, oFetched.Count)
        Assert.Equal("content of c 50%41.dat", File.ReadAllText(Path.Combine(sRenamed, "c.txt")))
        Assert.Equal({"a.OK", "b#1.OK", "c.OK"}, Directory.GetFiles(Path.Combine(mServer.Root, sMode)).Select(Function(s) Path.GetFileName(s)).OrderBy(Function(s) s).ToArray())
        ftp.Close()
    End Sub

    <Fact>
    Public Sub OpenAndPutFileTakeTheirErrorPaths()
        Dim ftp As New FitsFTP("", LocalFtpServer.User, LocalFtpServer.Password, "Y", mServer.Port.ToString())
        ' An empty host fails before any connection is made, and the reason is left in
        ' ErrorMesssage.
        Assert.False(ftp.Open())
        Assert.Equal("沒有設定FTP主機", ftp.ErrorMesssage)
        ftp = New FitsFTP("127.0.0.1", "", LocalFtpServer.Password, "Y", mServer.Port.ToString())
        Assert.False(ftp.Open())
        Assert.Equal("沒有設定FTP登入帳號", ftp.ErrorMesssage)
        ftp = NewFtp("Y", "wrong")
        Assert.False(ftp.Open())
        ' A wrong password gives a message naming the host and the user.
        Assert.Equal("無法登入FTP:127.0.0.1/" & LocalFtpServer.User, ftp.ErrorMesssage)

        ftp = NewFtp()
        Assert.True(ftp.Open())
        Dim sErr As String = ""
        ' The third argument receives the error text; here the local file is missing.
        Assert.False(ftp.PutFile(Path.Combine(NewFolder(), "none.txt"), "none.txt", sErr))
        Assert.StartsWith("檔案找不到:", sErr)
        Dim sFile As String = Path.Combine(NewFolder(), "x.txt")
        File.WriteAllText(sFile, "x")
        ' An upload into a remote folder that doesn't exist fails with a different message.
        Assert.False(ftp.PutFile(sFile, "no/such/folder/x.txt", sErr))
        Assert.StartsWith("上傳失敗", sErr)
        Assert.False(ftp.ChDir("no-such-folder"))
        ' A pattern that matches nothing makes GetFile return False.
        Assert.False(ftp.GetFile(NewFolder(), "*.none"))
        ftp.Close()
    End Sub

    <Fact>
    Public Sub StoredSettingsGiveTheServerAndThePassiveMode()
        ' The host, login, port and folders are read from the BKSendBHQ/FTP settings, but passive
        ' mode comes from the BK3/BKSendBHQ key. A lowercase "y" counts as passive and "N" does
        ' not.
        SaveSetting("BKSendBHQ", "FTP", "FtpHostIP", "127.0.0.1")
        SaveSetting("BKSendBHQ", "FTP", "FtpUserName", LocalFtpServer.User)
        SaveSetting("BKSendBHQ", "FTP", "FtpPassword", LocalFtpServer.Password)
        SaveSetting("BKSendBHQ", "FTP", "FtpPort", mServer.Port.ToString())
        SaveSetting("BKSendBHQ", "FTP", "SendDir", "out")
        SaveSetting("BKSendBHQ", "FTP", "GetDir", "in")
        SaveSetting("BK3", "BKSendBHQ", "chkPassiveMode", "y")
        ' The parameterless constructor reads all of these stored settings.
        Dim ftp As New FitsFTP
        Assert.Equal("out|in|True", ftp.SendDir & "|" & ftp.GetDir & "|" & ftp.PassiveMode)
        Assert.True(ftp.Open())
        ftp.Close()
        SaveSetting("BK3", "BKSendBHQ", "chkPassiveMode", "N")
        Assert.False(New FitsFTP().PassiveMode)
    End Sub
End Class
