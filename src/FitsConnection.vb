Option Compare Text
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Runtime.InteropServices

Public Class FitsConnection
    ''' <summary>
    ''' The live ADO connection. Every query method goes through it, and most of them return False,
    ''' "" or Nothing instead of querying when it is Nothing.
    ''' </summary>
    Private mCnt As ADODB.Connection = Nothing
    ''' <summary>
    ''' Connection string kept by Open, so a later Open() with no argument reopens the same
    ''' database. The constructor that wraps an existing connection does not set it.
    ''' </summary>
    Private msCntStr As String = ""
    ''' <summary>
    ''' Text placed around date literals by QuotDate: a single quote for most databases, "#" for
    ''' Access, and the function name TO_DATE for Oracle.
    ''' </summary>
    Private msQuotChar As String = ""
    ''' <summary>
    ''' SQL expression for the database's current timestamp. It is spliced unquoted into INSERT and
    ''' UPDATE statements as the FileDate or UpdDate value.
    ''' </summary>
    Private msGetDateString As String = ""
    Private mbOpen As Boolean = False
    ''' <summary>
    ''' Query that reads the key generated by the last insert on this connection; GetNewRNo runs it.
    ''' </summary>
    Private msGetNewRNo As String = ""
    ''' <summary>
    ''' Dialect chosen by SetDBType. It decides upper() comparisons, date quoting, the numbering
    ''' method and the truncation statement in the methods below.
    ''' </summary>
    Private mType As DBType

    ''' <summary>
    ''' Shared scratch text. Execute, ExecuteSet and ExecuteCMD run it when given no SQL, but
    ''' GetParamValue, SetParamValue, GetCode, Code, WriteAPLog, DelByKey, DelByRNo, GetRecByRNo,
    ''' GetNextXXNo, TableExists and FieldExists overwrite it. A caller that sets it must run it
    ''' before making any of those calls.
    ''' </summary>
    Public Property SQL As String

    ''' <summary>
    ''' Opens a new connection. A failed open is logged by Open and leaves Connection as Nothing
    ''' rather than throwing.
    ''' </summary>
    Public Sub New(psConnectionString As String)
        Call Open(psConnectionString)
    End Sub
    ''' <summary>
    ''' Wraps a connection created elsewhere. With psCntStr empty, the dialect is read from pCnt's
    ''' Provider and ConnectionString, so pCnt must not be Nothing in that case.
    ''' </summary>
    Public Sub New(ByRef pCnt As ADODB.Connection, Optional psCntStr As String = "")
        mCnt = pCnt
        Call SetDBType(psCntStr)
    End Sub
    ''' <summary>
    ''' Returns True only when a connection was opened. Any previous connection is closed first, so
    ''' calling this on an open instance replaces that connection.
    ''' </summary>
    Public Function Open(Optional psConnectionString As String = "", Optional piCommandTimeOut As Integer = 0) As Boolean
        ' With no string given and none stored, the current connection is closed and dropped, and
        ' False is returned.
        If psConnectionString = "" AndAlso msCntStr = "" Then
            If mCnt Is Nothing = False Then
                mCnt.Close()
            End If
            mCnt = Nothing
            Return False
        End If
        If psConnectionString <> "" Then
            msCntStr = psConnectionString
        End If
        Call Close()
        mCnt = New ADODB.Connection
        mCnt.ConnectionString = msCntStr
        ' Client-side cursors apply to recordsets made on this connection. Connecting gives up
        ' after 7 seconds, and a command timeout of 0 lets commands run with no limit in ADO.
        mCnt.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        mCnt.ConnectionTimeout = 7
        mCnt.CommandTimeout = piCommandTimeOut
        Try
            mCnt.Open()
        Catch e As Exception
            ' On failure the error is logged and the instance has no connection. SetDBType is
            ' skipped, so the dialect stays as it was.
            WriteErr(e, _T("連線失敗"))
            mCnt = Nothing
            Return False
        End Try
        ' The dialect is detected from the stored string, not from the provider ADO reports.
        Call SetDBType(msCntStr)
        Return True
    End Function
    Public Sub Close()
        ' Errors from closing are swallowed. If Close throws, mCnt keeps its reference.
        Try
            If mCnt Is Nothing = False Then
                Call mCnt.Close()
                mCnt = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The three transaction calls silently do nothing when there is no connection; otherwise they
    ''' pass straight to ADO.
    ''' </summary>
    Public Sub CommitTrans()
        If mCnt Is Nothing Then Return
        Call mCnt.CommitTrans()
    End Sub
    Public Sub RollbackTrans()
        If mCnt Is Nothing Then Return
        Call mCnt.RollbackTrans()
    End Sub
    Public Sub BeginTrans()
        If mCnt Is Nothing Then Return
        Call mCnt.BeginTrans()
    End Sub
    Public ReadOnly Property ConnectionString As String
        Get
            Return msCntStr
        End Get
    End Property
    ''' <summary>
    ''' Sets date quoting, the timestamp expression, the new-key query and mType from a provider
    ''' keyword. A keyword counts only when InStr finds it at position 2 or later, and anything
    ''' unrecognised falls to the SQL Server settings.
    ''' </summary>
    Public Sub SetDBType(Optional psCntStr As String = "")

        Dim sConnectInfo As Object


        Dim sCnt As String = ""

        ' With no string given, the live connection is inspected, and the first seven characters
        ' of its provider name, upper-cased, form the key. For example, "SQLOLEDB.1" gives
        ' "SQLOLED", "MSDASQL.1" gives "MSDASQL", and "Microsoft.Jet.OLEDB.4.0" gives "MICROSO".
        If psCntStr = "" Then

            Dim sProvider As Object
            sProvider = mCnt.Provider
            sConnectInfo = mCnt.ConnectionString
            If InStr(1, sConnectInfo, "PostgreSQL", CompareMethod.Text) > 1 Then
                sCnt = "POSTGRE"
            ElseIf InStr(1, sConnectInfo, "SQLite3", CompareMethod.Text) > 1 Then
                sCnt = "SQLITE3"
            Else
                sCnt = UCase(Left(sProvider, 7))
            End If
        Else
            ' A passed string is searched in this order, so one naming both PostgreSQL and
            ' SQLOLEDB counts as PostgreSQL. "SQLOLEDB" found here yields an eight-letter key,
            ' which reaches Case Else and gets the same SQL Server settings.
            If InStr(1, psCntStr, "PostgreSQL", CompareMethod.Text) > 1 Then
                sCnt = "POSTGRE"
            ElseIf InStr(1, psCntStr, "SQLite3", CompareMethod.Text) > 1 Then
                sCnt = "SQLITE3"
            ElseIf InStr(1, psCntStr, "SQLOLEDB", CompareMethod.Text) > 1 Then
                sCnt = "SQLOLEDB"
            ElseIf InStr(1, psCntStr, "Microsoft.Jet", CompareMethod.Text) > 1 Then
                sCnt = "MICROSO"
            ElseIf InStr(1, psCntStr, "MSDAORA", CompareMethod.Text) > 1 Then
                sCnt = "MSDAORA"
            End If
        End If
        Select Case sCnt
            Case "SQLOLED"
                msGetDateString = "getDate()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
                mType = DBType.MSSQL
            Case "SQLITE3"
                msGetDateString = "strftime('%Y-%m-%d %H:%M:%S' , 'now', 'localtime')"
                msQuotChar = "'"
                msGetNewRNo = " SELECT last_insert_rowid() AS NewRNo "
                mType = DBType.SQLite
            ' For Oracle, msQuotChar holds a function name rather than a quote. QuotDate uses it
            ' to build a TO_DATE call instead of wrapping the value.
            Case "MSDAORA"
                msGetDateString = "SYSDATE"
                msQuotChar = "TO_DATE"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
                mType = DBType.Oracle
            ' MSDASQL, the ODBC bridge provider, is given the PostgreSQL settings: now() and
            ' lastVal().
            Case "MSDASQL"
                msGetDateString = "now()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT lastVal() AS NewRNo "
                mType = DBType.Postgres
            ' Access takes "#" around date literals, as Jet SQL requires.
            Case "MICROSO"
                msGetDateString = "now()"
                msQuotChar = "#"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
                mType = DBType.Access
            Case "POSTGRE"
                msGetDateString = "now()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT lastVal() AS NewRNo "
                mType = DBType.Postgres
            Case Else
                msGetDateString = "getDate()"
                msQuotChar = "'"
                msGetNewRNo = " SELECT @@IDENTITY AS 'NewRNo' "
                mType = DBType.MSSQL
        End Select
    End Sub
    Public ReadOnly Property Connection As ADODB.Connection
        Get
            Return mCnt
        End Get
    End Property
    ''' <summary>
    ''' Exposes the dialect chosen by SetDBType.
    ''' </summary>
    Public ReadOnly Property Dscp As DBType
        Get
            Return mType
        End Get
    End Property
    ''' <summary>
    ''' Default property: conn(codeType, code) returns the Remark of the matching xxCODE row. It
    ''' returns "" when there is no connection or no row.
    ''' </summary>
    Default Public ReadOnly Property CodeRemark(ByVal psCodeType As String, ByVal psCode As String) As String
        Get
            If mCnt Is Nothing Then Return ""
            Dim sRemark As String = ""
            If GetCode(psCodeType, psCode, , , sRemark) = True Then
                Return sRemark
            End If
            Return ""
        End Get
    End Property
    Public ReadOnly Property IsOpen As Boolean
        Get
            If mCnt Is Nothing Then Return False
            If mCnt.State <> ObjectStateEnum.adStateOpen Then Return False
            Return True
        End Get
    End Property
    Public ReadOnly Property GetDateString As String
        Get
            Return msGetDateString
        End Get
    End Property
    ''' <summary>
    ''' Formats the date with the shared gCalendar pattern, then quotes the result through the
    ''' string overload.
    ''' </summary>
    Public Function QuotDate(ByVal pdDate As Date) As String
        Dim sDate As String
        sDate = Format(pdDate, gCalendar)
        Return QuotDate(sDate)
    End Function
    Public Function QuotDate(ByVal psDate As String) As String
        Dim sDate As String = psDate.Trim
        ' Text that IsDate rejects, including text that is empty after trimming, becomes the
        ' unquoted SQL keyword null.
        If IsDate(sDate) = False Then Return "null"
        ' Oracle gets a full call, TO_DATE('yyyy/MM/dd HH:mm:ss', 'YYYY/MM/DD HH24:MI:SS'), with
        ' the value reformatted into that pattern. Other databases get the trimmed text wrapped in
        ' # on Access and in single quotes elsewhere.
        If mType = DBType.Oracle Then Return msQuotChar & "('" & Format(CVDate(sDate), "yyyy/MM/dd HH:mm:ss") & "', 'YYYY/MM/DD HH24:MI:SS')"
        Return msQuotChar & sDate & msQuotChar
    End Function
    ''' <summary>
    ''' Returns a static, read-only, client-side recordset wrapped in FitsRS; a non-empty psSQL
    ''' takes the place of the SQL property. Failures are logged with the statement and rethrown,
    ''' and unlike Execute there is no check for a missing connection.
    ''' </summary>
    Public Function ExecuteSet(Optional ByVal psSQL As String = "") As FitsRS
        Dim sSQL As String = ""
        If psSQL <> "" Then
            sSQL = psSQL
        Else
            sSQL = SQL
        End If
        Try
            Dim rs As New ADODB.Recordset
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rs.Open(sSQL, mCnt, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            Return New FitsRS(rs, , True)
        Catch e As Exception
            WriteErr(e, sSQL)
            Throw e
        End Try
    End Function
    ''' <summary>
    ''' Runs a statement that returns no rows. It gives False only when there is no connection;
    ''' otherwise it gives True, or logs the exception and rethrows it.
    ''' </summary>
    Public Function ExecuteCMD(Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As Boolean
        Dim pvRecAffected As Object
        If mCnt Is Nothing Then Return False
        Dim sSQL As String = ""
        If psSQL <> "" Then
            sSQL = psSQL
        Else
            sSQL = SQL
        End If
        Try
            ' ADO reports affected rows through a Variant argument, so the count passes through an
            ' Object and is copied back into the ByRef integer.
            pvRecAffected = piRecAffected
            mCnt.Execute(sSQL, pvRecAffected)
            piRecAffected = pvRecAffected
        Catch e As Exception
            WriteErr(e, sSQL)
            Throw e
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Like ExecuteCMD, but wraps whatever recordset ADO returns in FitsRS. Nothing means there was
    ''' no connection; errors are logged and rethrown.
    ''' </summary>
    Public Function Execute(Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As FitsRS
        Dim pvRecAffected As Object
        If mCnt Is Nothing Then Return Nothing
        Dim rs As ADODB.Recordset
        Dim sSQL As String = ""
        If psSQL <> "" Then
            sSQL = psSQL
        Else
            sSQL = SQL
        End If
        Try
            pvRecAffected = piRecAffected
            rs = mCnt.Execute(sSQL, pvRecAffected)
            piRecAffected = pvRecAffected
        Catch e As Exception
            WriteErr(e, sSQL)
            Throw e
        End Try
        Return New FitsRS(rs)
    End Function
    ''' <summary>
    ''' Reading falls back to psDefValue when the parameter row is missing or its value is empty.
    ''' Writing updates or inserts the row through SetParamValue.
    ''' </summary>
    Public Property Param(psParamID As String, Optional psDefValue As String = "") As String
        Get
            Dim sValue As String = ""
            If GetParamValue(psParamID, sValue) = False Then
                sValue = psDefValue
            End If
            Return sValue
        End Get
        Set(value As String)
            Call SetParamValue(psParamID, value)
        End Set
    End Property
    ''' <summary>
    ''' Looks up a value in xxparam by the trimmed id. On PostgreSQL both sides are upper-cased, so
    ''' case is ignored; elsewhere the database's collation decides. Returns False for a blank id, a
    ''' missing row, or an empty or null value.
    ''' </summary>
    Public Function GetParamValue(psParamID As String, ByRef psParamValue As String) As Boolean
        Dim rs As ADODB.Recordset
        If mCnt Is Nothing Then Return False
        Dim sParamID As String = psParamID.Trim
        If sParamID = "" Then Return False
        SQL = "select paramvalue from xxparam "
        If mType = DBType.Postgres Then
            SQL = SQL & " WHERE upper(ParamID) = " & QuotStr(sParamID.ToUpper)
        Else
            SQL = SQL & " WHERE ParamID = " & QuotStr(sParamID)
        End If
        rs = mCnt.Execute(SQL)
        If rs.EOF = True Then
            psParamValue = ""
            Return False
        End If
        ' Appending "" turns a database null into an empty string.
        psParamValue = rs.Fields(0).Value & ""
        If psParamValue = "" Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Update-then-insert: the UPDATE stamps UpdDate, and an INSERT with FileDate is issued only
    ''' when the update touches no row. Any error is logged by ErrorProc with the last statement,
    ''' and the result stays False.
    ''' </summary>
    Public Function SetParamValue(ByVal psParamID As String, ByRef psParamValue As String) As Boolean
        On Error GoTo LOCAL_ERR
        Dim lRecAffected As Integer
        SetParamValue = False

        If mCnt Is Nothing Then GoTo LOCAL_END
        SQL = "Update xxPARAM "
        SQL = SQL & " Set ParamValue = " & QuotStr(psParamValue)
        SQL = SQL & " , UpdDate = " & msGetDateString
        If mType = DBType.Postgres Then
            SQL = SQL & " WHERE upper(ParamID) = " & QuotStr(psParamID.ToUpper)
        Else
            SQL = SQL & " WHERE ParamID = " & QuotStr(psParamID)

        End If

        lRecAffected = 0
        ' ADO fills lRecAffected with the number of updated rows, which decides whether the insert
        ' is needed.
        Call mCnt.Execute(SQL, lRecAffected)
        If lRecAffected < 1 Then
            SQL = "INSERT INTO xxPARAM (ParamID, ParamValue, FileDate) "
            SQL = SQL & " VALUES ( " & QuotStr(psParamID)
            SQL = SQL & " , " & QuotStr(psParamValue)
            SQL = SQL & " , " & msGetDateString & ")"
            Call mCnt.Execute(SQL, lRecAffected)
            If lRecAffected < 1 Then
                GoTo LOCAL_END
            End If
        End If
        SetParamValue = True
LOCAL_END:
        On Error Resume Next
        Exit Function
LOCAL_ERR:
        ErrorProc("SetParamValue:" & SQL)
        GoTo LOCAL_END
        Resume Next
    End Function

        ''' <summary>
        ''' Reads the first xxCODE row for a code type and code, and fills the description, program
        ''' code and remark, with each null read as "". Returns False when there is no connection or
        ''' no row.
        ''' </summary>
        Public Function GetCode(psCodeType As String,
                                psCode As String,
                                Optional ByRef psDscp As String = "",
                                Optional ByRef psProgCode As String = "",
                                Optional ByRef psRemark As String = "") As Boolean
            If mCnt Is Nothing Then Return False
            Dim rs As New ADODB.Recordset
            SQL = "Select *  from xxCODE "
            ' Only PostgreSQL compares upper-cased values; other databases compare the values as
            ' given.
            If mType = DBType.Postgres Then
                SQL = SQL & " WHERE upper(CodeType) = " & QuotStr(psCodeType.ToUpper)
                SQL = SQL & "   AND upper(Code) = " & QuotStr(psCode.ToUpper)
            Else
                SQL = SQL & " WHERE CodeType = " & QuotStr(psCodeType)
                SQL = SQL & "   AND Code = " & QuotStr(psCode)
            End If
            rs = mCnt.Execute(SQL)
            If rs.EOF = True Then
                Return False
            End If
            psDscp = rs("Dscp").Value & ""
            psProgCode = rs("ProgCode").Value & ""
            psRemark = rs("Remark").Value & ""
            Return True
        End Function
        Public Function GetCodeDscp(ByVal psCodeType As String, ByVal psCode As String, ByRef psDscp As String) As Boolean
            If mCnt Is Nothing Then Return False
            Return GetCode(psCodeType, psCode, psDscp)
        End Function
        ''' <summary>
        ''' Reverse lookup: returns the Code of the first xxCODE row whose description matches, or
        ''' "".
        ''' </summary>
        Public ReadOnly Property Code(psCodeType As String, psDscp As String) As String
            Get
                If mCnt Is Nothing Then Return ""
                Dim rs As New ADODB.Recordset
                SQL = "Select *  from xxCODE "
                ' Both inputs are upper-cased on every database, but only PostgreSQL and SQLite
                ' upper-case the columns too. Elsewhere, a match against mixed-case data depends
                ' on the column's collation.
                If mType = DBType.Postgres OrElse mType = DBType.SQLite Then
                    SQL = SQL & " WHERE upper(CodeType) = " & QuotStr(psCodeType.ToUpper)
                    SQL = SQL & "   AND upper(Dscp) = " & QuotStr(psDscp.ToUpper)
                Else
                    SQL = SQL & " WHERE CodeType = " & QuotStr(psCodeType.ToUpper)
                    SQL = SQL & "   AND Dscp = " & QuotStr(psDscp.ToUpper)

                End If
                rs = mCnt.Execute(SQL)
                If rs.EOF = True Then
                    Return ""
                End If
                Dim sCode As String = rs("Code").Value & ""
                rs.Close()
                Return sCode
            End Get
        End Property
        ''' <summary>
        ''' Reading goes through GetCodeDscp, and writing inserts the description or updates it in
        ''' place.
        ''' </summary>
        Public Property CodeDscp(psCodeType As String, psCode As String) As String
            Get
                Dim sDscp As String = ""
                If GetCodeDscp(psCodeType, psCode, sDscp) = False Then
                    sDscp = ""
                End If
                Return sDscp
            End Get
            Set(value As String)
                ' The setter does not check for a connection, and it builds its text in a local
                ' variable, leaving the SQL property unchanged.
                Dim rs As ADODB.Recordset
                Dim sSQL As String
                sSQL = "select rno from xxcode "
                If mType = DBType.Postgres Then
                    sSQL = sSQL & " where upper(codetype) = " & QuotStr(psCodeType.ToUpper)
                    sSQL = sSQL & "      and upper(code) = " & QuotStr(psCode.ToUpper)
                Else
                    sSQL = sSQL & " where codetype = " & QuotStr(psCodeType)
                    sSQL = sSQL & "      and code = " & QuotStr(psCode)
                End If
                rs = mCnt.Execute(sSQL)
                ' When no row exists, a new one is inserted with the database's current time as
                ' filedate. Otherwise the first matching row is updated by its rno.
                If rs.EOF Then
                    sSQL = " insert into xxcode ( codetype , code ,dscp ,filedate ) values ("
                    sSQL = sSQL & QuotStr(psCodeType) & ","
                    sSQL = sSQL & QuotStr(psCode) & ","
                    sSQL = sSQL & QuotStr(value) & ","
                    sSQL = sSQL & GetDateString & ")"
                    Call mCnt.Execute(sSQL)
                Else
                    Dim lRNo As Integer
                    ' Val of the rno text; a null rno reads as 0.
                    lRNo = Val(rs(0).Value & "")
                    sSQL = "update xxcode set dscp = " & QuotStr(value) & " where rno = " & lRNo
                    Call mCnt.Execute(sSQL)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Passes literal "" for the description and remark, so only psProgCode reaches the caller.
        ''' </summary>
        Public Function GetProgCode(ByVal psCodeType As String, ByVal psCode As String, ByRef psProgCode As String) As Boolean
            If mCnt Is Nothing Then Return False
            Return GetCode(psCodeType, psCode, "", psProgCode, "")
        End Function
        ''' <summary>
        ''' Inserts one xxAPLOG row for the current user (gUserID) and machine name. The ActionID
        ''' column receives today's yyyyMMdd stamp, the Remark column receives psActionIDRemark, and
        ''' FileDate comes from the database clock.
        ''' </summary>
        Public Sub WriteAPLog(ByVal psProgID As String, ByVal psActionIDRemark As String, ByVal psLogMsg As String)

            If mCnt Is Nothing Then Exit Sub
            Dim sToday As String
            ' If formatting the day fails, the literal "YYYYMMDD" is stored instead.
            Try
                sToday = FormatFS(Today, "yyyyMMdd")
            Catch e As Exception
                sToday = "YYYYMMDD"
            End Try

            SQL = "INSERT INTO xxAPLOG ( "
            SQL = SQL & " UserID, "
            SQL = SQL & " LoginWS, "
            SQL = SQL & " ProgID, "
            SQL = SQL & " ActionID, "
            SQL = SQL & " LogMsg, "
            SQL = SQL & " Remark, "
            SQL = SQL & " FileDate "
            SQL = SQL & " ) VALUES ( "
            SQL = SQL & QuotStr(gUserID) & ", "
            SQL = SQL & QuotStr(My.Computer.Name) & ", "
            SQL = SQL & QuotStr(psProgID) & ", "
            SQL = SQL & QuotStr(sToday) & ", "
            SQL = SQL & QuotStr(psLogMsg) & ", "
            SQL = SQL & QuotStr(psActionIDRemark) & ", "
            SQL = SQL & msGetDateString & ") "
            Call mCnt.Execute(SQL)

        End Sub
        ''' <summary>
        ''' Table and field names are spliced in as given, and only the key value is quoted; on
        ''' PostgreSQL both sides are upper-cased. Errors are logged and give False rather than an
        ''' exception.
        ''' </summary>
        Public Function DelByKey(ByVal psTableName As String, ByVal psKeyField As String, ByVal psKey As String) As Boolean
            If mCnt Is Nothing Then Return False
            SQL = "DELETE From " & psTableName
            If mType = DBType.Postgres Then
                SQL = SQL & " WHERE upper(" & psKeyField & ") = " & QuotStr(psKey.ToUpper)
            Else
                SQL = SQL & " WHERE " & psKeyField & " = " & QuotStr(psKey)
            End If

            Try
                Call mCnt.Execute(SQL)
            Catch e As Exception
                WriteErr(e, "DelByKey", SQL)
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Deletes the row with the given rno. Errors are logged and give False.
        ''' </summary>
        Public Function DelByRNo(ByVal psTableName As String, ByVal piRNo As Long) As Boolean
            If mCnt Is Nothing Then Return False
            SQL = "DELETE From " & psTableName
            SQL = SQL & " WHERE rno = " & piRNo
            Try
                Call mCnt.Execute(SQL)
            Catch e As Exception
                WriteErr(e, "DelByRNo", SQL)
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Returns the raw ADO recordset for the row with that rno, which may be empty. Gives
        ''' Nothing when there is no connection or the query fails.
        ''' </summary>
        Public Function GetRecByRNo(ByVal psTableName As String, ByVal piRNo As Long) As Recordset
            If mCnt Is Nothing Then Return Nothing
            SQL = "select *  From " & psTableName
            SQL = SQL & " WHERE rno = " & piRNo
            Dim rs As Recordset
            Try
                rs = mCnt.Execute(SQL)
            Catch e As Exception
                WriteErr(e, "DelByRNo", SQL)
                Return Nothing
            End Try
            Return rs
        End Function
        ''' <summary>
        ''' Runs the query through Execute and lets FitsRS write the result to the file. A blank or
        ''' failing query gives False, and a failing statement is logged.
        ''' </summary>
        Public Function WriteText(psSQL As String, psFileName As String, Optional pEncoding As System.Text.Encoding = Nothing) As Boolean
            If psSQL.Trim = "" Then Return False
            Dim rs As FitsRS = Nothing
            Try
                rs = Execute(psSQL)
            Catch ex As Exception
                WriteErr(ex, "FitsConnection.WriteText")
                WriteLog(psSQL)
                Return False
            End Try
            If rs Is Nothing Then Return False
            Return rs.WriteToFile(psFileName, pEncoding)

        End Function

        ''' <summary>
        ''' Imports a comma-separated text file into psTable: the first line names the columns, and
        ''' each later line becomes one INSERT. pvRecCount counts data lines read and pvErrCount
        ''' counts failed inserts. True means the whole file was read, even if some rows failed.
        ''' </summary>
        Public Function LoadText(ByVal psFileName As String,
                             ByVal psTable As String,
                             ByRef pvRecCount As Integer,
                             ByRef pvErrCount As Integer,
                             Optional pEncoding As System.Text.Encoding = Nothing) As Boolean
            Dim oStream As System.IO.StreamReader = Nothing
            Dim sLine As String
            Dim oCell
            Dim oTitle, oText
            Dim sMsg As String
            Dim sColTitle As String
            Dim sColText As String
            pvErrCount = 0
            pvRecCount = 0

            If pEncoding Is Nothing Then pEncoding = System.Text.Encoding.Default
            sColTitle = ""
            sColText = ""
            If My.Computer.FileSystem.FileExists(psFileName) = False Then
                Return False
            End If
            Try
                oStream = New System.IO.StreamReader(psFileName, pEncoding)

                sLine = oStream.ReadLine
                ' The header is split on every comma with no quote handling, and each name is
                ' unquoted before joining, so "ID","Name" becomes ID,Name.
                oTitle = Split(sLine, ",")

                For oCell = 0 To UBound(oTitle)
                    If oCell = 0 Then
                        sColTitle = UnQuot(oTitle(0))
                    Else
                        sColTitle = sColTitle & "," & UnQuot(oTitle(oCell))
                    End If
                Next
                sMsg = ""

                ' The jump goes straight to the end-of-stream test, so a file with only a header
                ' inserts nothing and reports zero records.
                GoTo l_MsgEnd1
l_MsgStart1:
                pvRecCount = pvRecCount + 1
                sLine = oStream.ReadLine
                ' Data lines, unlike the header, are split with quote awareness, and each cell is
                ' spliced into the VALUES list as written.
                oText = SplitQuoted(sLine)

                For oCell = 0 To UBound(oText)
                    ' An empty cell becomes NULL. A cell starting with "#" has every "#" turned
                    ' into a single quote, so #abc# becomes 'abc'.
                    If Len(oText(oCell)) < 1 Then
                        oText(oCell) = "NULL"
                    End If
                    If Left(oText(oCell), 1) = "#" Then
                        oText(oCell) = Replace(oText(oCell), "#", "'")
                    End If

                    If oCell = 0 Then
                        sColText = oText(0)
                    Else
                        sColText = sColText & "," & oText(oCell)
                    End If
                Next
                vSQL = "INSERT INTO " & psTable & " ( " & sColTitle & " )  " &
                                        "Values ( " & sColText & " ) "
                ' When the cell count differs from the column count, the mismatch is logged and
                ' the raw line is used as the VALUES list instead.
                If UBound(oText) <> UBound(oTitle) Then
                    sMsg = _T("行號:") & pvRecCount & _T("欄位數不符,") & sLine
                    WriteLog(sMsg)
                    vSQL = "INSERT INTO " & psTable & " ( " & sColTitle & " )  " &
                                            "Values ( " & sLine & " ) "
                End If

                ' A failed insert is logged with the line, the statement and the message, then
                ' counted, and the loop moves on to the next line.
                Try
                    Call mCnt.Execute(vSQL)
                Catch e As Exception
                    WriteLog(sLine)
                    WriteLog(vSQL)
                    If e.Message <> "" Then
                        WriteLog(e.Message)
                    End If
                    pvErrCount = pvErrCount + 1

                End Try

l_MsgEnd1:
                If oStream.EndOfStream = False Then
                    GoTo l_MsgStart1
                End If

                Call oStream.Close()
                Return True

            Catch e As Exception
                ' An error outside a single insert, such as in opening or reading the file, closes
                ' the stream and gives False; the counts keep what was reached.
                WriteErr(e, "bmADODB.LoadText2DB")
                If oStream Is Nothing = False Then
                    oStream.Close()
                End If
                Return False
            End Try

        End Function
        ''' <summary>
        ''' Returns the next number and its formatted text for a (NoCode, NoBy) pair, using the
        ''' method for the current dialect. For DBType.Oracle no branch runs, so True is returned
        ''' with piNoNext and psNoStr unchanged.
        ''' </summary>
        Public Function GetNextXXNo(ByVal psNoCode As String,
                                    ByVal psNoBy As String,
                                    ByRef piNoNext As Integer,
                                    ByRef psNoStr As String) As Boolean

            If mCnt Is Nothing Then Return False
            Dim sSelect As String = ""
            Select Case mType
                Case DBType.SQLite
                    If getNoSQ3(psNoCode, psNoBy, piNoNext, psNoStr) = False Then Return False
                Case DBType.Access
                    If getNoMDB(psNoCode, psNoBy, piNoNext, psNoStr) = False Then Return False
                Case DBType.Postgres

                    ' On PostgreSQL the database function getnonext does the allocation and
                    ' returns the columns pnonext and pnonextstr.
                    SQL = "Select * From getnonext( " & QuotStr(psNoCode) & ", " & QuotStr(psNoBy) & " )"
                    Dim rs As ADODB.Recordset
                    rs = mCnt.Execute(SQL)
                    If rs.EOF = True Then
                        Return False
                    End If
                    piNoNext = Val(rs.Fields("pnonext").Value & "")
                    psNoStr = rs.Fields("pnonextstr").Value & ""
                Case DBType.MSSQL
                    If getNoNext(psNoCode, psNoBy, psNoStr, piNoNext) = False Then Return False
            End Select
            Return True
        End Function
        ''' <summary>
        ''' SQLite numbering in xxNo: a new pair is stored with NoNext 2 and gets 1, while an
        ''' existing pair gets its stored NoNext, which is then raised by one. Errors go to
        ''' ErrorProc and give False.
        ''' </summary>
        Private Function getNoSQ3(ByVal psNoCode As String,
                                  ByVal psNoBy As String,
                          ByRef piNoNext As Long,
                          Optional ByRef psNoStr As String = "") As Boolean
        On Error GoTo LOCAL_ERR
        Dim rs As ADODB.Recordset
        Dim vRecAffected As Object
        Dim sSQL As String = ""
        Dim sNoStr As String = ""
        getNoSQ3 = False
        rs = New ADODB.Recordset
        sSQL = "Select * From xxNO"
        sSQL = sSQL & " Where NoCode = " & QuotStr(psNoCode)
        sSQL = sSQL & "   And NoBy = " & QuotStr(psNoBy)
        rs = mCnt.Execute(sSQL)
        If rs.EOF = True Then
            sSQL = "Insert into xxNo (NoCode , NoBy, NoNext) values ("
            sSQL = sSQL & QuotStr(psNoCode) & " , " & QuotStr(psNoBy) & " , 2 ) "
            piNoNext = 1
        Else
            piNoNext = Val(rs.Fields("NoNext").Value)
            sSQL = "Update xxNo Set NoNext = NoNext + 1 "
            sSQL = sSQL & " Where NoCode = " & QuotStr(psNoCode)
            sSQL = sSQL & "   And NoBy = " & QuotStr(psNoBy)
        End If
        mCnt.Execute(sSQL)

        ' Numbers up to 999 get a dash and three digits; larger ones get four digits and no dash.
        ' Both follow the NoBy prefix.
        If piNoNext > 999 Then
            psNoStr = psNoBy & FormatFS(piNoNext, "0000")
        Else
            psNoStr = psNoBy & FormatFS(piNoNext, "-000")
        End If
        getNoSQ3 = True
LOCAL_END:
        Exit Function
LOCAL_ERR:
        ErrorProc("getNoSQ3")
        GoTo LOCAL_END
        Resume Next
    End Function
    ''' <summary>
    ''' Access numbering through an updatable recordset opened with a dynamic cursor and pessimistic
    ''' locking. A missing pair is added with NoNext 2 and gets 1; an existing pair gets NoNext and
    ''' stores NoNext + 1. A failed open gives False without logging.
    ''' </summary>
    Private Function getNoMDB(ByVal psNoCode As String,
                              ByVal psNoBy As String,
                          ByRef piNoNext As Long,
                          Optional ByRef psNoStr As String = "") As Boolean
        Dim rs As New ADODB.Recordset
        SQL = "Select * From xxNO"
        SQL = SQL & " Where NoCode = " & QuotStr(psNoCode)
        SQL = SQL & "   And NoBy = " & QuotStr(psNoBy)

        Try
            rs.Open(SQL, mCnt, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        Catch e As Exception
            Return False
        End Try
        If rs.EOF = True Then
            rs.AddNew()
            rs.Fields("NoCode").Value = psNoCode
            rs.Fields("NoBy").Value = psNoBy
            rs.Fields("NoNext").Value = 2
            rs.Fields("FileDate").Value = Now()
            rs.Fields("UpdDate").Value = Now()
            piNoNext = 1
        Else
            rs.Fields("UpdDate").Value = Now()
            piNoNext = Val(rs.Fields("NoNext").Value & "")
            rs.Fields("NoNext").Value = piNoNext + 1
        End If
        Try
            rs.Update()
        Catch e As Exception
            ' The edit is dropped and the recordset closed, so the number row is not left locked.
            rs.CancelUpdate()
            rs.Close()
            Return False
        End Try
        ' Format treats "-" as a literal, so NoBy "A" with 7 gives "A-007", and with 1234 gives
        ' "A1234".
        If piNoNext > 999 Then
            psNoStr = psNoBy & Format(piNoNext, "0000")
        Else
            psNoStr = psNoBy & Format(piNoNext, "-000")
        End If
        rs.Close()
        Return True
    End Function
    ''' <summary>
    ''' SQL Server numbering through the stored procedure getNoNext. Any failure gives False without
    ''' logging.
    ''' </summary>
    Private Function getNoNext(ByVal psNoCode As String,
                               ByVal psNoBy As String,
                               ByRef psNoStr As String,
                               Optional ByRef piNoNext As Long = 0) As Boolean
        Dim cmd As New ADODB.Command
        Try
            With cmd
                .ActiveConnection = mCnt
                .CommandText = "getNoNext"
                .CommandType = CommandTypeEnum.adCmdStoredProc
                ' Refresh reads the procedure's parameter list from the server, with index 0
                ' holding the return value. So 1 and 2 are the inputs, and 3 and 4 are the number
                ' and its text, read back after the call.
                .Parameters.Refresh()
                .Parameters(1).Value = psNoCode
                .Parameters(2).Value = psNoBy

                .Execute(, , ExecuteOptionEnum.adExecuteNoRecords)

                psNoStr = .Parameters(4).Value & ""
                piNoNext = Convert.ToInt64(ValFS(.Parameters(3).Value & ""))
            End With
        Catch e As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Probes the table with a query whose WHERE clause is always false, so it returns no rows but
    ''' fails when the table is missing. Any failure, including a lost connection, gives False.
    ''' </summary>
    Public Function TableExists(ByVal psTableName As String) As Boolean

        If mCnt Is Nothing Then Return False
        Dim sTableName As String = psTableName.Trim
        If sTableName = "" Then Return False

        Try
            SQL = "select * from " & sTableName & " where 1 <> 1 "
            Dim rs As Recordset
            rs = mCnt.Execute(SQL)
            rs.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Runs the same probe for one column. Gives False when either name is blank or the column
    ''' cannot be selected.
    ''' </summary>
    Public Function FieldExists(ByVal psTableName As String, psFieldName As String) As Boolean

        If mCnt Is Nothing Then Return False
        Dim sTableName As String = psTableName.Trim
        Dim sFieldName As String = psFieldName.Trim
        If sTableName = "" OrElse sFieldName = "" Then Return False

        Try
            SQL = "select " & sFieldName & "  from " & sTableName & " where 1 <> 1 "
            Dim rs As Recordset
            rs = mCnt.Execute(SQL)
            rs.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function
    Public Function GetNewRNo() As Long
        Dim rs As Recordset
        rs = mCnt.Execute(msGetNewRNo)
        If rs.EOF = True Then
            Return 0
        End If
        Dim lNewRNo As Long = Convert.ToInt64(ValFS(rs.Fields(0).Value & ""))
        Return lNewRNo
    End Function
    ''' <summary>
    ''' True when any row has psKey equal to the quoted value. The table needs an rno column, and
    ''' there is no check for a missing connection.
    ''' </summary>
    Public Function DataExists(ByVal psTableName As String, ByVal psKey As String, ByVal psValue As String) As Boolean
        Dim rs As Recordset
        Dim sSQL As String
        sSQL = "select rno from " & psTableName
        sSQL = sSQL & " where " & psKey & "=" & QuotStr(psValue)
        rs = mCnt.Execute(sSQL)
        Return Not rs.EOF
    End Function
    ''' <summary>
    ''' Access and SQLite have no TRUNCATE statement, so every row is deleted instead. Errors give
    ''' False.
    ''' </summary>
    Public Function Truncate(ByVal psTableName As String) As Boolean
        Try
            If mType = DBType.Access OrElse mType = DBType.SQLite Then
                Call mCnt.Execute("delete from " & psTableName)
            Else
                Call mCnt.Execute("truncate table " & psTableName)
            End If
        Catch e As Exception
            Return False
        End Try
        Return True
    End Function
End Class
