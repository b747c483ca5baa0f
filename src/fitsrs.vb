' Wraps an ADO recordset so callers can read each field of the current record as formatted text,
' by position or by case-insensitive name, move the cursor, and export rows to a delimited text
' file. The constructor builds a lowercase name-to-position map that IndexOf reads, and Item
' formats dates and whole numbers according to GetFieldType. WriteToLine builds one record's line
' from Item and DataType, and WriteToFile writes an optional table tag line, a header of field
' names, then one WriteToLine result per record until EOF. Moves other than MoveNext are allowed
' only when the wrapper was built with the client flag. Option Compare Text makes string equality
' tests in this file case-insensitive.
Option Compare Text

Imports ADODB
Imports System.IO
Imports System.Text

Public Class FitsRS : Implements IRecordSetBase
    Private _recordSet As ADODB.Recordset = Nothing
    ''' <summary>
    ''' Maps each field name, lowercased, to its ordinal; IndexOf lowercases its argument the same
    ''' way, so name lookups ignore case even though the dictionary itself compares keys ordinally.
    ''' </summary>
    Private _dict As New Dictionary(Of String, Integer)
    Private _tableName As String = ""
    ''' <summary>
    ''' When False, MoveFirst, MoveLast and MovePrevious throw before touching the recordset;
    ''' MoveNext is never restricted.
    ''' </summary>
    Private mbClient As Boolean = False
    Public Sub New(pRS As ADODB.Recordset, Optional psTableName As String = "", Optional pbClient As Boolean = False)
        _recordSet = pRS
        _dict.Clear()
        _tableName = psTableName
        mbClient = pbClient
        ' With no recordset the map stays empty, so every IndexOf call later returns -1.
        If IsNull Then Exit Sub
        Dim i As Integer
        For i = 0 To pRS.Fields.Count - 1
            ' Dictionary.Add throws on a repeated key, so two fields whose names differ only in
            ' case make the constructor fail.
            _dict.Add(_recordSet.Fields(i).Name.ToLower, i)
        Next
    End Sub
    ''' <summary>
    ''' 指定的欄位名稱
    ''' </summary>
    ''' <param name="piIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FieldName(piIndex As Integer) As String Implements IRecordSetBase.FieldName
        Get
            If IsNull Then Return ""
            ' An out-of-range index is logged and answered with an empty string instead of letting
            ' ADO raise an error.
            If piIndex < 0 OrElse piIndex > _recordSet.Fields.Count - 1 Then
                bmBase.WriteLog("索引值超出範圍:" & piIndex)
                Return ""
            End If
            Return _recordSet.Fields(piIndex).Name
        End Get
    End Property
    ''' <summary>
    ''' 欄位數
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FieldCount As Integer Implements IRecordSetBase.FieldCount
        Get
            If IsNull Then Return 0
            Return _recordSet.Fields.Count
        End Get
    End Property
    ''' <summary>
    ''' 依索引值的欄位
    ''' </summary>
    ''' <param name="piIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(piIndex As Integer) As String Implements IRecordSetBase.Item
        Get
            If IsNull Then Return ""
            If piIndex < 0 OrElse piIndex > _recordSet.Fields.Count - 1 Then
                bmBase.WriteLog("索引值超出範圍:" & piIndex)
                Return ""
            End If
            ' Concatenating with an empty string turns a null field value into an empty string
            ' rather than raising an error.
            Dim lsValue As String = "" & _recordSet.Fields(piIndex).Value
            If GetFieldType(piIndex) = FitsDataType.DateTime Then
                ' Length picks the format: text longer than 10 characters keeps a time part, 8 to
                ' 10 characters becomes a date only, and anything shorter is returned as read.
                If lsValue.Length > 10 Then
                    lsValue = FormatFS(CVDate(lsValue), bmBase.gCalendar & " HH:mm:ss")
                ElseIf lsValue.Length >= 8 Then
                    lsValue = FormatFS(CVDate(lsValue), bmBase.gCalendar)
                End If
            End If
            ' Zero always becomes "0"; when ValFS and Int agree the value has no fraction and is
            ' rewritten as Int's integer text, so a value read as "12.000" comes back as "12",
            ' while one with a fraction keeps its original text.
            If GetFieldType(piIndex) = FitsDataType.Numeric Then
                If ValFS(lsValue) = 0 Then
                    lsValue = "0"
                Else
                    If ValFS(lsValue) = Int(lsValue) Then
                        lsValue = Int(lsValue) & ""
                    End If
                End If
            End If
            Return lsValue
        End Get
    End Property
    ''' <summary>
    ''' 依欄位名稱的欄位
    ''' </summary>
    ''' <param name="psFieldName"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(psFieldName As String) As String Implements IRecordSetBase.Item
        Get
            ' An unknown or blank name gives -1, which the integer Item logs as out of range and
            ' answers with an empty string.
            Dim liFieldIndexOf As Integer = IndexOf(psFieldName)
            Return Item(liFieldIndexOf)
        End Get
    End Property
    ''' <summary>
    ''' 欄位資料型態
    ''' </summary>
    ''' <param name="piIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataType(piIndex As Integer) As FitsDataType Implements IRecordSetBase.DataType
        Get
            If IsNull Then Return FitsDataType.Unknown
            Return GetFieldType(piIndex)
        End Get
    End Property
    ''' <summary>
    ''' No null or range check here, so callers must ensure the recordset exists and the index is
    ''' valid; any ADO type not listed in the three groups below maps to Unknown.
    ''' </summary>
    Private Function GetFieldType(piIndex As Integer) As FitsDataType
        Dim lType As DataTypeEnum = _recordSet.Fields(piIndex).Type
        If lType = ADODB.DataTypeEnum.adDate OrElse lType = ADODB.DataTypeEnum.adDBDate OrElse lType = ADODB.DataTypeEnum.adDBTime OrElse lType = ADODB.DataTypeEnum.adDBTimeStamp _
                                    OrElse lType = ADODB.DataTypeEnum.adFileTime Then
            Return FitsDataType.DateTime
        End If
        If lType = ADODB.DataTypeEnum.adBigInt OrElse lType = ADODB.DataTypeEnum.adCurrency OrElse lType = ADODB.DataTypeEnum.adDecimal OrElse lType = ADODB.DataTypeEnum.adDouble _
                                    OrElse lType = ADODB.DataTypeEnum.adInteger OrElse lType = ADODB.DataTypeEnum.adNumeric OrElse lType = ADODB.DataTypeEnum.adSingle OrElse lType = ADODB.DataTypeEnum.adSmallInt _
                                    OrElse lType = ADODB.DataTypeEnum.adTinyInt OrElse lType = ADODB.DataTypeEnum.adUnsignedSmallInt OrElse lType = ADODB.DataTypeEnum.adUnsignedBigInt OrElse lType = ADODB.DataTypeEnum.adUnsignedInt _
                                    OrElse lType = ADODB.DataTypeEnum.adUnsignedTinyInt OrElse lType = ADODB.DataTypeEnum.adUnsignedBigInt OrElse lType = ADODB.DataTypeEnum.adVarNumeric Then
            Return FitsDataType.Numeric
        End If
        If lType = ADODB.DataTypeEnum.adChar OrElse lType = ADODB.DataTypeEnum.adLongVarChar OrElse lType = ADODB.DataTypeEnum.adWChar OrElse lType = ADODB.DataTypeEnum.adVarWChar _
                                    OrElse lType = ADODB.DataTypeEnum.adVarChar Then
            Return FitsDataType.Text
        End If
        Return FitsDataType.Unknown
    End Function
    Public ReadOnly Property IndexOf(psFieldName As String) As Integer Implements IRecordSetBase.IndexOf
        Get
            If IsNull Then Return -1
            If psFieldName.Trim = "" Then Return -1
            ' Lowercasing matches the keys built in the constructor, so "ID" and "id" find the
            ' same field.
            If _dict.ContainsKey(psFieldName.ToLower) = False Then Return -1
            Return _dict(psFieldName.ToLower)
        End Get
    End Property
    ''' <summary>
    ''' 無資料
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsNull() As Boolean Implements IRecordSetBase.IsNull
        Get
            ' Reports only whether an underlying object exists, not whether it holds rows, and
            ' writes a log line on every call that finds none.
            If _recordSet Is Nothing Then
                bmBase.WriteLog(_T("底層物件ADO.Recordset不存在", ""))
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' 檔尾
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EOF() As Boolean Implements IRecordSetBase.EOF
        Get
            ' A missing recordset counts as end of file, so a loop such as the one in WriteToFile
            ' does not run.
            If IsNull = True Then Return True
            Return _recordSet.EOF
        End Get
    End Property
    ''' <summary>
    ''' 檔首
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BOF() As Boolean Implements IRecordSetBase.BOF
        Get
            If IsNull = True Then Return True
            Return _recordSet.BOF
        End Get
    End Property
    ''' <summary>
    ''' MoveNext
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveNext() As Boolean Implements IRecordSetBase.MoveNext
        If _recordSet Is Nothing = False Then
            _recordSet.MoveNext()
            ' True means a current record remains after the move, so the result can drive a read
            ' loop directly.
            Return Not _recordSet.EOF
        End If
        Return False
    End Function

    ''' <summary>
    ''' MoveLast
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveLast() As Boolean Implements IRecordSetBase.MoveLast
        If _recordSet Is Nothing = False Then
            ' Throws instead of moving when the wrapper was not built with the client flag.
            If mbClient = False Then
                Throw New Exception(_T("此RecordSet不支援MoveLast功能", ""))
            End If
            _recordSet.MoveLast()
            ' Returns the EOF flag after the move, so landing on an existing last record gives
            ' False, the opposite sense of MoveNext's result.
            Return _recordSet.EOF
        End If
        Return False
    End Function

    ''' <summary>
    ''' MoveFirst
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveFirst() As Boolean Implements IRecordSetBase.MoveFirst
        If _recordSet Is Nothing = False Then
            If mbClient = False Then
                Throw New Exception(_T("此RecordSet不支援MoveFirst功能", ""))
            End If
            _recordSet.MoveFirst()
            Return _recordSet.BOF
        End If
        Return False
    End Function

    ''' <summary>
    ''' MovePrevious
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MovePrevious() As Boolean Implements IRecordSetBase.MovePrevious
        If _recordSet Is Nothing = False Then
            If mbClient = False Then
                Throw New Exception(_T("此RecordSet不支援MovePrevious功能", ""))
            End If
            _recordSet.MovePrevious()
            ' True means the cursor still sits on a record rather than before the first one.
            Return Not _recordSet.BOF
        End If
        Return False
    End Function

    ''' <summary>
    ''' WriteToFile
    ''' </summary>
    ''' <param name="psFileName"></param>
    ''' <param name="psTableName">srTable Name</param>
    ''' <param name="pbAppend">Append</param>
    ''' <param name="pbQuot">是否加上引號</param>
    ''' <param name="psSeparator">分隔符號</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToFile(psFileName As String,
                                Optional ByVal psTableName As String = "",
                                Optional ByVal pbAppend As Boolean = False,
                                Optional ByVal pbQuot As Boolean = True,
                                Optional ByVal psSeparator As String = ",") As Boolean Implements IRecordSetBase.WriteToFile
        ' Uses the system default encoding; the overload that takes an encoding does all the work.
        Return WriteToFile(psFileName, System.Text.Encoding.Default, psTableName, pbAppend, pbQuot, psSeparator)
    End Function
    ''' <summary>
    ''' 目前記錄寫到一行
    ''' </summary>
    ''' <param name="pbQuot"></param>
    ''' <param name="psSeparator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToLine(Optional pbQuot As Boolean = True, Optional psSeparator As String = ",") As String
        ' Reads only the current record and does not move the cursor; at EOF or with no recordset
        ' the line is empty.
        If (_recordSet Is Nothing OrElse _recordSet.EOF) Then Return ""
        Dim liDataType As FitsDataType
        Dim lsLine As String = ""
        Dim lsValue As String = ""
        Dim i As Integer
        For i = 0 To FieldCount - 1
            liDataType = DataType(i)
            lsValue = Item(i)
            ' A field named rno in any letter case is left out, matching the header WriteToFile
            ' writes, so columns stay aligned.
            If FieldName(i).ToLower() = "rno" Then
                Continue For
            End If

            Select Case liDataType
                Case FitsDataType.DateTime
                    ' An empty date is written as the unquoted word NULL; a non-empty one is
                    ' formatted again from Item's text and quoted only when pbQuot is set.
                    If lsValue = "" Then
                        lsValue = "NULL"
                    Else
                        If lsValue.Length > 10 Then
                            lsValue = FormatFS(CVDate(lsValue), bmBase.gCalendar & " HH:mm:ss")
                        Else
                            lsValue = FormatFS(CVDate(lsValue), bmBase.gCalendar)
                        End If
                        If pbQuot Then
                            lsValue = QuotStr(lsValue)
                        End If
                    End If
                Case FitsDataType.Numeric
                    ' Numbers are never quoted; fields of Unknown type fall through the Select and
                    ' are written as Item returned them, also unquoted.
                    lsValue = ValFS(lsValue) & ""
                Case FitsDataType.Text
                    If pbQuot Then
                        lsValue = QuotStr(lsValue)
                    End If
            End Select
            ' Each value is prefixed with the separator, so the result always starts with one
            ' extra separator.
            lsLine = lsLine & psSeparator & lsValue
        Next
        ' Drops that leading separator: with "," and values 5 and A the built text ",5,A" becomes
        ' "5,A"; a two-character separator makes Mid start at position 3.
        lsLine = Mid(lsLine, psSeparator.Length + 1)
        Return lsLine
    End Function
    ''' <summary>
    ''' 寫入CSV檔
    ''' </summary>
    ''' <param name="psFileName"></param>
    ''' <param name="psTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToCSV(psFileName As String, Optional psTableName As String = "", Optional pbAppend As Boolean = False) As Boolean
        ' Always quotes text and dates, uses a comma separator and the default encoding.
        Return WriteToFile(psFileName, psTableName, pbAppend, True, ",")
    End Function
    ''' <summary>
    ''' Exposes the wrapped object itself, so moving it directly also moves the cursor this wrapper
    ''' reads.
    ''' </summary>
    Public ReadOnly Property ADORecordset As ADODB.Recordset
        Get
            Return _recordSet
        End Get
    End Property

    Public Sub Close()
        ' Errors from closing, such as closing an already closed recordset, are ignored; the
        ' reference is kept, so IsNull still reports False afterwards.
        Try
            If _recordSet IsNot Nothing Then
                _recordSet.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' WriteToFile
    ''' </summary>
    ''' <param name="psFileName"></param>
    ''' <param name="psTableName">srTable Name</param>
    ''' <param name="pbAppend">Append</param>
    ''' <param name="pbQuot">是否加上引號</param>
    ''' <param name="psSeparator">分隔符號</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToFile(psFileName As String,
                                pEncoding As System.Text.Encoding,
                                Optional ByVal psTableName As String = "",
                                Optional ByVal pbAppend As Boolean = False,
                                Optional ByVal pbQuot As Boolean = True,
                                Optional ByVal psSeparator As String = ",") As Boolean

        If IsNull Then Return False
        ' Unless appending, an existing file is deleted first; if deletion fails the failure is
        ' logged and nothing is written.
        If pbAppend = False AndAlso FileExists(psFileName) Then
            Try
                My.Computer.FileSystem.DeleteFile(psFileName)
            Catch ex As Exception
                WriteLog(_T("刪除檔案失敗:") & psFileName)
                Return False
            End Try
        End If
        Dim lsw As StreamWriter = Nothing
        Try
            Dim lEncoding = pEncoding
            ' A null encoding falls back to the system default.
            If lEncoding Is Nothing Then lEncoding = System.Text.Encoding.Default
            lsw = New StreamWriter(psFileName, pbAppend, lEncoding)
            Dim lsHead As String
            Dim lsValue As String = ""
            Dim i As Integer
            Dim liRecNo As Integer = -1
            '輸出欄位名稱
            lsHead = ""
            ' A non-blank table name adds a first line of the form TABLECSV_ followed by the name,
            ' ahead of the header.
            If psTableName.Trim <> "" Then
                lsHead = "TABLECSV_" & psTableName
                lsw.WriteLine(lsHead)
            End If
            lsHead = ""
            For i = 0 To FieldCount - 1
                lsValue = FieldName(i)
                If lsValue.ToLower() = "rno" Then
                    Continue For
                End If

                lsHead = lsHead & psSeparator & lsValue
            Next
            ' Strips the leading separator the same way WriteToLine does, so header and data lines
            ' share one layout.
            lsHead = Mid(lsHead, psSeparator.Length + 1)
            lsw.WriteLine(lsHead)

            ' Writing starts at the current record, not the first, and leaves the cursor at EOF,
            ' so rows already passed are not written and a second call on the same wrapper writes
            ' only the header.
            Do While EOF = False '每一筆資料
                lsw.WriteLine(WriteToLine(pbQuot, psSeparator))
                MoveNext()
            Loop
        Catch ex As Exception
            ' Any error while writing is reported through ErrorProc and ends the export with
            ' False; lines written before the error stay in the file.
            ErrorProc("FitsRS.WriteToFile")
            Return False
        Finally
            ' The writer is closed after both a normal finish and a caught error, which gives False.
            If lsw Is Nothing = False Then lsw.Close()
        End Try
        Return True
    End Function
End Class
