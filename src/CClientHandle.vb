Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.IO

''' <summary>
''' Polls the data folder, inserts the first line of each file as a TxnData row in an Access
''' database, and deletes the file once the insert succeeds. StopJob pauses the polling, and Notify
''' reports Start, Stop and AddRecord.
''' </summary>
Public Class CClientHandle
    Implements IDisposable

    Private Const Version As String = "1.0"
    ''' <summary>
    ''' RunHandle reads this on every pass. True pauses work without leaving the loop, and setting
    ''' it back to False clears mRefused so every refused file is tried again.
    ''' </summary>
    Public StopJob As Boolean = False
    ''' <summary>
    ''' This is the folder scanned for data files. It comes from the DataPath ini setting and is
    ''' created when missing, or falls back to App.Path when the setting is empty.
    ''' </summary>
    Private mDataPath As String = ""
    Private mLogFile As String = ""
    Private mErrFile As String = ""
    ' Files whose line the database refused, with the time each was written then; tried again once changed or on resuming.
    Private mRefused As New Dictionary(Of String, Date)
    Public Event Notify(ByVal psMessage As String)
    Private disposedValue As Boolean
    Public Sub New()
        On Error GoTo ErrorHandler
        mDataPath = bmBase.getIni("DataPath")
        If mDataPath <> "" Then
            If Not bmBase.DirExists(mDataPath) Then
                System.IO.Directory.CreateDirectory(mDataPath)
            End If
        Else
            mDataPath = App.Path
        End If
        ' Log names carry a yyyyMM stamp, so each month gets its own files. RunHandle rebuilds
        ' mLogFile on each pass, but mErrFile keeps the month fixed when the object is
        ' constructed.
        mLogFile = App.Path & "\Log_" & bmBase.FormatFS(Now, "yyyyMM") & ".log"
        mErrFile = App.Path & "\Log_" & bmBase.FormatFS(Now, "yyyyMM") & ".err"
        On Error GoTo 0
        Exit Sub
ErrorHandler:
        Call bmBase.ErrorSave("CClientHandle_New", "")
        ' After an error is saved, the constructor carries on with the next step, so a field set
        ' in a failing step keeps its empty default.
        Resume Next
    End Sub
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' 處置受控狀態 (受控物件)。
            End If

            Try


            Catch ex As Exception

            End Try
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The loop only ends with the process. It calls DoEvents on each pass so the host stays
    ''' responsive and StopJob changes made from it are seen.
    ''' </summary>
    Public Sub RunHandle()
        Dim bStop As Boolean = False
        Dim sDBFile As String = ""

        While True
            bmBase.DoEvents()
            mLogFile = App.Path & "\Log_" & bmBase.FormatFS(Now, "yyyyMM") & ".log"
            If Me.StopJob Then
                ' bStop holds the state last reported, so Notify fires once per change rather than
                ' on every pass.
                If bStop <> Me.StopJob Then
                    RaiseEvent Notify("Stop")
                    bStop = Me.StopJob
                End If
            Else
                If bStop <> Me.StopJob Then
                    RaiseEvent Notify("Start")
                    bStop = Me.StopJob
                    mRefused.Clear()
                End If

                ' With no database file, the pass ends here and the loop tries again at once.
                sDBFile = GetDBFile()
                If sDBFile = "" Then Continue While
                ' The Jet 4.0 OLE DB provider opens the file named by GetDBFile, which is relative
                ' and so resolved against the current directory.
                Dim sConnectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBFile & ";Persist Security Info=False"
                Dim cConn As New FitsConnection(sConnectString)
                If Not cConn.IsOpen Then Continue While

                Try
                    Dim sFiles() As String = {}
                    Try
                        sFiles = System.IO.Directory.GetFiles(mDataPath)
                    Catch ex As IOException
                        ' No data folder, as when it could not be made: nothing to read on this pass.
                    End Try
                    For Each sFile As String In sFiles
                        Dim dRefused As Date
                        ' A file refused before is skipped until its last write time changes, so a
                        ' rewritten file gets a fresh try while an unchanged one is not inserted
                        ' and logged again on every pass.
                        If mRefused.TryGetValue(sFile, dRefused) AndAlso dRefused = File.GetLastWriteTime(sFile) Then Continue For

                        Dim sValues As String
                        Try
                            Dim stream As StreamReader = New StreamReader(sFile, Encoding.Default)
                            sValues = stream.ReadLine
                            stream.Close()
                        Catch ex As IOException
                            ' Still held by the program that writes it: read on a later pass.
                            Continue For
                        End Try

                        ' ReadLine gives Nothing for an empty file, which VB's = treats as equal
                        ' to "", so empty files are skipped and left in place.
                        If sValues = "" Then
                            Continue For
                        End If

                        ' The line supplies the first eighteen column values and must already be
                        ' SQL literals separated by commas. FileDate is taken from
                        ' cConn.GetDateString.
                        Dim sSQL As String = "insert into TxnData ( OPDate, TradeDate, TradeTime,MerchantID, StoreID, POSID, TradeType," _
                                           & "TxnNo, RTxnNo, TradeNo, RefundTradeNo,TradeAmt, DebitAmt, RedeemAmt, PaymentType,AvailableAmt, " _
                                           & "RedeemName, IsRep ,FileDate ) values (" _
                                           & sValues & "," & cConn.GetDateString & ")"
                        bmBase.WriteLog(sSQL, mLogFile)
                        Try
                            cConn.Execute(sSQL)
                            ' The file is deleted only after a successful insert, so a failed
                            ' insert leaves it for a later pass.
                            bmBase.WriteLog(sFile, mLogFile)
                            System.IO.File.Delete(sFile)

                            RaiseEvent Notify("AddRecord")
                            bmBase.DoEvents()
                        Catch ex As Exception
                            bmBase.WriteLog("寫入資料庫錯誤:" & ex.Message, mErrFile)
                            ' The skip check at the top of the loop compares against this recorded
                            ' write time.
                            mRefused(sFile) = File.GetLastWriteTime(sFile)
                        End Try
                    Next
                Finally
                    ' A listing or reading error still closes the database before it leaves RunHandle.
                    cConn.Close()
                End Try
            End If
        End While

    End Sub

    Private Function GetDBFile() As String
        On Error GoTo ErrorHandler
        Dim sDBFile As String = "JKOS.mdb"
        Dim sEmptyFile As String = "JKOS_Empty.mdb"
        ' The working database is copied from the empty template on first use. With neither file
        ' present, RunHandle idles.
        If Not bmBase.FileExists(sDBFile) Then
            If Not bmBase.FileExists(sEmptyFile) Then
                Return ""
            Else
                System.IO.File.Copy(sEmptyFile, sDBFile)
            End If
        End If
        Return sDBFile

        On Error GoTo 0
        Exit Function
ErrorHandler:
        Call bmBase.ErrorSave("CClientHandle_GetDBFile", "")
        Resume Next
    End Function

End Class
