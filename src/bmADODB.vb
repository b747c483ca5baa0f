Option Compare Text

''' <summary>
''' Because of Option Compare Text at the top, every =, &lt;&gt; and Select Case string comparison
''' in this module ignores case, so "pg_sql" equals "PG_SQL" and "Rno" compares like "RNO". Every
''' method that takes an optional connection falls back to gCnt when it is Nothing.
''' </summary>
Module bmADODB
    ''' <summary>
    ''' Default connection for every method here whose optional connection argument is Nothing;
    ''' InitGCNT or InitINIgCNT opens it through ConnectADO.
    ''' </summary>
    Public gCnt As ADODB.Connection
    ''' <summary>
    ''' Final connection string of gCnt as InitGCNT builds it, password included; it is passed
    ''' through HidePassword before being logged.
    ''' </summary>
    Public gCntStr As String
    Public gGetNEWRNO As String = ""
    Public gWildCard As String = ""
    ''' <summary>
    ''' Shared scratch buffer for SQL text. Most methods overwrite it before executing, so after any
    ''' call it holds the last statement built, which LoadText2DB logs after a failed insert.
    ''' DeleteByKey, DeleteByRNo and UpdUserPwd declare a local vSQL and leave this one untouched.
    ''' </summary>
    Public vSQL As String
    Public vRecAffected As Object
    ''' <summary>
    ''' SetDBType writes gDBDscp as one of SQLITE, MS_SQL, ORACLE, PG_SQL, ACCESS or SQL_DB.
    ''' GetCodeDscp, GetNextXXNo, SetParamValue and GetParamValue read it to choose their SQL.
    ''' InitGCNT or InitINIgCNT fills gDS and gDBPwd.
    ''' </summary>
    Public gDS As String = "", gDBUser As String = "", gDBPwd As String = "", gIDMENUPwd As String = "", gDBDscp As String = ""

    ''' <summary>
    ''' Returns True when the primary data file has reached piMaxDBSize megabytes. sysfiles reports
    ''' size in 8 KB pages, so size*8/1024 is megabytes: 131072 pages gives 1024, which equals the
    ''' default limit and returns True, while 131071 pages gives about 1023.99 and returns False. No
    ''' row, or any error (logged through ErrorSave), leaves the result False.
    ''' </summary>
    Public Function CheckDBSizeMB(Optional ByVal piMaxDBSize As Integer = 1024, Optional pCnt As ADODB.Connection = Nothing) As Object
        On Error GoTo L1
        Dim rsDB As ADODB.Recordset
        Dim vDBMB As Decimal
        Dim vChkDBSize As Object
        rsDB = Nothing
        vChkDBSize = False
        Dim vCnt As ADODB.Connection : vCnt = Nothing
        If pCnt Is Nothing Then
            vCnt = gCnt
        Else
            vCnt = pCnt
        End If
        ' Only the first returned row is read. groupid = 1 keeps log files out, since sysfiles
        ' gives them groupid 0.
        vSQL = " select (size * 8 / 1024 ) as dbsize from sysfiles where groupid = 1"
        rsDB = vCnt.Execute(vSQL)
        vDBMB = 0
        If rsDB.EOF Then
            vDBMB = 0
        Else
            ' A Null value becomes "" here, and Val("") is 0.
            vDBMB = Val(rsDB.Fields(0).Value & "")
        End If
        If vDBMB < piMaxDBSize Then
        Else
            vChkDBSize = True
        End If
L0:
        On Error Resume Next
        Return vChkDBSize
L1:
        ErrorSave("CheckDBSizeMB")
        GoTo L0
        Resume Next
    End Function
    ''' <summary>
    ''' Probes for a table by counting with a WHERE clause that is never true, so no rows are
    ''' examined. If the table is missing, Execute raises and the handler logs the error and returns
    ''' False. A Nothing or closed connection also gives False without querying.
    ''' </summary>
    Public Function TableExists(ByVal pCnt As ADODB.Connection, ByVal pvTableName As String) As Boolean
        On Error GoTo L1
        Dim rs As ADODB.Recordset
        TableExists = False
        If pCnt Is Nothing Then

        Else
            If pCnt.State = ADODB.ObjectStateEnum.adStateClosed Then
                GoTo L0
            End If

            vSQL = "Select count(*) from " & pvTableName

            vSQL = vSQL & " Where 1 <> 1 "

            rs = pCnt.Execute(vSQL)
            If rs Is Nothing Then
            Else
                ' Any recordset coming back means the statement ran against an existing table.
                Return True
            End If
        End If
L0:
        On Error Resume Next
        Return TableExists
L1:
        ErrorSave("bmADODB_TableExists")
        GoTo L0
        Resume Next
        Return TableExists
    End Function

    ''' <summary>
    ''' Grants run rights from ID_Right. The group and user pair IDKIT/IDKIT, which SetRight assigns
    ''' in IDE mode, passes without a query. Otherwise a row for the group and program must exist
    ''' with RFlag equal to Y in any case. A missing row, any other flag or a failed query gives
    ''' False. Only gCnt is used.
    ''' </summary>
    Public Function ChkRight(ByVal pvGrpID As String, ByVal pvProgID As String) As Boolean
        Dim vRFlag As String = ""
        Dim rs As ADODB.Recordset = Nothing
        If gGrpID = "IDKIT" And gUserID = "IDKIT" Then
            Return True
        End If
        Try
            vSQL = "Select * from ID_Right " _
                & " Where GrpID = " & QuotStr(pvGrpID) _
                & " And ProgID = " & QuotStr(pvProgID)
            rs = gCnt.Execute(vSQL)
        Catch ex As Exception
            WriteErr(ex, "ADODB.ChkRight")
            Return False
        End Try
        If rs.EOF Then Return False
        vRFlag = rs.Fields("RFlag").Value & ""
        If UCase(vRFlag) <> "Y" Then Return False
        Return True

    End Function
    ''' <summary>
    ''' Looks up one code in xxCODE and returns its Dscp and Remark through the ByRef arguments,
    ''' with Null columns returned as "". Returns False when nothing matches or the query fails, and
    ''' leaves the outputs unchanged in both cases.
    ''' </summary>
    Public Function GetCodeDscp(ByVal psCodeType As String, ByVal psCode As String _
                                , ByRef psDscp As String _
                                , Optional ByRef psRemark As String = "" _
                                , Optional ByRef pCnt As ADODB.Connection = Nothing) As Boolean
        Dim rs As ADODB.Recordset = Nothing
        vSQL = "Select *  from xxCODE "
        ' On PostgreSQL both sides of the CodeType test are upper-cased, so "pay" finds "PAY". The
        ' Code column is compared exactly as passed on every dialect.
        If gDBDscp = "PG_SQL" Then
            vSQL = vSQL & " WHERE upper(CodeType) = " & QuotStr(UCase(psCodeType))
        Else
            vSQL = vSQL & " WHERE CodeType = " & QuotStr(psCodeType)
        End If

        vSQL = vSQL & "   AND Code = " & QuotStr(psCode)
        Try
            If pCnt Is Nothing = False Then
                rs = pCnt.Execute(vSQL)
            Else
                rs = gCnt.Execute(vSQL)
            End If

        Catch ex As Exception
            WriteErr(ex, "ADODB.getCodeDscp")
            Return False
        End Try

        If rs.EOF Then Return False
        psDscp = rs.Fields("Dscp").Value & ""
        psRemark = rs.Fields("Remark").Value & ""
        Return True

    End Function
    ''' <summary>
    ''' Issues the next serial number for a NoCode/NoBy pair according to the dialect. ACCESS and
    ''' SQLITE use the counter row in getNoMDB, PG_SQL calls the server function getnonext, and
    ''' MS_SQL calls the getNoNext stored procedure. Any other gDBDscp value, including ORACLE and
    ''' SQL_DB, returns True with piNoNext and psNoStr unchanged, so SetDBType must run first.
    ''' </summary>
    Public Function GetNextXXNo(psNoCode As String, psNoBy As String _
                              , ByRef piNoNext As Integer _
                              , ByRef psNoStr As String _
                              , Optional ByVal pCnt As ADODB.Connection = Nothing) As Boolean
        ' An omitted connection means gCnt. Because pCnt is ByVal, the caller's variable stays
        ' Nothing.
        If pCnt Is Nothing Then
            pCnt = gCnt
        End If
        Dim vErrMsg As String = ""
        Select Case gDBDscp
            Case "ACCESS", "SQLITE"
                If getNoMDB(psNoCode, psNoBy, piNoNext, psNoStr, pCnt) = False Then
                    vErrMsg = _T("編號程序錯誤") & "-NoCode:" & psNoCode & "/NoBy:" & psNoBy
                    ' Failures go to xxAPLOG through the three-argument WriteAPLog, so ActionID
                    ' holds today's date and Remark names the branch.
                    WriteAPLog(My.Application.Info.AssemblyName, "getNo_MDB", vErrMsg)
                    Return False
                End If
            Case "PG_SQL"
                ' The result row is read for the pnonext and pnonextstr columns. An exception from
                ' Execute is not caught here and reaches the caller; an empty result is logged and
                ' gives False.
                vSQL = "Select * From getnonext( " & QuotStr(psNoCode) & ", " & QuotStr(psNoBy) & " )"
                Dim rs As ADODB.Recordset
                rs = pCnt.Execute(vSQL)
                If rs.EOF Then
                    vErrMsg = _T("編號程序錯誤") & "-NoCode:" & psNoCode & "/NoBy:" & psNoBy
                    WriteAPLog(My.Application.Info.AssemblyName, "getNo_PGSQL", vErrMsg)
                    Return False
                End If
                piNoNext = Val(rs.Fields("pnonext").Value & "")
                psNoStr = rs.Fields("pnonextstr").Value & ""
            Case "MS_SQL"
                If getNoNext(psNoCode, psNoBy, piNoNext, psNoStr, pCnt) = False Then
                    vErrMsg = _T("編號程序錯誤") & "-NoCode:" & psNoCode & "/NoBy:" & psNoBy
                    WriteAPLog(My.Application.Info.AssemblyName, "getNo_MSSQL", vErrMsg)
                    Return False
                End If
                Debug.Print(piNoNext)
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Reads, increments and writes the xxNO counter row through a dynamic cursor opened with
    ''' pessimistic locking. The first request for a pair inserts the row with NoNext 2 and hands
    ''' out 1. Later requests hand out the stored NoNext and store NoNext+1: a stored 41 returns 41
    ''' and leaves 42.
    ''' </summary>
    Private Function getNoMDB(psNoCode As String, psNoBy As String _
                              , ByRef piNoNext As Long _
                              , ByRef psNoStr As String _
                              , ByRef pCnt As ADODB.Connection) As Boolean
        Dim rs As New ADODB.Recordset
        vSQL = "Select * From xxNO Where NoCode = " & QuotStr(psNoCode) _
            & "   And NoBy = " & QuotStr(psNoBy)
        Try
            rs.Open(vSQL, pCnt, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        Catch ex As Exception
            Return False
        End Try
        If rs.EOF Then
            rs.AddNew()
            rs.Fields("NoCode").Value = psNoCode
            rs.Fields("NoBy").Value = psNoBy
            rs.Fields("NoNext").Value = 2
            rs.Fields("FileDate").Value = Now
            rs.Fields("UpdDate").Value = Now
            piNoNext = 1
        Else
            rs.Fields("UpdDate").Value = Now
            piNoNext = Val(rs.Fields("NoNext").Value & "")
            rs.Fields("NoNext").Value = piNoNext + 1
        End If
        Try
            rs.Update()
        Catch ex As Exception
            ' The edit is dropped and the recordset closed, so the number row is not left locked.
            rs.CancelUpdate()
            rs.Close()
            Return False
        End Try

        ' Numbers up to 999 get a dash and three digits, larger ones plain digits. With NoBy "PO",
        ' 7 gives "PO-007", 1234 gives "PO1234", and 12345 keeps all its digits as "PO12345".
        If piNoNext > 999 Then
            psNoStr = psNoBy & Format(piNoNext, "0000")
        Else
            psNoStr = psNoBy & Format(piNoNext, "-000")
        End If
        rs.Close()
        rs = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Calls the server procedure getNoNext. Parameters.Refresh asks the provider for the
    ''' procedure's parameter list, which for SQL Server puts the return value at index 0. That is
    ''' why the inputs sit at 1 and 2 and the issued number and its string come back in outputs 3
    ''' and 4. adExecuteNoRecords skips building a recordset, since only output parameters are read.
    ''' Any failure is logged and returns False.
    ''' </summary>
    Private Function getNoNext(psNoCode As String, psNoBy As String _
                              , ByRef piNoNext As Long _
                              , ByRef psNoStr As String _
                              , ByRef pCnt As ADODB.Connection) As Boolean
        Dim cmd As New ADODB.Command
        Try
            With cmd
                .ActiveConnection = pCnt
                .CommandText = "getNoNext"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .Parameters.Refresh()
                .Parameters(1).Value = psNoCode
                .Parameters(2).Value = psNoBy
                .Execute(, , ADODB.ExecuteOptionEnum.adExecuteNoRecords)
                psNoStr = .Parameters(4).Value & ""
                piNoNext = Val(.Parameters(3).Value & "")

            End With
            Return True
        Catch ex As Exception
            WriteErr(ex, "bmADBODB.getNoNext")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Upserts one xxPARAM entry. An UPDATE runs first, and its affected-row count, returned
    ''' through the second Execute argument, decides whether an INSERT follows. A failed UPDATE is
    ''' logged and also leads to the INSERT. Returns False only when the INSERT affects no rows; an
    ''' exception from the INSERT is not caught here. gGetDate is pasted in as SQL, so SetDBType
    ''' must have set it.
    ''' </summary>
    Public Function SetParamValue(ByVal psParamID As String _
                                , ByRef psParamValue As String _
                                , Optional pCnt As ADODB.Connection = Nothing) As Boolean
        vSQL = "Update xxPARAM " _
            & " Set ParamValue = " & QuotStr(psParamValue) _
            & " , UpdDate = " & gGetDate
        If gDBDscp = "PG_SQL" Then
            vSQL = vSQL & " WHERE upper(ParamID) = " & QuotStr(psParamID.ToUpper)
        Else
            vSQL = vSQL & " WHERE ParamID = " & QuotStr(psParamID)
        End If
        Dim vCnt As Integer = 0
        Try
            If pCnt Is Nothing = False Then
                pCnt.Execute(vSQL, vCnt)
            Else
                gCnt.Execute(vSQL, vCnt)
            End If

        Catch ex As Exception
            WriteErr(ex, "bmADBODB.SetParamValue")
        End Try
        ' If the ID exists, the update count is 1 and nothing more runs. If it is absent, the
        ' count is 0 and a row is inserted with FileDate now. The insert stores the ID as given,
        ' even on PostgreSQL where the lookup upper-cases it.
        If vCnt < 1 Then
            vSQL = "INSERT INTO xxPARAM (ParamID, ParamValue, FileDate) " _
                & " VALUES ( " & QuotStr(psParamID) _
                & " , " & QuotStr(psParamValue) _
                & " , " & gGetDate & ")"
            If pCnt Is Nothing = False Then
                pCnt.Execute(vSQL, vCnt)
            Else
                gCnt.Execute(vSQL, vCnt)
            End If
            If vCnt < 1 Then Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Reads one xxPARAM value after trimming the ID; a blank ID returns False without querying. A
    ''' missing row sets psParamValue to "" and returns False. A row whose value is Null or empty
    ''' also returns False, so False cannot tell a missing entry from an empty one. On a query
    ''' failure the output keeps its previous value.
    ''' </summary>
    Public Function GetParamValue(ByVal psParamID As String _
                                , ByRef psParamValue As String _
                                , Optional pCnt As ADODB.Connection = Nothing) As Boolean

        Dim vParamID As String = psParamID.Trim()
        If vParamID = "" Then Return False
        vSQL = "select paramvalue from xxparam "
        If gDBDscp = "PG_SQL" Then
            vSQL = vSQL & " WHERE upper(ParamID) = " & QuotStr(vParamID.ToUpper)
        Else
            vSQL = vSQL & " WHERE ParamID = " & QuotStr(vParamID)
        End If

        Dim rs As ADODB.Recordset = Nothing
        Try
            If pCnt Is Nothing = False Then
                rs = pCnt.Execute(vSQL)
            Else
                rs = gCnt.Execute(vSQL)
            End If

        Catch ex As Exception
            WriteErr(ex, "bmADODB.GetParamValue")
            Return False
        End Try

        If rs.EOF Then
            psParamValue = ""
            Return False
        End If
        psParamValue = rs.Fields(0).Value & ""
        If psParamValue = "" Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Opens a fresh connection into pCnt, replacing whatever the caller's variable held.
    ''' Client-side cursors are set before Open. Commands time out after 30 seconds and the login
    ''' after pvTimeOut seconds. There is no As clause, so the Boolean comes back boxed as Object
    ''' and callers compare it with False. Failures are logged through ErrorSave.
    ''' </summary>
    Public Function ConnectADO(ByVal psCntStr As String _
                                 , ByRef pCnt As ADODB.Connection _
                                 , Optional ByVal pvTimeOut As Integer = 10)
        ConnectADO = False
        pCnt = New ADODB.Connection
        DoEvents()
        Try
            pCnt.ConnectionString = psCntStr
            pCnt.ConnectionTimeout = pvTimeOut
            pCnt.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            pCnt.CommandTimeout = 30
            pCnt.Open()
            Debug.Print("connection mode:" & pCnt.Mode)

            Return True
        Catch ex As Exception
            ErrorSave("ConnectADO")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Sets up the connection like ConnectADO but first tries a quick 3-second login. On failure it
    ''' logs the error and retries the same connection object with pvTimeOut. If both attempts fail,
    ''' the function ends with the False assigned at its start.
    ''' </summary>
    Public Function ConnectADO2(ByVal psCntStr As String, ByRef pCnt As ADODB.Connection, Optional ByVal pvTimeOut As Integer = 10) As Boolean
        ConnectADO2 = False
        Try
            pCnt = New ADODB.Connection
            DoEvents()
            pCnt.ConnectionString = psCntStr
            pCnt.ConnectionTimeout = 3
            pCnt.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            pCnt.CommandTimeout = 30
            pCnt.Open()
            Return True
        Catch ex As Exception
            ErrorSave("ConnectADO2_1")
            Try
                pCnt.ConnectionTimeout = pvTimeOut
                pCnt.Open()
                Return True
            Catch ex2 As Exception
                ErrorSave("ConnectADO2_2")
            End Try
        End Try

    End Function
    ''' <summary>
    ''' Loads the block format that WriteToCSV writes. A line starting with TABLECSV_ (any case)
    ''' switches the target table to the text after those nine characters. The next line is taken as
    ''' the column list, and if pbClearData is set the table is emptied then. Every later line is
    ''' pasted in as the VALUES list of an insert. Before any marker the table name is the file name
    ''' without extension, so a file with no marker uses its first line as the columns.
    ''' </summary>
    Public Function LoadTextToDB_ToBeDeleted(ByVal psFileName As String _
                        , Optional ByVal pbClearData As Boolean = True _
                        , Optional ByVal pCnt As ADODB.Connection = Nothing) As Boolean
        On Error GoTo L1
        LoadTextToDB_ToBeDeleted = False
        Dim vCnt As Object = ""
        Dim vTableName, vLine As String
        Dim vReader As System.IO.StreamReader
        Dim vTmp As String
        Dim vFields As String = ""
        If psFileName = "" Then Return False
        If FileExists(psFileName) = False Then Return False
        If pCnt Is Nothing Then
            pCnt = gCnt
        End If
        If pCnt Is Nothing Then Return False
        vTableName = GetFileNameNoExt(psFileName)
        vReader = New System.IO.StreamReader(psFileName, System.Text.Encoding.Default)
        vCnt = ""
        Do Until vReader.EndOfStream = True
            vLine = vReader.ReadLine
            If Left(vLine.ToUpper(), 9) = "TABLECSV_" Then
                vTableName = Mid(vLine, 10)
                vFields = ""
            ElseIf vFields = "" And vTableName <> "" Then
                vFields = vLine
                If pbClearData Then
                    vTmp = "delete from " & vTableName
                    pCnt.Execute(vTmp)
                End If

            ElseIf vTableName = "" Then
            Else
                ' TableExists runs for every data row. A missing table clears vTableName, so this
                ' row and every line up to the next marker fall into the empty branch above and
                ' are skipped.
                If TableExists(pCnt, vTableName) = False Then
                    vTableName = ""
                Else
                    vTmp = "insert into " & vTableName & " (" & vFields & ") values (" & vLine & ")"
                    pCnt.Execute(vTmp, vCnt)
                    ' An insert that affects no rows stops the load with False. An insert that
                    ' raises goes to L1, where ErrorProc logs it and the function returns its
                    ' initial False.
                    If vCnt < 1 Then
                        vReader.Close()
                        Return False
                    End If
                End If
            End If
        Loop
        LoadTextToDB_ToBeDeleted = True
L0:
        On Error Resume Next
        vReader.Close()
        Return LoadTextToDB_ToBeDeleted
L1:
        ErrorProc("LoadTextToDB")
        GoTo L0
        Resume Next
    End Function
    ''' <summary>
    ''' Deletes rows whose psFieldName equals the quoted key; the table and field names are pasted
    ''' into the SQL as given. Returns True only when at least one row was removed. An exception is
    ''' reported through ErrorProc and leaves the count at 0, so the result is False.
    ''' </summary>
    Public Function DeleteByKey(ByVal psTableName As String _
                        , ByVal psFieldName As String _
                        , ByVal psKey As String _
                        , Optional pCnt As ADODB.Connection = Nothing) As Boolean

        If pCnt Is Nothing Then pCnt = gCnt
        If pCnt Is Nothing Then Return False
        Dim vSQL As String
        Dim vCnt As Integer
        vSQL = "delete from " & psTableName _
            & " where " & psFieldName _
            & "  = " & QuotStr(psKey)
        Try
            pCnt.Execute(vSQL, vCnt)
        Catch ex As Exception
            ErrorProc("DeleteByKey:" & psTableName)
        End Try
        If vCnt > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Deletes by the numeric rno column. Val keeps only leading digits: "12abc" deletes rno 12,
    ''' while "abc" becomes 0 and targets rno 0. An empty table name or key returns False before any
    ''' SQL runs.
    ''' </summary>
    Public Function DeleteByRNo(ByVal psTableName As String _
                        , ByVal psRNo As String _
                        , Optional pCnt As ADODB.Connection = Nothing) As Boolean

        If pCnt Is Nothing Then pCnt = gCnt
        If pCnt Is Nothing Then Return False
        If psTableName = "" Or psRNo = "" Then Return False
        Dim vSQL As String
        Dim vCnt As Integer
        vSQL = "delete from " & psTableName _
            & " where rno = " & Val(psRNo)
        Try
            pCnt.Execute(vSQL, vCnt)
        Catch ex As Exception
            ErrorProc("DeleteByKey:" & psTableName)
        End Try
        If vCnt > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns the recordset for one rno, which is empty when no row matches, or Nothing when no
    ''' connection is available. An error from Execute propagates to the caller. Val turns the key
    ''' into a number as in DeleteByRNo.
    ''' </summary>
    Public Function GetRecByRNo(ByVal psTableName As String _
                        , ByVal psRNo As String _
                        , Optional pCnt As ADODB.Connection = Nothing) As ADODB.Recordset

        If pCnt Is Nothing Then pCnt = gCnt
        If pCnt Is Nothing Then Return Nothing
        Dim vRecSQL As String
        vRecSQL = "select * from " & psTableName _
            & " where rno = " & Val(psRNo)
        Return pCnt.Execute(vRecSQL)
    End Function
    ''' <summary>
    ''' Dumps a recordset to a new text file in the system default encoding. An existing file is
    ''' deleted first, and a failed delete is logged and returns False. Each row becomes its field
    ''' values joined by commas with no quoting, after a header of field names when pbHead is True.
    ''' The recordset is read from its current position and left at EOF.
    ''' </summary>
    Public Function WriteToText(ByVal psFile As String _
                                 , ByVal pRst As ADODB.Recordset _
                                 , Optional ByVal pbHead As Boolean = False) As Boolean
        If pRst Is Nothing Or psFile = "" Then Return False
        Dim vLine As String
        Dim vSW As System.IO.StreamWriter
        If FileExists(psFile) Then
            Try
                My.Computer.FileSystem.DeleteFile(psFile)
            Catch ex As Exception
                WriteLog(_T("無法刪除檔案") & ":" & psFile)
                Return False
            End Try
        Else
        End If
        vSW = New System.IO.StreamWriter(psFile, True, System.Text.Encoding.Default)
        Try
            If pbHead Then
                vLine = ""
                For i As Integer = 0 To pRst.Fields.Count - 1
                    If i > 0 Then vLine = vLine & ","
                    vLine = vLine & pRst.Fields(i).Name
                Next
                vSW.WriteLine(vLine)
                ' Each line is flushed as it is written, so rows written before an error stay in
                ' the file. The Finally block closes the writer on both paths.
                vSW.Flush()
            End If
            Do Until pRst.EOF
                vLine = ""
                For i As Integer = 0 To pRst.Fields.Count - 1
                    If i > 0 Then vLine = vLine & ","
                    vLine = vLine & pRst.Fields(i).Value
                Next
                vSW.WriteLine(vLine)
                vSW.Flush()
                pRst.MoveNext()
            Loop
        Catch ex As Exception
            WriteErr(ex, "WriteToText", _T("寫入檔案錯誤") & ":" & psFile)
            Return False
        Finally
            vSW.Close()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Appends one table block to psFileName: a TABLECSV_ marker line, a header of field names,
    ''' then one line per row, all leaving out any column named rno. Integer, decimal and floating
    ''' types are written raw, and every other type goes through QuotStr. LoadTextToDB_ToBeDeleted
    ''' pastes each row line into an INSERT. An empty recordset writes nothing and returns True, so
    ''' several calls can stack blocks for different tables in one file.
    ''' </summary>
    Public Function WriteToCSV(ByVal psFileName As String _
                             , ByVal psTableName As String _
                             , ByVal pRst As ADODB.Recordset) As Boolean

        If psFileName = "" Or psTableName = "" Then Return False
        If pRst.EOF() Then Return True
        Dim vLine As String
        Dim vSW As System.IO.StreamWriter
        vSW = New System.IO.StreamWriter(psFileName, True, System.Text.Encoding.Default)
        Try
            vLine = "TABLECSV_" & psTableName
            vSW.WriteLine(vLine)
            vSW.Flush()

            vLine = ""
            For i As Integer = 0 To pRst.Fields.Count - 1
                If pRst.Fields(i).Name.ToLower <> "rno" Then
                    If vLine <> "" Then vLine = vLine & ","
                    vLine = vLine & pRst.Fields(i).Name
                End If
            Next

            vSW.WriteLine(vLine)
            vSW.Flush()
            Do Until pRst.EOF
                vLine = ""
                Dim vVal As Object
                Dim vType As Integer
                For i As Integer = 0 To pRst.Fields.Count - 1
                    If pRst.Fields(i).Name.ToLower <> "rno" Then
                        If vLine <> "" Then vLine = vLine & ","
                        vType = pRst.Fields(i).Type
                        Select Case vType
                            Case ADODB.DataTypeEnum.adBigInt, ADODB.DataTypeEnum.adSmallInt, ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adTinyInt 'numeric
                                vLine = vLine & pRst.Fields(i).Value
                            Case ADODB.DataTypeEnum.adUnsignedTinyInt, ADODB.DataTypeEnum.adUnsignedSmallInt, ADODB.DataTypeEnum.adUnsignedInt, ADODB.DataTypeEnum.adUnsignedBigInt 'numeric
                                vLine = vLine & pRst.Fields(i).Value
                            Case ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adCurrency, ADODB.DataTypeEnum.adDecimal 'Decimal
                                vLine = vLine & pRst.Fields(i).Value
                            Case ADODB.DataTypeEnum.adSingle, ADODB.DataTypeEnum.adDouble
                                vLine = vLine & pRst.Fields(i).Value
                            Case Else
                                vVal = pRst.Fields(i).Value
                                vLine = vLine & QuotStr(vVal)
                        End Select
                    End If
                Next
                vSW.WriteLine(vLine)
                vSW.Flush()
                pRst.MoveNext()
            Loop
        Catch ex As Exception
            WriteErr(ex, "WriteToCSV", _T("寫入檔案錯誤") & ":" & psFileName)
            Return False
        Finally
            vSW.Close()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Picks the SQL dialect settings. Without an argument it inspects gCnt: PostgreSQL or SQLite3
    ''' in the connection string wins, and otherwise the first seven characters of the provider name
    ''' decide. That is why the cases read SQLOLED, MSDASQL and MICROSO; for example,
    ''' Microsoft.Jet.OLEDB.4.0 gives MICROSO. With a connection string only keywords are searched,
    ''' so MSDASQL is never produced there and an ODBC string without PostgreSQL falls to SQL_DB.
    ''' </summary>
    Public Sub SetDBType(Optional ByVal psCntStr As String = "")
        Dim vProv As String
        Dim vCntStr
        Dim vType As String = ""
        If psCntStr = "" Then
            vProv = gCnt.Provider
            vCntStr = gCnt.ConnectionString
            ' InStr(...) > 1 requires the keyword to start after the first character, so a string
            ' that begins with it does not match.
            If InStr(1, vCntStr, "PostgreSQL", CompareMethod.Text) > 1 Then
                vType = "POSTGRE"
            ElseIf InStr(1, vCntStr, "SQLite3", CompareMethod.Text) > 1 Then
                vType = "SQLITE3"
            Else
                vType = UCase(Left(vProv, 7))
            End If
        Else 'Use Connection String
            If InStr(1, psCntStr, "PostgreSQL", CompareMethod.Text) > 1 Then
                vType = "POSTGRE"
            ElseIf InStr(1, psCntStr, "SQLite3", CompareMethod.Text) > 1 Then
                vType = "SQLITE3"
            ElseIf InStr(1, psCntStr, "SQLOLEDB", CompareMethod.Text) > 1 Then
                vType = "SQLOLEDB"
            ElseIf InStr(1, psCntStr, "Microsoft.Jet", CompareMethod.Text) > 1 Then
                vType = "MICROSO"
            ElseIf InStr(1, psCntStr, "MSDAORA", CompareMethod.Text) > 1 Then
                vType = "MSDAORA"
            End If
        End If

        ' Every branch sets all five globals together: the current-time expression pasted into
        ' SQL, the LIKE wildcard, the date quote character, the new-key query and gDBDscp. Call
        ' this after connecting and before SetParamValue, WriteAPLog, UpdUserPwd or GetNextXXNo,
        ' which depend on them.
        Select Case vType
            Case "SQLITE3"
                gGetDate = "strftime('%Y-%m-%d %H:%M:%S' , 'now', 'localtime')"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT last_insert_rowid() AS NewRNo "
                gDBDscp = "SQLITE"
            Case "SQLOLEDB", "SQLOLED"
                gGetDate = "getDate()"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT @@IDENTITY AS 'NewRNo' "
                gDBDscp = "MS_SQL"
            Case "MSDAORA"
                gGetDate = "SYSDATE"
                gWildCard = "%"
                gQuotDateChar = "TO_DATE"
                gGetNEWRNO = " SELECT @@IDENTITY AS 'NewRNo' "
                gDBDscp = "ORACLE"
            Case "MSDASQL"
                gGetDate = "now()"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT lastval() AS NewRNo "
                gDBDscp = "PG_SQL"
            Case "MICROSO"
                gGetDate = "now()"
                gWildCard = "%"
                gQuotDateChar = "#"
                gGetNEWRNO = " SELECT @@IDENTITY AS 'NewRNo' "
                gDBDscp = "ACCESS"
            Case "POSTGRE"
                gGetDate = "now()"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT lastval() AS NewRNo "
                gDBDscp = "PG_SQL"
            Case Else
                gGetDate = "getDate()"
                gWildCard = "%"
                gQuotDateChar = "'"
                gGetNEWRNO = " SELECT @@IDENTITY AS 'NewRNo' "
                gDBDscp = "SQL_DB"
        End Select

    End Sub
    ''' <summary>
    ''' Inserts one xxAPLOG row for the current user and computer. This overload sets ActionID to
    ''' today's date as yyyyMMdd, or to the literal YYYYMMDD if formatting fails, and stores the
    ''' second argument in Remark. CR and LF are removed so the message stays on one line. Failures
    ''' are logged through WriteErr and never raised.
    ''' </summary>
    Public Sub WriteAPLog(ByVal psProgID As String, ByVal psActionIDRemark As String, ByVal psLogMsg As String, Optional ByRef pCnt As ADODB.Connection = Nothing)
        Dim vActionID As String
        Dim vLogMsg As String
        Try
            vActionID = FormatFS(Date.Today, "yyyyMMdd")
        Catch
            vActionID = "YYYYMMDD"
        End Try
        vLogMsg = Replace(psLogMsg, Chr(13), "", 1, , vbTextCompare)
        vLogMsg = Replace(vLogMsg, Chr(10), "", 1, , vbTextCompare)
        vSQL = "INSERT INTO xxAPLOG (" _
            & "  UserID,  LoginWS,  ProgID,  ActionID,  LogMsg,  Remark,  FileDate" _
            & "  ) VALUES ( " & QuotStr(gUserID) _
            & ", " & QuotStr(My.Computer.Name) _
            & ", " & QuotStr(psProgID) _
            & ", " & QuotStr(vActionID) _
            & ", " & QuotStr(vLogMsg) _
            & ", " & QuotStr(psActionIDRemark) _
            & ", " & gGetDate _
            & ") "
        Try
            If pCnt IsNot Nothing Then
                pCnt.Execute(vSQL)
            Else
                gCnt.Execute(vSQL)
            End If

        Catch ex As Exception
            WriteErr(ex, "bmADODB.WriteAPLog")
        End Try
    End Sub
    ''' <summary>
    ''' This overload takes an explicit ActionID and Remark. A call with four strings resolves here,
    ''' while three strings plus an optional connection resolve to the date-stamped version above.
    ''' </summary>
    Public Sub WriteAPLog(ByVal psProgID As String, ByVal psActionID As String, ByVal psLogMsg As String, ByVal psRemark As String, Optional ByRef pCnt As ADODB.Connection = Nothing)
        Dim vLogMsg As String
        vLogMsg = Replace(psLogMsg, Chr(13), "", 1, , vbTextCompare)
        vLogMsg = Replace(vLogMsg, Chr(10), "", 1, , vbTextCompare)
        vSQL = "INSERT INTO xxAPLOG (" _
            & "  UserID,  LoginWS,  ProgID,  ActionID,  LogMsg,  Remark,  FileDate" _
            & "  ) VALUES ( " & QuotStr(gUserID) _
            & ", " & QuotStr(My.Computer.Name) _
            & ", " & QuotStr(psProgID) _
            & ", " & QuotStr(psActionID) _
            & ", " & QuotStr(vLogMsg) _
            & ", " & QuotStr(psRemark) _
            & ", " & gGetDate _
            & ") "
        Try
            If pCnt IsNot Nothing Then
                pCnt.Execute(vSQL)
            Else
                gCnt.Execute(vSQL)
            End If

        Catch ex As Exception
            WriteErr(ex, "bmADODB.WriteAPLog2")
        End Try
    End Sub
    ''' <summary>
    ''' InitMsgDB prepares this message lookup state. Until then spGetMsg is Nothing and IDMsg
    ''' returns the ID itself.
    ''' </summary>
    Private rsMsg As ADODB.Recordset
    Private spGetMsg As ADODB.Command
    ''' <summary>
    ''' SetRight copies these flag values from the matching ID_Right row, AFlag into gAFlag and so
    ''' on. InitGCNT and SetRight set gAPID.
    ''' </summary>
    Public gDFlag, gUFlag, gAFlag, gPFlag, gQFlag As Object
    Public gAPID As String
    ''' <summary>
    ''' Returns the MsgText for psMsgID from the message database, or psMsgID itself when InitMsgDB
    ''' has not run or no row matches. Placeholders %%1 to %%3 are replaced in order, stopping at
    ''' the first empty argument. "Saved %%1 of %%2" with ps1 "3" and ps2 "5" gives "Saved 3 of 5",
    ''' but with ps1 "" the text comes back untouched even if ps2 is set.
    ''' </summary>
    Public Function IDMsg(ByVal psMsgID As String _
                            , Optional ByVal ps1 As String = "" _
                            , Optional ByVal ps2 As String = "" _
                            , Optional ByVal ps3 As String = "") As String
        Dim vMsg
        If spGetMsg Is Nothing Then
            Return psMsgID
        End If
        ' Parameter 0 is the single ? placeholder created in InitMsgDB.
        spGetMsg.Parameters(0).Value = psMsgID
        rsMsg = spGetMsg.Execute()
        If rsMsg.EOF Then
            Return psMsgID
        End If
        vMsg = rsMsg.Fields("MsgText").Value & ""
        If ps1 = "" Then Return vMsg
        vMsg = Replace(vMsg, "%%1", ps1, 1, , vbTextCompare)
        If ps2 = "" Then Return vMsg
        vMsg = Replace(vMsg, "%%2", ps2, 1, , vbTextCompare)
        If ps3 = "" Then Return vMsg
        vMsg = Replace(vMsg, "%%3", ps3, 1, , vbTextCompare)
        Return vMsg
    End Function

    ''' <summary>
    ''' Masks the value after the first Password= (any case) for logging.
    ''' "Server=s;Password=abc;Db=d" finds Password= at position 10, keeps the first 18 characters
    ''' through the equals sign and resumes at the next semicolon, giving
    ''' "Server=s;Password=****;Db=d". With no later semicolon, everything after the sign becomes
    ''' ****. A Jet "Database Password=" key matches too.
    ''' </summary>
    Private Function HidePassword(ByVal psCntStr As String) As String
        Dim vPos As Integer = InStr(1, psCntStr, "Password=", CompareMethod.Text)
        If vPos < 1 Then Return psCntStr
        Dim vEnd As Integer = InStr(vPos, psCntStr, ";")
        If vEnd < 1 Then Return Left(psCntStr, vPos + 8) & "****"
        Return Left(psCntStr, vPos + 8) & "****" & Mid(psCntStr, vEnd)
    End Function

    ''' <summary>
    ''' Opens gCnt and records its settings. When CheckIDE returns True, the connection string comes
    ''' from the ini file and gAPID is fixed to AP7. Otherwise gAPID comes from psAPID or the saved
    ''' APID setting, and the connection string and password are read from the saved settings keyed
    ''' by that APID. Any failure shows a message and ends the process with End. A return therefore
    ''' always means True with gCnt open and SetDBType applied.
    ''' </summary>
    Public Function InitGCNT(Optional ByVal psAPID As String = "") As Boolean
        Dim vAPID As String
        Dim vMsg As String

        If CheckIDE() Then
            gDS = getIni(gINIFile, "PARAM", "GCNT")
            gIDMENUCNTSTR = getIni("PARAM", "GCNTMENU")
            gCntStr = gDS
            gAPID = "AP7"

            WriteLog("APID:" & gAPID & ":" & HidePassword(gCntStr))
            If ConnectADO(gDS, gCnt) = False Then
                MsgBox(_T("連線失敗!") & vbCrLf & HidePassword(gDS))
                End
            End If
            SetDBType(gCntStr)
            Return True
        Else
            gIDMENUCNTSTR = GetSetting("SYS", "ID", "IDMENUCNTSTR", "")
            If psAPID = "" Then
                vAPID = GetSetting("SYS", "ID", "APID", "")
                gAPID = vAPID
            Else
                vAPID = psAPID
                gAPID = psAPID
            End If

            vMsg = ""

            gDS = GetSetting("ID_KIT", "ADOCntStr", vAPID, "")
            gDBPwd = GetSetting("ID_KIT", "DBPWD", vAPID, "")
            ' The stored password passes through Encrypt with a fixed key before use. It is
            ' appended only when the connection string has no Password= of its own, using the Jet
            ' database-password keyword for strings containing .Jet.
            gDBPwd = Encrypt(gDBPwd, "ID_KIT")

            If gDS = "" Then
                vMsg = _T("未設定連線字串!") & vbCrLf & _T("請系統管理人員檢查主選單系統設定")
                MsgBox(vMsg)
                End
            End If
            If InStr(1, gDS, "Password=", CompareMethod.Text) < 1 Then
                If InStr(1, gDS, ".Jet.", CompareMethod.Text) > 1 Then
                    gDS = gDS & ";Jet OLEDB:Database Password=" & gDBPwd & ";"
                Else
                    gDS = gDS & ";Password=" & gDBPwd & ";"
                End If
            End If
            gCntStr = gDS
            WriteLog("APID:" & gAPID & ", CntStr=>" & HidePassword(gCntStr))
            If ConnectADO(gCntStr, gCnt) = False Then
                vMsg = _T("連線失敗!") & vbCrLf & HidePassword(gDS) & vbCrLf
                MsgBox(vMsg)
                End
            Else
                SetDBType(gCntStr)
            End If
            Return True

        End If
    End Function
    ''' <summary>
    ''' Ini-only variant of InitGCNT. It reads GCNT from gINIFile, prompts for a password only for
    ''' SQLOLE strings that lack Password=, then connects. Unlike InitGCNT, it reports a failed
    ''' connection and returns False instead of ending. There is no As clause, so the Boolean is
    ''' returned as Object.
    ''' </summary>
    Public Function InitINIgCNT()
        InitINIgCNT = False
        gDS = getIni(gINIFile, "PARAM", "GCNT")
        If InStr(1, gDS, "SQLOLE", CompareMethod.Text) > 1 Then
            If InStr(1, gDS, "Password=", CompareMethod.Text) < 1 Then
                gDBPwd = InputBox(gDS, _T("資料庫連線密碼"), "xxxx")
                gDS = gDS & ";Password=" & gDBPwd & ";"
            End If

        End If

        If ConnectADO(gDS, gCnt) = False Then
            MsgBox(_T("連線失敗!") & vbCrLf & HidePassword(gDS) & vbCrLf & _T("請檢查GCNT設定:") & gINIFile)
            InitINIgCNT = False
        Else
            SetDBType(gDS)
            InitINIgCNT = True
        End If

    End Function

    ''' <summary>
    ''' Prepares message lookups for IDMsg. IDMSG.MDB must be in gWorkDir; if it is missing, a copy
    ''' from App.Path is made, and if there is still no file the function returns False. The Jet
    ''' connection opened here stays alive only through spGetMsg.ActiveConnection, with one
    ''' 30-character input parameter for the ? in the query. Any error is logged by ErrorSave and
    ''' returns False.
    ''' </summary>
    Public Function InitMsgDB() As Boolean
        On Error GoTo L1
        InitMsgDB = False
        Dim vMsg As String = ""
        Dim vMsgDBFile, pvCNTStr As String
        Dim cnt As ADODB.Connection
        vMsgDBFile = gWorkDir & "\IDMSG.MDB"
        If FileExists(vMsgDBFile) = False Then
            vMsg = _T("無法開啟訊息檔") & ":" & vMsgDBFile
            WriteLog(vMsg)
            If FileExists(App.Path & "\IDMSG.MDB") Then
                System.IO.File.Copy(App.Path & "\IDMSG.MDB", vMsgDBFile)
            End If
            If FileExists(vMsgDBFile) Then
            Else
                GoTo L0
            End If
        End If
        WriteLog(_T("訊息檔:") & vMsgDBFile)
        cnt = New ADODB.Connection
        pvCNTStr = "Provider=Microsoft.Jet.OLEDB.4.0;data source=" & vMsgDBFile & ";"
        cnt.Open(pvCNTStr)
        spGetMsg = New ADODB.Command
        With spGetMsg
            .ActiveConnection = cnt
            .CommandText = "Select * From Msg Where MsgID = ?"
            .CommandTimeout = 5
            .Parameters.Append(.CreateParameter("a", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 30))
        End With
        rsMsg = New ADODB.Recordset
        InitMsgDB = True
L0:
        On Error Resume Next
        Return InitMsgDB
L1:
        ErrorSave("InitMsgDB")
        GoTo L0
        Resume Next
        Return InitMsgDB
    End Function
    ''' <summary>
    ''' Holds one ID_Right row's flags while SetRight copies them into the globals.
    ''' </summary>
    Public Structure GrpUserRight
        Dim GrpID, UserID, ProgID As String
        Dim RFlag, AFlag, DFlag, UFlag, QFlag, PFlag As String
    End Structure
    ''' <summary>
    ''' Sets the run rights for psProgID. In IDE mode it assigns the IDKIT group and user, which
    ''' ChkRight passes, and returns True. Otherwise the group, user and menu connection string are
    ''' read from the saved settings. The user must exist in ID_User on the menu database, and an
    ''' ID_Right row for the group and program must exist with RFlag other than N. Any missing piece
    ''' sets psRetMsg and returns False.
    ''' </summary>
    Public Function SetRight(ByVal psProgID As String, ByRef psRetMsg As String, Optional pForm As System.Windows.Forms.Form = Nothing) As Boolean

        On Error GoTo L1

        Dim cnt As ADODB.Connection
        Dim rs As ADODB.Recordset
        Dim vOK As Boolean
        Dim vProgID As String = ""
        Dim vAPID As String = ""
        Dim vRight As New GrpUserRight
        Dim vTmp As String
        cnt = Nothing
        psRetMsg = ""
        If CheckIDE() Then
            gAPID = "APID"
            gGrpID = "IDKIT"
            gUserID = "IDKIT"
            gIDMENUCNTSTR = getIni("PARAM", "GCNTMENU")
            Return True
        End If
        gIDMENUTitle = GetSetting("SYS", "ID", "IDMENUTITLE", "")
        gIDMENUCNTSTR = GetSetting("SYS", "ID", "IDMENUCNTSTR", "")
        vAPID = GetSetting("SYS", "ID", "APID", "")
        gGrpID = GetSetting("SYS", "ID", "GrpID", "")
        gUserID = GetSetting("SYS", "ID", "UserID", "")
        If gUserID = "" Then
            psRetMsg = "No UserID!"
            Return False
        End If
        If gIDMENUCNTSTR = "" Then
            psRetMsg = "No IDMENUCNTSTR!"
            Return False
        End If

        ' GrpID and UserID are blanked in the saved settings right after reading and before any
        ' connection, so they serve one call only. A second call without new values fails with "No
        ' UserID!".
        SaveSetting("SYS", "ID", "GrpID", "")
        SaveSetting("SYS", "ID", "UserID", "")
        vTmp = ""

        If ConnectADO(gIDMENUCNTSTR, cnt) = False Then
            psRetMsg = "Connect_IDMENU_Fail:" & gIDMENUCNTSTR
            Return False
        End If

        vSQL = "Select * from ID_User " _
            & " Where UserID = " & QuotStr(gUserID)
        rs = cnt.Execute(vSQL)
        WriteLog(HidePassword(cnt.ConnectionString))
        If rs.EOF Then
            psRetMsg = "ErrorNoUserRec:" & gUserID
            cnt.Close()
            Return False
        End If
        gUserPwd = rs.Fields("UserPwd").Value & ""

        ' The program is looked up by its file name without extension. When no row exists, the
        ' name is mapped once to an alternate ID by prefix (APSENDHQ, other APS, APV, AP6, AP402,
        ' everything else) and looked up again. Select Case ignores case here under Option Compare
        ' Text.
        vProgID = GetFileNameNoExt(psProgID)
        vSQL = "Select * from ID_Right " _
            & " Where GrpID = " & QuotStr(gGrpID) _
            & " And ProgID = " & QuotStr(vProgID)
        rs = cnt.Execute(vSQL)
        If rs.EOF Then
            Select Case LeftFS(vProgID, 3)
                Case "APS" '出貨
                    If UCase(vProgID) = "APSENDHQ" Then
                        vProgID = "BKSendBHQ"
                    Else
                        vProgID = "ID01" & RightFS(vProgID, 2)
                    End If
                Case "APV" '出貨
                    vProgID = "VIP" & RightFS(vProgID, 3)
                Case "AP6"
                    vProgID = "BHQ0" & RightFS(vProgID, 3)
                Case Else
                    If vProgID = "AP402" Then
                        vProgID = "BKPO"
                    Else
                        vProgID = "BK0" & RightFS(vProgID, 3)
                    End If
            End Select

            vSQL = "Select * from ID_Right " _
                & " Where GrpID = " & QuotStr(gGrpID) _
                & " And ProgID = " & QuotStr(vProgID)
            rs = cnt.Execute(vSQL)
        End If

        If rs.EOF Then
            psRetMsg = "ErrorNoRightRec:" & gGrpID & "-" & vProgID
            cnt.Close()
            Return False
        End If

        vRight.RFlag = rs.Fields("RFlag").Value & ""
        ' Only an RFlag of "N" (any case) blocks the run here, so an empty flag still allows it,
        ' unlike ChkRight, which requires Y.
        If vRight.RFlag = "N" Then
            psRetMsg = "ErrorNoRunRight"
            cnt.Close()
            Return False
        End If
        vRight.AFlag = rs.Fields("AFlag").Value & ""
        vRight.DFlag = rs.Fields("DFlag").Value & ""
        vRight.UFlag = rs.Fields("UFlag").Value & ""
        vRight.QFlag = rs.Fields("QFlag").Value & ""
        vRight.PFlag = rs.Fields("PFlag").Value & ""

        gAFlag = vRight.AFlag
        gDFlag = vRight.DFlag
        gUFlag = vRight.UFlag
        gQFlag = vRight.QFlag
        gPFlag = vRight.PFlag
        cnt.Close()
        Return True
' On the error path ErrorProc logs the error, the local connection is closed, and vOK, which is
' never assigned, returns False.
L0:
        On Error Resume Next
        cnt.Close()
        cnt = Nothing
        Return vOK
L1:
        ErrorProc("SetRight")
        GoTo L0
        Resume Next
    End Function
    ''' <summary>
    ''' Stores the IDCryptB form of pvPWD as UserPwd for one user in ID_User on gCnt and stamps
    ''' PwdUpdDate with the gGetDate expression. True means the statement ran without error, even if
    ''' no user matched.
    ''' </summary>
    Public Function UpdUserPwd(ByVal pvPWD As Object, ByVal pvUserID As Object) As Boolean
        Dim vTable As Object = "ID_User"
        Dim vPWD As Object = IDCryptB(pvPWD)
        Dim vSQL As Object

        vSQL = "UPDATE " & vTable _
              & " SET UserPwd = " & QuotStr(vPWD) _
              & " , PwdUpdDate = " & gGetDate _
              & " WHERE UserID = " & QuotStr(pvUserID)

        Try
            gCnt.Execute(vSQL)
            Return True
        Catch ex As Exception
            WriteErr(ex, "bmADODB.UpdUserPwd")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes a recordset as a header of field names and one line per row, overwriting the file
    ''' unless pbAppendMode is set; appending repeats the header. An empty recordset returns False
    ''' and creates no file. A first column named RNO is left out, and the other columns keep their
    ''' order.
    ''' </summary>
    Public Function SaveRST2CSV(pRST As ADODB.Recordset, psFileName As String, Optional pbAppendMode As Boolean = False) As Boolean
        If pRST.EOF Then
            Return False
        End If
        Dim vSW As System.IO.StreamWriter = Nothing
        Try
            vSW = New System.IO.StreamWriter(psFileName, pbAppendMode, System.Text.Encoding.Default)

            Dim vi As Object = 0, vii As Object = 0
            Dim vLine As String = ""
            Dim vValue As Object
            Dim vType As Object
            Dim vBeginIndex As Integer = 0
            If UCase(pRST.Fields(0).Name) = "RNO" Then
                vBeginIndex = 1
            Else
                vBeginIndex = 0
            End If
            For vi = vBeginIndex To pRST.Fields.Count - 1

                If vi = vBeginIndex Then
                    vLine = pRST.Fields(vi).Name & ""
                Else
                    vLine = vLine & "," & pRST.Fields(vi).Name & ""
                End If
            Next
            vSW.WriteLine(vLine)
            Do Until pRST.EOF
                vii = vii + 1
                For vi = vBeginIndex To pRST.Fields.Count - 1
                    vValue = pRST.Fields(vi).Value & ""
                    vType = pRST.Fields(vi).Type
                    ' Values are turned into SQL literals for LoadText2DB. Strings go through
                    ' QuotStr, and dates are formatted with yyyy/MM/dd HH:mm:ss and quoted, or
                    ' become NULL when empty. Numeric types pass through Val, so an empty number
                    ' becomes 0. Types not listed, such as Boolean or binary, are written as their
                    ' text.
                    Select Case vType
                        Case ADODB.DataTypeEnum.adBSTR, ADODB.DataTypeEnum.adChar, ADODB.DataTypeEnum.adLongVarChar, ADODB.DataTypeEnum.adLongVarWChar
                            vValue = QuotStr(vValue)
                        Case ADODB.DataTypeEnum.adVarChar, ADODB.DataTypeEnum.adVarWChar, ADODB.DataTypeEnum.adWChar
                            vValue = QuotStr(vValue)
                        Case ADODB.DataTypeEnum.adDate, ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adDBTimeStamp, ADODB.DataTypeEnum.adDBTime
                            If vValue = "" Then
                                vValue = "NULL"
                            Else
                                vValue = QuotStr(Format(vValue, "yyyy/MM/dd HH:mm:ss"))
                            End If
                        Case ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adBigInt, ADODB.DataTypeEnum.adCurrency, ADODB.DataTypeEnum.adDecimal, ADODB.DataTypeEnum.adNumeric 'numeric
                            vValue = Val(vValue)
                        Case ADODB.DataTypeEnum.adSingle, ADODB.DataTypeEnum.adDouble, ADODB.DataTypeEnum.adSmallInt, ADODB.DataTypeEnum.adTinyInt 'numeric
                            vValue = Val(vValue)
                        Case ADODB.DataTypeEnum.adUnsignedBigInt, ADODB.DataTypeEnum.adUnsignedInt 'numeric
                            vValue = Val(vValue)
                        Case ADODB.DataTypeEnum.adUnsignedTinyInt, ADODB.DataTypeEnum.adUnsignedSmallInt 'numeric
                            vValue = Val(vValue)
                    End Select
                    If vi = vBeginIndex Then
                        vLine = vValue & ""
                    Else
                        vLine = vLine & "," & vValue & ""
                    End If
                Next
                vSW.WriteLine(vLine)
                pRST.MoveNext()
            Loop
            vSW.Close()
            Return True
        Catch ex As Exception
            MsgBox("Error:" & ex.Message)
            If vSW IsNot Nothing Then
                vSW.Close()
            End If
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Loads a file like the one SaveRST2CSV writes into psTable. The first line lists the columns,
    ''' and each later line becomes one INSERT whose values are pasted in as SQL literals.
    ''' pvRecCount counts every data line, and pvErrCount counts those rejected for a wrong number
    ''' of fields or a failed insert. Rejected lines are logged and loading continues. True means
    ''' the file was read through, errors included; only a missing file or a read failure gives
    ''' False.
    ''' </summary>
    Public Function LoadText2DB(psFileName As String _
                                          , psTable As String _
                                          , ByRef pCnt As ADODB.Connection _
                                          , ByRef pvRecCount As Integer _
                                          , ByRef pvErrCount As Integer) As Boolean
        Dim vReader As System.IO.StreamReader = Nothing
        pvErrCount = 0
        pvRecCount = 0
        Dim vFldNameArray, vFldValueArray As Object
        Dim vi As Integer
        Dim vTable As String = psTable
        Dim vFldNameAll As String = ""
        Dim vFldValueAll As String = ""
        Dim vLine As String = ""
        Dim vMsg As String
        If My.Computer.FileSystem.FileExists(psFileName) = False Then
            Return False
        End If

        Try
            vReader = New System.IO.StreamReader(psFileName, System.Text.Encoding.Default)
            vLine = vReader.ReadLine
            vFldNameArray = Split(vLine, ",")
            For vi = 0 To UBound(vFldNameArray)
                If vi = 0 Then
                    vFldNameAll = UnQuot(vFldNameArray(0))
                Else
                    vFldNameAll = vFldNameAll & "," & UnQuot(vFldNameArray(vi))
                End If

            Next
            vMsg = ""
            Do Until vReader.EndOfStream
                pvRecCount = pvRecCount + 1
                vLine = vReader.ReadLine
                vFldValueArray = SplitQuoted(vLine)
                ' Value lines are split with SplitQuoted, while the header uses a plain comma
                ' split, and the counts are compared through UBound, so a 3-column header needs 3
                ' values.
                If UBound(vFldValueArray) <> UBound(vFldNameArray) Then
                    vMsg = _T("行號:") & CStr(pvRecCount) & _T("欄位數不符,") & vLine
                    WriteLog(vMsg)
                    pvErrCount = pvErrCount + 1
                Else
                    For vi = 0 To UBound(vFldValueArray)
                        ' An empty value becomes the NULL keyword. A value starting with # has
                        ' every # turned into a single quote, so an Access-style #x# literal
                        ' becomes 'x'.
                        If Len(vFldValueArray(vi)) < 1 Then vFldValueArray(vi) = "NULL"
                        If Left(vFldValueArray(vi), 1) = "#" Then
                            vFldValueArray(vi) = Replace(vFldValueArray(vi), "#", "'", 1, , vbTextCompare)
                        End If
                        If vi = 0 Then
                            vFldValueAll = vFldValueArray(0)
                        Else
                            vFldValueAll = vFldValueAll & "," & vFldValueArray(vi)
                        End If

                    Next
                    vSQL = "INSERT INTO " & vTable & " ( " & vFldNameAll & " ) " _
                             & " Values ( " & vFldValueAll & " ) "
                    Try
                        pCnt.Execute(vSQL)
                    Catch ex As Exception
                        WriteLog(vLine)
                        WriteLog(vSQL)
                        If ex.Message <> "" Then WriteLog(ex.Message)
                        pvErrCount = pvErrCount + 1
                    End Try
                End If
            Loop
            vReader.Close()
            Return True
        Catch ex As Exception
            WriteErr(ex, "bmADODB.LoadText2DB")
            If vReader IsNot Nothing Then
                vReader.Close()
            End If
            Return False
        End Try
    End Function
End Module
