Imports System.Threading

Public Class ProgramTests
    ''' <summary>
    ''' Each line is one record of quoted fields; the eighth field is the TxnNo and the twelfth is
    ''' the TradeAmt that is read back later.
    ''' </summary>
    Private Const Line1 As String = "'2026/12/15','20261215','101500','M001','S01','P01','PAY','T0001','','TR1','',100,90,10,'1',500,'pts',0"
    Private Const Line2 As String = "'2026/12/15','20261215','101600','M001','S01','P01','PAY','T0002','','TR2','',200,190,10,'1',400,'pts',0"
    Private Const Line3 As String = "'2026/12/15','20261215','101700','M001','S01','P01','PAY','T0003','','TR3','',300,290,10,'1',300,'pts',0"

    ''' <summary>Waits up to 20 s for a condition.</summary>
    Private Shared Function WaitFor(ByVal pCondition As Func(Of Boolean)) As Boolean
        ' Polls every 50 ms; the condition is checked once more at the end, so one that turns true
        ' at the deadline still counts.
        Dim dEnd As Date = Now.AddSeconds(20)
        While Not pCondition() AndAlso Now < dEnd
            Thread.Sleep(50)
        End While
        Return pCondition()
    End Function

    ''' <summary>The refusals written to the .err log past its length plBefore, read while the program may still write it.</summary>
    Private Shared Function Refusals(ByVal psFile As String, ByVal plBefore As Long) As Integer
        ' FileShare.ReadWrite allows the open while the program still has the log open for
        ' writing.
        Using oStream As New FileStream(psFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' Skips the older part of the log, so entries from earlier runs are not counted.
            oStream.Seek(plBefore, SeekOrigin.Begin)
            ' Splitting on the marker gives one more piece than there are markers, so n entries
            ' give n + 1 pieces.
            Return New StreamReader(oStream).ReadToEnd().Split({"寫入資料庫錯誤:"}, StringSplitOptions.None).Length - 1
        End Using
    End Function

    <Fact>
    Public Sub DroppedFilesBecomeTxnDataRowsWhileEmptyAndRefusedFilesStay()
        ' The program runs in its own folder: JKOS_Empty.mdb there, DataPath=Data from HookSend.ini.
        Dim sOldDir As String = Environment.CurrentDirectory
        ' The test opens JKOS.mdb in this folder later on, so the program is expected to build it
        ' there from the copied empty file.
        Dim sDir As String = NewFolder()
        File.Copy(Path.Combine(App.Path, "JKOS_Empty.mdb"), Path.Combine(sDir, "JKOS_Empty.mdb"))
        Environment.CurrentDirectory = sDir
        Dim oThread As Thread = Nothing
        Try
            Dim oClient As New CClientHandle
            Dim oMessages As New List(Of String)
            ' Notify may be raised on the worker thread, so adding to the list shared with the
            ' test thread is done under a lock.
            AddHandler oClient.Notify, Sub(s)
                                           SyncLock oMessages
                                               oMessages.Add(s)
                                           End SyncLock
                                       End Sub
            Dim CountOf As Func(Of String, Integer) = Function(psMessage)
                                                          SyncLock oMessages
                                                              Return oMessages.Where(Function(s) s = psMessage).Count()
                                                          End SyncLock
                                                      End Function
            Dim sData As String = Path.Combine(sDir, "Data")
            ' Building the handler is expected to have created the Data folder under the current
            ' directory already.
            Assert.True(Directory.Exists(sData))
            File.WriteAllText(Path.Combine(sData, "a.txt"), Line1 & vbCrLf)
            File.WriteAllText(Path.Combine(sData, "b.txt"), Line2 & vbCrLf)
            ' Two valid files, one empty file and one with a malformed line; only the valid ones
            ' should be imported and removed.
            File.WriteAllText(Path.Combine(sData, "empty.txt"), "")
            File.WriteAllText(Path.Combine(sData, "bad.txt"), "'2026/12/15','refused'" & vbCrLf)
            ' A file still held open by the program that writes it waits for a later pass.
            Dim oWriter As New StreamWriter(New FileStream(Path.Combine(sData, "c.txt"), FileMode.Create, FileAccess.Write, FileShare.None))
            oWriter.WriteLine(Line3)
            oWriter.Flush()
            ' The log is named by year and month under App.Path, not under the test folder; its
            ' length at the start marks where this run begins.
            Dim sErrFile As String = Path.Combine(App.Path, "Log_" & Format(Now, "yyyyMM") & ".err")
            Dim lErrBefore As Long = If(File.Exists(sErrFile), New FileInfo(sErrFile).Length, 0)

            ' Were a file that can't be read to end RunHandle, the waits below would fail.
            oThread = New Thread(Sub()
                                     Try
                                         oClient.RunHandle()
                                     Catch ex As IOException
                                     End Try
                                 End Sub) With {.IsBackground = True}
            oThread.Start()
            Assert.True(WaitFor(Function() Not File.Exists(Path.Combine(sData, "a.txt")) AndAlso Not File.Exists(Path.Combine(sData, "b.txt"))))
            ' c.txt is still locked, so it must still be there after a.txt and b.txt have been
            ' taken.
            Assert.True(File.Exists(Path.Combine(sData, "c.txt")))
            oWriter.Close()
            Assert.True(WaitFor(Function() Not File.Exists(Path.Combine(sData, "c.txt"))))
            ' The refused file is logged once, however many passes see it, and tried again on resuming.
            Assert.Equal(1, Refusals(sErrFile, lErrBefore))
            ' Stopping is reported as "Stop". Resuming reports "Start" and a new pass logs bad.txt
            ' once more, which brings the count to 2.
            oClient.StopJob = True
            Assert.True(WaitFor(Function() oMessages.Contains("Stop")))
            oClient.StopJob = False
            Assert.True(WaitFor(Function() oMessages.Contains("Start") AndAlso Refusals(sErrFile, lErrBefore) = 2))
            oClient.StopJob = True
            ' The second stop logs nothing further, so the count stays at 2.
            Assert.True(WaitFor(Function() CountOf("Stop") = 2))
            Assert.Equal(2, Refusals(sErrFile, lErrBefore))

            Assert.True(File.Exists(Path.Combine(sData, "empty.txt")))
            Assert.True(File.Exists(Path.Combine(sData, "bad.txt")))
            ' One AddRecord for each of the three valid files.
            Assert.Equal(3, CountOf("AddRecord"))
            Dim cn As New FitsConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(sDir, "JKOS.mdb"))
            Dim rs As FitsRS = cn.Execute("select TxnNo, TradeAmt, FileDate from TxnData order by TxnNo")
            Assert.Equal("T0001", rs("TxnNo"))
            Assert.Equal("100", rs("TradeAmt"))
            ' FileDate is the time of the import, so it must fall within a minute of now.
            Assert.InRange(CDate(rs("FileDate")), Now.AddMinutes(-1), Now.AddMinutes(1))
            rs.MoveNext()
            Assert.Equal("T0002", rs("TxnNo"))
            rs.MoveNext()
            Assert.Equal("T0003", rs("TxnNo"))
            ' MoveNext gives False at the end, which confirms there are exactly three rows.
            Assert.False(rs.MoveNext())
            cn.Close()
        Finally
            ' RunHandle keeps taking new passes, so the worker is aborted; the current directory
            ' is then restored for the other tests.
            If oThread IsNot Nothing Then oThread.Abort()
            Environment.CurrentDirectory = sOldDir
        End Try
    End Sub
End Class
