Imports System.Threading

Public Class ProgramTests
    Private Const Line1 As String = "'2026/12/15','20261215','101500','M001','S01','P01','PAY','T0001','','TR1','',100,90,10,'1',500,'pts',0"
    Private Const Line2 As String = "'2026/12/15','20261215','101600','M001','S01','P01','PAY','T0002','','TR2','',200,190,10,'1',400,'pts',0"

    ''' <summary>Waits up to 20 s for a condition.</summary>
    Private Shared Function WaitFor(ByVal pCondition As Func(Of Boolean)) As Boolean
        Dim dEnd As Date = Now.AddSeconds(20)
        While Not pCondition() AndAlso Now < dEnd
            Thread.Sleep(50)
        End While
        Return pCondition()
    End Function

    <Fact>
    Public Sub DroppedFilesBecomeTxnDataRowsWhileEmptyAndRefusedFilesStay()
        ' The program runs in its own folder: JKOS_Empty.mdb there, DataPath=Data from HookSend.ini.
        Dim sOldDir As String = Environment.CurrentDirectory
        Dim sDir As String = NewFolder()
        File.Copy(Path.Combine(App.Path, "JKOS_Empty.mdb"), Path.Combine(sDir, "JKOS_Empty.mdb"))
        Environment.CurrentDirectory = sDir
        Dim oThread As Thread = Nothing
        Try
            Dim oClient As New CClientHandle
            Dim oMessages As New List(Of String)
            AddHandler oClient.Notify, Sub(s)
                                           SyncLock oMessages
                                               oMessages.Add(s)
                                           End SyncLock
                                       End Sub
            Dim sData As String = Path.Combine(sDir, "Data")
            Assert.True(Directory.Exists(sData))
            File.WriteAllText(Path.Combine(sData, "a.txt"), Line1 & vbCrLf)
            File.WriteAllText(Path.Combine(sData, "b.txt"), Line2 & vbCrLf)
            File.WriteAllText(Path.Combine(sData, "empty.txt"), "")
            File.WriteAllText(Path.Combine(sData, "bad.txt"), "'2026/12/15','refused'" & vbCrLf)
            Dim sErrFile As String = Path.Combine(App.Path, "Log_" & Format(Now, "yyyyMM") & ".err")
            Dim lErrBefore As Long = If(File.Exists(sErrFile), New FileInfo(sErrFile).Length, 0)

            oThread = New Thread(AddressOf oClient.RunHandle) With {.IsBackground = True}
            oThread.Start()
            Assert.True(WaitFor(Function() Not File.Exists(Path.Combine(sData, "a.txt")) AndAlso Not File.Exists(Path.Combine(sData, "b.txt"))))
            oClient.StopJob = True
            Assert.True(WaitFor(Function() oMessages.Contains("Stop")))

            Assert.True(File.Exists(Path.Combine(sData, "empty.txt")))
            Assert.True(File.Exists(Path.Combine(sData, "bad.txt")))
            Assert.True(New FileInfo(sErrFile).Length > lErrBefore)
            Assert.Equal(2, oMessages.Where(Function(s) s = "AddRecord").Count())
            Dim cn As New FitsConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(sDir, "JKOS.mdb"))
            Dim rs As FitsRS = cn.Execute("select TxnNo, TradeAmt, FileDate from TxnData order by TxnNo")
            Assert.Equal("T0001", rs("TxnNo"))
            Assert.Equal("100", rs("TradeAmt"))
            Assert.InRange(CDate(rs("FileDate")), Now.AddMinutes(-1), Now.AddMinutes(1))
            rs.MoveNext()
            Assert.Equal("T0002", rs("TxnNo"))
            Assert.False(rs.MoveNext())
            cn.Close()
        Finally
            If oThread IsNot Nothing Then oThread.Abort()
            Environment.CurrentDirectory = sOldDir
        End Try
    End Sub
End Class
