' Wraps a C1FlexGridClassic control and exposes its sizing, cell text, column layout, colour,
' outline and selection settings. Most index-based members range-check their arguments and return
' a neutral value or do nothing instead of passing a bad index to the grid. Column names, which
' are separate from captions, let callers address cells by name through the default ColumnIndex
' property. Data comes in from ADO recordsets, IRecordSetBase/FitsRS recordsets, SQL text, CSV and
' Excel files, and goes out to CSV, Excel and FitsData. A multi-select mode keeps its own set of
' toggled row indices and swaps several grid settings while it is on.
Option Compare Text

Imports ADODB
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports System.Text

Public Class FitsGrid
    ''' <summary>
    ''' Creates a private grid so the wrapper can work without a form control, such as for loading
    ''' and exporting data.
    ''' </summary>
    Public Sub New()
        _Grid = New C1FlexGridClassic
        _Grid.OutlineCol = 0
    End Sub

    ''' <summary>
    ''' Wraps a grid the caller already owns. Every later call acts on that same control, so
    ''' settings made here show on the caller's form.
    ''' </summary>
    Public Sub New(ByRef pGrid As C1FlexGridClassic)
        _Grid = pGrid
        ' Both constructors put the outline tree in column 0, which the outline members (Outline,
        ' IsCollapsed, RowOutlineLevel) then rely on.
        _Grid.OutlineCol = 0
    End Sub

    ''' <summary>
    ''' _Grid is the backing field of this auto-property, so assigning Grid replaces the control
    ''' that every other member works on.
    ''' </summary>
    Public Property Grid As C1FlexGridClassic

    Public Property Cols As Integer
        Get
            Return _Grid.Cols
        End Get
        Set(ByVal value As Integer)
            _Grid.Cols = value
        End Set
    End Property

    Public Property FixedCols As Integer
        Get
            Return _Grid.FixedCols
        End Get
        Set(ByVal value As Integer)
            _Grid.FixedCols = value
        End Set
    End Property

    Public Property Rows As Integer
        Get
            Return _Grid.Rows
        End Get
        Set(ByVal value As Integer)
            _Grid.Rows = value
        End Set
    End Property

    Public Property FixedRows As Integer
        Get
            Return _Grid.FixedRows
        End Get
        Set(ByVal value As Integer)
            _Grid.FixedRows = value
        End Set
    End Property

    Public Property Col As Integer
        Get
            Return _Grid.Col
        End Get
        Set(ByVal value As Integer)
            _Grid.Col = value
        End Set
    End Property

    ''' <summary>
    ''' As the default property, this is what Me(name) calls throughout the class. It matches the
    ''' column Name (set by ColNames, ColumnName or the loaders), not the caption, and an unknown
    ''' name gives a negative index.
    ''' </summary>
    Default Public ReadOnly Property ColumnIndex(ByVal psColName As String) As Integer
        Get
            Return _Grid.ColumnCollection.IndexOf(psColName)
        End Get
    End Property

    Public Property Row As Integer
        Get
            Return _Grid.Row
        End Get
        Set(ByVal value As Integer)
            _Grid.Row = value
        End Set
    End Property

    ''' <summary>
    ''' Reading outside 0..LastRow or 0..LastCol returns an empty string, and writing there is
    ''' ignored. Callers can therefore pass an unchecked index, including the negative one from an
    ''' unknown column name.
    ''' </summary>
    Public Property Item(ByVal piRow As Integer, ByVal piCol As Integer) As String
        Get
            If piCol < 0 OrElse piCol > LastCol Then
                Return ""
            End If
            If piRow < 0 OrElse piRow > LastRow Then
                Return ""
            End If
            Return _Grid.Item(piRow, piCol)
        End Get
        Set(ByVal value As String)
            If piCol < 0 OrElse piCol > LastCol Then
                Exit Property
            End If
            If piRow < 0 OrElse piRow > LastRow Then
                Exit Property
            End If
            _Grid.Item(piRow, piCol) = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves the name through ColumnIndex first, so an unknown name falls into the range check
    ''' of the index overload and reads as "" or writes nothing.
    ''' </summary>
    Public Property Item(ByVal piRow As Integer, ByVal psColName As String) As String
        Get
            Dim liCol As Integer = Me(psColName)
            Return Item(piRow, liCol)
        End Get
        Set(ByVal value As String)
            Dim liCol As Integer = Me(psColName)
            Item(piRow, liCol) = value
        End Set
    End Property

    ''' <summary>設定或回傳欄位的標題</summary>
    Public Property FormatString As String
        Get
            ' Joins the column captions with "|" but without alignment prefixes. Setting
            ' "<Name|>Qty" and reading it back gives "Name|Qty", so a read-then-write round trip
            ' resets every column to left alignment.
            Dim lsStr As String = ""
            For liCol As Integer = 0 To _Grid.Cols - 1
                If liCol > 0 Then lsStr &= "|"
                lsStr &= _Grid.ColumnCollection(liCol).Caption
            Next
            Return lsStr
        End Get
        Set(ByVal value As String)
            ' Guarantees at least one row and exactly one fixed row so that the captions have a
            ' header row to appear in.
            If _Grid.Rows = 0 Then _Grid.Rows = 1
            _Grid.FixedRows = 1
            Dim laStr() As String
            ' Under Option Compare Text this is a plain empty-string test. An empty format removes
            ' every column.
            If value = "" Then
                _Grid.Cols = 0
            Else
                ' One column per "|" segment. For example, "<Code|>Amount|^Flag|Note" gives 4
                ' columns aligned left, right, centre and left, with captions Code, Amount, Flag
                ' and Note.
                laStr = value.Split("|"c)
                _Grid.Cols = laStr.Count
                Dim lsSymbo As String
                For i As Integer = 0 To laStr.Count - 1
                    ' Mid returns "" for an empty segment, so "a||b" produces a middle column with
                    ' an empty caption that falls to Case Else.
                    lsSymbo = Mid(laStr(i), 1, 1)
                    Select Case lsSymbo
                        Case "<"
                            laStr(i) = Mid(laStr(i), 2)
                            _Grid.ColumnCollection(i).TextAlign = TextAlignEnum.LeftCenter
                        Case ">"
                            laStr(i) = Mid(laStr(i), 2)
                            _Grid.ColumnCollection(i).TextAlign = TextAlignEnum.RightCenter
                        Case "^"
                            laStr(i) = Mid(laStr(i), 2)
                            _Grid.ColumnCollection(i).TextAlign = TextAlignEnum.CenterCenter
                        ' With no prefix, the whole segment is the caption and the column defaults
                        ' to left alignment rather than keeping its previous setting.
                        Case Else
                            _Grid.ColumnCollection(i).TextAlign = TextAlignEnum.LeftCenter
                    End Select
                    _Grid.ColumnCollection(i).Caption = laStr(i)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Alignment of the column's fixed (header) cells, separate from ColAlign. An out-of-range
    ''' index reads as CenterCenter and writes nothing.
    ''' </summary>
    Public Property FixedColAlign(ByVal piCol As Integer) As TextAlignEnum
        Get
            If piCol < 0 OrElse piCol > LastCol Then
                Return TextAlignEnum.CenterCenter
            End If
            Return _Grid.ColumnCollection(piCol).TextAlignFixed
        End Get
        Set(ByVal value As TextAlignEnum)
            If piCol < 0 OrElse piCol > LastCol Then
                Exit Property
            End If
            _Grid.ColumnCollection(piCol).TextAlignFixed = value
        End Set
    End Property

    Public Property FixedColAlign(ByVal psColName As String) As TextAlignEnum
        Get
            Dim liCol As Integer = Me(psColName)
            Return FixedColAlign(liCol)
        End Get
        Set(ByVal value As TextAlignEnum)
            Dim liCol As Integer = Me(psColName)
            FixedColAlign(liCol) = value
        End Set
    End Property

    ''' <summary>
    ''' Uses "&gt;= Cols", which is the same bound as "&gt; LastCol" elsewhere. An out-of-range read
    ''' returns GeneralCenter.
    ''' </summary>
    Public Property ColAlign(ByVal piCol As Integer) As TextAlignEnum
        Get
            If piCol >= _Grid.Cols OrElse piCol < 0 Then
                Return TextAlignEnum.GeneralCenter
            End If
            Return _Grid.ColumnCollection(piCol).TextAlign
        End Get
        Set(ByVal value As TextAlignEnum)
            If piCol < 0 OrElse piCol >= _Grid.Cols Then
                Exit Property
            End If
            _Grid.ColumnCollection(piCol).TextAlign = value
        End Set
    End Property

    Public Property ColAlign(ByVal psColName As String) As TextAlignEnum
        Get
            Dim liCol As Integer = Me(psColName)
            Return ColAlign(liCol)
        End Get
        Set(ByVal value As TextAlignEnum)
            Dim liCol As Integer = Me(psColName)
            ColAlign(liCol) = value
        End Set
    End Property

    ''' <summary>
    ''' An out-of-range read returns -1, which a caller can test for, because no real column reports
    ''' a negative width.
    ''' </summary>
    Public Property ColWidth(ByVal piCol As Integer) As Integer
        Get
            If piCol < 0 OrElse piCol >= _Grid.Cols Then
                Return -1
            End If
            Return _Grid.ColumnCollection(piCol).Width
        End Get
        Set(ByVal value As Integer)
            If piCol < 0 OrElse piCol >= _Grid.Cols Then Exit Property
            _Grid.ColumnCollection(piCol).Width = value
        End Set
    End Property

    Public Property ColWidth(ByVal psColName As String) As Integer
        Get
            Dim piCol As Integer = Me(psColName)
            Return ColWidth(piCol)
        End Get
        Set(ByVal value As Integer)
            Dim piCol As Integer = Me(psColName)
            ColWidth(piCol) = value
        End Set
    End Property

    ''' <summary>
    ''' When the grid has no columns this is -1, so every index check against it fails and cell
    ''' access becomes a no-op.
    ''' </summary>
    Public ReadOnly Property LastCol As Integer
        Get
            Return _Grid.Cols - 1
        End Get
    End Property

    Public ReadOnly Property LastRow As Integer
        Get
            Return _Grid.Rows - 1
        End Get
    End Property

    ''' <summary>
    ''' piColE = -1 means "through the last column", and a larger end is clamped to LastCol. piColB
    ''' is passed through unchecked.
    ''' </summary>
    Public Sub AutoSize(Optional ByVal piColB As Integer = 0, Optional ByVal piColE As Integer = -1)
        If piColE = -1 Then
            piColE = LastCol
        End If
        If piColE > LastCol Then piColE = LastCol
        Grid.AutoSize(piColB, piColE)
    End Sub

    ''' <summary>
    ''' Short form that starts at FixedCols, so fixed (header) columns keep their colour. For
    ''' example, with FixedCols 1 and Cols 5, row 3 is painted in cells (3,1) through (3,4).
    ''' </summary>
    Public Sub SetRowBackColor(ByVal piRow As Integer, ByVal pColor As Color)
        SetRowBackColor(pColor, piRow, _Grid.FixedCols)
    End Sub

    Public Sub SetRowBackColor(ByVal pColor As Color, ByVal piRow As Integer, Optional ByVal piColB As Integer = 0, Optional ByVal piColE As Integer = -1)
        ' A negative or too-large end column means "to LastCol", and a negative start becomes 0.
        ' The row itself is not checked.
        If piColE > LastCol OrElse piColE < 0 Then
            piColE = LastCol
        End If
        If piColB < 0 Then
            piColB = 0
        End If
        _Grid.Cell(CellPropertySettings.flexcpBackColor, piRow, piColB, piRow, piColE) = pColor
    End Sub

    ''' <summary>
    ''' Short form that starts at FixedRows, so the header cells of the column keep their colour.
    ''' </summary>
    Public Sub SetColBackColor(ByVal piCol As Integer, ByVal pColor As Color)
        SetColBackColor(pColor, piCol, _Grid.FixedRows)
    End Sub

    Public Sub SetColBackColor(ByVal pColor As Color, ByVal piCol As Integer, Optional ByVal piRowB As Integer = 0, Optional ByVal piRowE As Integer = -1)
        ' A negative or too-large end row is clamped to LastRow, and a negative start becomes 0.
        ' The column index is not checked.
        If piRowE > LastRow OrElse piRowE < 0 Then
            piRowE = LastRow
        End If
        If piRowB < 0 Then
            piRowB = 0
        End If
        _Grid.Cell(CellPropertySettings.flexcpBackColor, piRowB, piCol, piRowE, piCol) = pColor
    End Sub

    ''' <summary>
    ''' Name forms resolve through ColumnIndex and then reuse the index overloads, so the same
    ''' defaults apply.
    ''' </summary>
    Public Sub SetColBackColor(ByVal psColName As String, ByVal pColor As Color)
        Dim liCol As Integer = Me(psColName)
        SetColBackColor(liCol, pColor)
    End Sub

    Public Sub SetColBackColor(ByVal pColor As Color, ByVal psColName As String, Optional ByVal piRowB As Integer = 0, Optional ByVal piRowE As Integer = -1)
        Dim liCol As Integer = Me(psColName)
        SetColBackColor(pColor, liCol, piRowB, piRowE)
    End Sub

    ''' <summary>
    ''' Foreground counterpart of SetRowBackColor, with the same clamping and the same FixedCols
    ''' start in the short form.
    ''' </summary>
    Public Sub SetRowForeColor(ByVal piRow As Integer, ByVal pColor As Color)
        SetRowForeColor(pColor, piRow, _Grid.FixedCols)
    End Sub

    Public Sub SetRowForeColor(ByVal pColor As Color, ByVal piRow As Integer, Optional ByVal piColB As Integer = 0, Optional ByVal piColE As Integer = -1)
        If piColE > LastCol OrElse piColE < 0 Then
            piColE = LastCol
        End If
        If piColB < 0 Then
            piColB = 0
        End If
        _Grid.Cell(CellPropertySettings.flexcpForeColor, piRow, piColB, piRow, piColE) = pColor
    End Sub

    ''' <summary>
    ''' Foreground counterpart of SetColBackColor. The short form skips the fixed rows.
    ''' </summary>
    Public Sub SetColForeColor(ByVal piCol As Integer, ByVal pColor As Color)
        SetColForeColor(pColor, piCol, _Grid.FixedRows)
    End Sub

    Public Sub SetColForeColor(ByVal pColor As Color, ByVal piCol As Integer, Optional ByVal piRowB As Integer = 0, Optional ByVal piRowE As Integer = -1)
        If piRowE > LastRow OrElse piRowE < 0 Then
            piRowE = LastRow
        End If
        If piRowB < 0 Then
            piRowB = 0
        End If
        _Grid.Cell(CellPropertySettings.flexcpForeColor, piRowB, piCol, piRowE, piCol) = pColor
    End Sub

    Public Sub SetColForeColor(ByVal psColName As String, ByVal pColor As Color)
        Dim liCol As Integer = Me(psColName)
        SetColForeColor(liCol, pColor)
    End Sub

    Public Sub SetColForeColor(ByVal pColor As Color, ByVal psColName As String, Optional ByVal piRowB As Integer = 0, Optional ByVal piRowE As Integer = -1)
        Dim liCol As Integer = Me(psColName)
        SetColForeColor(pColor, liCol, piRowB, piRowE)
    End Sub

    ''' <summary>
    ''' Defaults cover the data rows only: from FixedRows through LastRow. With FixedRows 1 and Rows
    ''' 4, rows 1, 2 and 3 are added. If pRow1 is greater than pRow2, the loop does not run and the
    ''' result is 0.
    ''' </summary>
    Public Function SumColumn(ByVal pCol As Integer, Optional ByVal pRow1 As Integer = -1, Optional ByVal pRow2 As Integer = -1) As Decimal
        If pRow1 = -1 Then
            pRow1 = _Grid.FixedRows
        End If
        If pRow2 = -1 Then
            pRow2 = LastRow
        End If
        Dim ldValue As Decimal = 0
        For liRow As Integer = pRow1 To pRow2
            ' Reads through the grid's own indexer, not this class's Item, so an out-of-range row
            ' or column is not filtered here. Each cell text is converted with ValFS before
            ' adding.
            ldValue = ldValue + ValFS(_Grid(liRow, pCol))
        Next
        Return ldValue
    End Function

    ''' <summary>
    ''' Looks the column up by name and delegates. The result type is left undeclared, so the
    ''' Decimal comes back as Object.
    ''' </summary>
    Public Function SumColumn(ByVal psColName As String, Optional ByVal pRow1 As Integer = -1, Optional ByVal pRow2 As Integer = -1)
        Return SumColumn(ColumnIndex(psColName), pRow1, pRow2)
    End Function

    ''' <summary>
    ''' Defaults cover the data columns from FixedCols through LastCol. Unlike SumColumn, the total
    ''' comes from the grid's own Aggregate Sum, not from ValFS.
    ''' </summary>
    Public Function SumRow(ByVal pRow As Integer, Optional ByVal pCol1 As Integer = -1, Optional ByVal pCol2 As Integer = -1)
        If pCol1 = -1 Then
            pCol1 = _Grid.FixedCols
        End If
        If pCol2 = -1 Then
            pCol2 = LastCol
        End If
        Return _Grid.Aggregate(AggregateEnum.Sum, pRow, pCol1, pRow, pCol2)
    End Function

    ''' <summary>Grid的Tag</summary>
    Public Property Tag As Object
        Get
            Return _Grid.Tag
        End Get
        Set(ByVal value As Object)
            _Grid.Tag = value
        End Set
    End Property

    Public Function GetRowString(ByVal piRow As Integer) As String
        ' A row outside the grid returns an empty string. Otherwise the grid is asked for the text
        ' of the cell range spanning every column of that row.
        If piRow < 0 OrElse piRow > _Grid.Rows - 1 Then
            Return ""
        End If
        Return _Grid.Cell(CellPropertySettings.flexcpText, piRow, 0, piRow, _Grid.Cols - 1)
    End Function

    ''' <summary>
    ''' The loaders call this with "" to append a blank row and then fill it cell by cell through
    ''' LastRow.
    ''' </summary>
    Public Sub AddRow(ByVal psRowString As String)
        _Grid.AddItem(psRowString)
    End Sub

    ''' <summary>
    ''' Passes the position to AddItem. The default of 0 places the row at the very top of the grid.
    ''' </summary>
    Public Sub InsertRow(ByVal psRowString As String, Optional ByVal piRow As Integer = 0)
        _Grid.AddItem(psRowString, piRow)
    End Sub

    Public Sub RemoveRow(ByVal piRow As Integer)
        ' An out-of-range row is ignored instead of raising from RemoveItem.
        If piRow < 0 OrElse piRow > _Grid.Rows - 1 Then
            Exit Sub
        End If
        _Grid.RemoveItem(piRow)
    End Sub

    ''' <summary>
    ''' Uses the system default encoding. Call the two-argument overload to pick another.
    ''' </summary>
    Public Function SaveToCSV(ByVal psFileName As String)
        Return SaveToCSV(psFileName, Encoding.Default)
    End Function

    Public Function SaveToCSV(ByVal psFileName As String, ByVal pEncoding As System.Text.Encoding) As Boolean
        ' An empty name is logged and reported as False without touching the file system.
        If psFileName = "" Then
            WriteLog("SaveToCSV:" & _T("檔案名稱是空值"))
            Return False
        End If
        Try
            ' IncludeFixedCells writes header rows and columns as well, so the file carries the
            ' captions. Any exception from the write is logged and turned into False.
            _Grid.SaveGrid(psFileName, FileFormatEnum.TextComma, FileFlags.IncludeFixedCells, pEncoding)
            Return True
        Catch ex As Exception
            WriteErr(ex, "FitsGrid.SaveToCSV")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads with the system default encoding, matching the one-argument SaveToCSV.
    ''' </summary>
    Public Function LoadGrid(ByVal psFileName As String) As Boolean
        Return LoadGrid(psFileName, Encoding.Default)
    End Function

    Public Function LoadGrid(ByVal psFileName As String, ByVal pEncoding As System.Text.Encoding) As Boolean
        ' The fixed row and column counts are captured before the grid is emptied, so the existing
        ' header layout can be put back after loading.
        Dim liFixCols As Integer = _Grid.FixedCols
        Dim liFixRows As Integer = _Grid.FixedRows
        If Not FileExists(psFileName) Then
            WriteLog("LoadGrid-" & _T("檔案不存在") & ":" & psFileName)
            Return False
        End If
        Try
            ' The grid is shrunk to nothing so that no old cells survive outside the file's
            ' extent.
            _Grid.Rows = 0
            _Grid.Cols = 0
            _Grid.LoadGrid(psFileName, FileFormatEnum.TextComma, FileFlags.IncludeFixedCells, pEncoding)
            ' Restores the captured counts, so the first file rows become header rows again, just
            ' as when SaveToCSV wrote them with fixed cells included.
            _Grid.FixedRows = liFixRows
            _Grid.FixedCols = liFixCols
        Catch ex As Exception
            WriteErr(ex, "FitsGrid.LoadGrid")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Turns an ADO field into cell text. Numeric ADO types go through ValFS. Date, timestamp and
    ''' every other type keep their string form.
    ''' </summary>
    Private Function GetValue(ByVal pField As Field) As String
        ' Concatenating with "" forces the field value to a String before the type-specific
        ' handling.
        Dim lsValue As String = pField.Value & ""
        Select Case pField.Type
            Case DataTypeEnum.adBigInt, DataTypeEnum.adCurrency, DataTypeEnum.adDecimal, DataTypeEnum.adDouble, DataTypeEnum.adInteger, DataTypeEnum.adNumeric, DataTypeEnum.adSingle, DataTypeEnum.adSmallInt, DataTypeEnum.adTinyInt, DataTypeEnum.adUnsignedInt, DataTypeEnum.adUnsignedSmallInt, DataTypeEnum.adUnsignedTinyInt
                lsValue = bmBase.ValFS(lsValue)
            ' Date and timestamp cases are listed but change nothing, so they keep the text
            ' produced above.
            Case DataTypeEnum.adDate, DataTypeEnum.adDBDate
            Case DataTypeEnum.adFileTime, DataTypeEnum.adDBTimeStamp
            Case Else
        End Select
        Return lsValue
    End Function

    ''' <summary>
    ''' Copies only the recordset's current record and does not move it. An EOF recordset leaves the
    ''' grid untouched.
    ''' </summary>
    Public Sub LoadRowByRecordSet(ByVal pRS As IRecordSetBase, Optional ByVal piRow As Integer = -1, Optional ByVal pbColName As Boolean = False)
        If pRS.EOF Then
            Exit Sub
        End If
        ' piRow = -1 appends a new blank row and fills that. Any other value overwrites the given
        ' row.
        If piRow = -1 Then
            AddRow("")
            piRow = LastRow
        End If
        For liCol As Integer = 0 To pRS.FieldCount - 1
            If pbColName = False Then
                ' In positional mode, fields beyond the last column are skipped, so a recordset
                ' wider than the grid is truncated.
                If liCol > LastCol Then Continue For
                Item(piRow, liCol) = pRS.Item(liCol)
            Else
                ' In name mode, a field whose name matches no column resolves to a negative index,
                ' and the Item setter ignores it.
                Dim lsColName As String = pRS.FieldName(liCol)
                Item(piRow, lsColName) = pRS.Item(liCol)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unwraps FitsRS and uses its ADO recordset, so values pass through GetValue.
    ''' </summary>
    Public Sub LoadRowByRecordSet(ByVal pRS As FitsRS, Optional ByVal piRow As Integer = -1, Optional ByVal pbColName As Boolean = False)
        LoadRowByRecordSet(pRS.ADORecordset, piRow, pbColName)
    End Sub

    ''' <summary>
    ''' ADO counterpart of the IRecordSetBase overload. Each value goes through GetValue, so numeric
    ''' fields are normalised by ValFS.
    ''' </summary>
    Public Sub LoadRowByRecordSet(ByVal pRS As ADODB.Recordset, Optional ByVal piRow As Integer = -1, Optional ByVal pbColName As Boolean = False)
        If pRS.EOF Then
            Exit Sub
        End If
        If piRow = -1 Then
            AddRow("")
            piRow = LastRow
        End If
        For liCol As Integer = 0 To pRS.Fields.Count - 1
            If pbColName = False Then
                If liCol > LastCol Then Continue For
                Item(piRow, liCol) = GetValue(pRS.Fields(liCol))
            Else
                Dim lsColName As String = pRS.Fields(liCol).Name
                Item(piRow, lsColName) = GetValue(pRS.Fields(liCol))
            End If
        Next
    End Sub

    Public Sub LoadSQL(sql As String)
        ' Runs the SQL through the shared connection object and replaces the grid's data rows with
        ' the full result via LoadRecordSet.
        Dim rs = FitsDB.goFC.Execute(sql, 0)
        Me.LoadRecordSet(rs)
    End Sub

    ''' <summary>
    ''' Unwraps FitsRS to its ADO recordset, so the ADO overload and its GetValue conversion apply.
    ''' </summary>
    Public Overloads Sub LoadRecordSet(ByVal pRS As FitsRS, Optional ByVal pbColName As Boolean = False)
        LoadRecordSet(pRS.ADORecordset, pbColName)
    End Sub


    Public Overloads Sub LoadRecordSet(ByVal pRS As IRecordSetBase, Optional ByVal pbColName As Boolean = False)
        ' Drops every data row but keeps the header rows, so an empty or missing recordset leaves
        ' just the headers.
        Rows = FixedRows
        If pRS Is Nothing OrElse pRS.EOF Then
            Exit Sub
        End If
        ' In positional mode the field names become the column names (up to LastCol), so later
        ' name-based calls work on the loaded data. In name mode the existing names are kept
        ' because they drive the mapping.
        If Not pbColName Then
            For liCol As Integer = 0 To pRS.FieldCount - 1
                If liCol <= LastCol Then
                    Dim lsColName As String = pRS.FieldName(liCol)
                    ColumnName(liCol) = lsColName
                End If
            Next
        End If
        ' Consumes the recordset to EOF. The caller's recordset is left past its last record.
        While Not pRS.EOF
            AddRow("")
            For liCol As Integer = 0 To pRS.FieldCount - 1
                Dim liColIndex As Integer = liCol
                If pbColName Then
                    Dim lsColName As String = pRS.FieldName(liCol)
                    ' An unmatched field name gives a negative index, and the check below skips
                    ' it.
                    liColIndex = Me.ColumnIndex(lsColName)
                End If
                If liColIndex < 0 Then Continue For
                ' Fields the recordset reports as Numeric are normalised by ValFS. Everything else
                ' is written as returned.
                If pRS.DataType(liCol) = FitsDataType.Numeric Then
                    Item(LastRow, liColIndex) = bmBase.ValFS(pRS.Item(liCol))
                Else
                    Item(LastRow, liColIndex) = pRS.Item(liCol)
                End If
            Next
            pRS.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' ADO version of the loader above, with the same header handling, except that values are
    ''' converted by GetValue.
    ''' </summary>
    Public Overloads Sub LoadRecordSet(ByVal pRS As ADODB.Recordset, Optional ByVal pbColName As Boolean = False)
        Rows = FixedRows
        If pRS Is Nothing OrElse pRS.EOF Then
            Exit Sub
        End If
        If Not pbColName Then
            For liCol As Integer = 0 To pRS.Fields.Count - 1
                If liCol <= LastCol Then
                    Dim lsColName As String = pRS.Fields(liCol).Name
                    ColumnName(liCol) = lsColName
                End If
            Next
        End If
        While Not pRS.EOF
            AddRow("")
            For liCol As Integer = 0 To pRS.Fields.Count - 1
                Dim lsName As String
                If Not pbColName Then
                    ' Positional mode drops fields beyond LastCol. Name mode relies on the Item
                    ' name overload to ignore unknown names.
                    If liCol <= LastCol Then Item(LastRow, liCol) = GetValue(pRS.Fields(liCol))
                Else
                    lsName = pRS.Fields(liCol).Name
                    Item(LastRow, lsName) = GetValue(pRS.Fields(liCol))
                End If
            Next
            pRS.MoveNext()
        End While
    End Sub

    Public Function SaveToExcel(ByVal psFileName As String, Optional ByVal psSheetName As String = "") As Boolean
        ' An empty file name is logged and returns False before the grid is asked to write
        ' anything.
        If psFileName = "" Then
            WriteLog("SaveToExcel:" & _T("檔案名稱是空的"))
            Return False
        End If
        Try
            ' With no sheet name the grid's own default sheet is used. Either way, fixed cells are
            ' written too, so captions appear in the sheet.
            If psSheetName = "" Then
                _Grid.SaveExcel(psFileName, FileFlags.IncludeFixedCells)
            Else
                _Grid.SaveExcel(psFileName, psSheetName, FileFlags.IncludeFixedCells)
            End If
            Return True
        Catch ex As Exception
            WriteErr(ex, "FitsGrid.SaveToExcel")
            Return False
        End Try
    End Function

    Public Function LoadExcel(ByVal psFileName As String, Optional ByVal psSheetName As String = "") As Boolean
        ' A missing file is logged and returns False. The grid is not changed.
        If Not FileExists(psFileName) Then
            WriteLog("LoadExcel-" & _T("檔案不存在") & ":" & psFileName)
            Return False
        End If
        Dim lsFormatString As String = FormatString
        Try
            ' Loads into a separate temporary grid first, so a failed load throws before this grid
            ' is resized.
            Dim laGrid As New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
            If psSheetName = "" Then
                laGrid.LoadExcel(psFileName, FileFlags.IncludeFixedCells)
            Else
                laGrid.LoadExcel(psFileName, psSheetName, FileFlags.IncludeFixedCells)
            End If
            ' Only the size and cell values are copied. This grid's column names, alignments and
            ' fixed row and column counts stay as they were.
            _Grid.Rows = laGrid.Rows
            _Grid.Cols = laGrid.Cols
            For liRow As Integer = 0 To laGrid.Rows - 1
                For liCol As Integer = 0 To laGrid.Cols - 1
                    _Grid(liRow, liCol) = laGrid(liRow, liCol)
                Next
            Next
            laGrid.Dispose()
            Return True
        Catch ex As Exception
            WriteErr(ex, "FitsGrid.LoadExcel")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The Name used by ColumnIndex lookups, not the visible caption. An out-of-range read gives
    ''' "", and an out-of-range write is ignored.
    ''' </summary>
    Public Property ColumnName(ByVal piCol As Integer) As String
        Get
            If Not (piCol < 0 OrElse piCol > _Grid.Cols - 1) Then
                Return _Grid.ColumnCollection(piCol).Name
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            If piCol < 0 OrElse piCol > _Grid.Cols - 1 Then
                Return
            End If
            _Grid.ColumnCollection(piCol).Name = value
        End Set
    End Property

    ''' <summary> 設定或回傳欄位名稱 </summary>
    ''' <remarks>用於查詢欄位位置
    ''' 使用 "|"分隔欄位
    ''' </remarks>
    Public Property ColNames As String
        Get
            ' Joins every column Name with "|", in column order.
            Dim lsStr As String = ""
            For liCol As Integer = 0 To _Grid.Cols - 1
                If liCol > 0 Then lsStr &= "|"
                lsStr &= _Grid.ColumnCollection(liCol).Name
            Next
            Return lsStr
        End Get
        Set(ByVal value As String)
            ' Names columns from left to right. Extra segments beyond LastCol are ignored, and
            ' columns past the last segment keep their names. For example, "id|name" on 3 columns
            ' renames columns 0 and 1 only.
            Dim laStr() As String
            laStr = value.Split("|"c)
            For i As Integer = 0 To laStr.Count - 1
                If Not (i < 0 OrElse i > LastCol) Then
                    _Grid.ColumnCollection(i).Name = laStr(i)
                End If
            Next
        End Set
    End Property

    '2017-12-05 20:26:46添加  ExtendLastCol 避免最後欄的寬度不是"自動"計算的
    Public Property ExtendLastCol() As Boolean
        Get
            Return _Grid.ExtendLastCol
        End Get
        Set(ByVal value As Boolean)
            _Grid.ExtendLastCol = value
        End Set
    End Property

    Public Property SelectionMode As SelModeSettings
        Get
            Return _Grid.SelectionMode
        End Get
        Set(ByVal value As SelModeSettings)
            _Grid.SelectionMode = value
        End Set
    End Property

    ''' <summary>設定或回傳可編輯設定</summary>
    Public Property Editable As EditableSettings
        Get
            Return _Grid.Editable
        End Get
        Set(ByVal value As EditableSettings)
            _Grid.Editable = value
        End Set
    End Property

    ''' <summary> 設定或回傳指向行等的顯示 </summary>
    Public Property ExplorerBar As ExplorerBarSettings
        Get
            Return _Grid.ExplorerBar
        End Get
        Set(ByVal value As ExplorerBarSettings)
            _Grid.ExplorerBar = value
        End Set
    End Property

    ''' <summary>
    ''' An out-of-range read reports a column as visible (False), and an out-of-range write is
    ''' ignored.
    ''' </summary>
    Public Property ColHidden(ByVal piCol As Integer) As Boolean
        Get
            If piCol < 0 OrElse piCol > LastCol Then
                Return False
            End If
            Return _Grid.ColHidden(piCol)
        End Get
        Set(ByVal value As Boolean)
            If piCol < 0 OrElse piCol > LastCol Then
                Exit Property
            End If
            _Grid.ColHidden(piCol) = value
        End Set
    End Property

    Public Property ColHidden(ByVal psColName As String) As Boolean
        Get
            Dim piCol As Integer = Me(psColName)
            Return ColHidden(piCol)
        End Get
        Set(ByVal value As Boolean)
            Dim piCol As Integer = Me(psColName)
            ColHidden(piCol) = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other row members, the valid range starts at FixedRows, so header rows can never
    ''' be reported as hidden or hidden through this property.
    ''' </summary>
    Public Property RowHidden(ByVal piRow As Integer) As Boolean
        Get
            If piRow < _Grid.FixedRows OrElse piRow >= _Grid.Rows Then
                Return False
            End If
            Return _Grid.RowHidden(piRow)
        End Get
        Set(ByVal value As Boolean)
            If piRow < _Grid.FixedRows OrElse piRow >= _Grid.Rows Then
                Exit Property
            End If
            _Grid.RowHidden(piRow) = value
        End Set
    End Property

    ''' <summary>
    ''' The getter appends "" so that a column with no data comes back as a String.
    ''' </summary>
    Public Property ColData(ByVal piCol As Integer) As String
        Get
            If piCol < 0 OrElse piCol > LastCol Then
                Return ""
            End If
            Return _Grid.ColData(piCol) & ""
        End Get
        Set(ByVal value As String)
            If piCol < 0 OrElse piCol > LastCol Then
                Exit Property
            End If
            _Grid.ColData(piCol) = value
        End Set
    End Property

    Public Property ColData(ByVal psColName As String) As String
        Get
            Dim piCol As Integer = Me(psColName)
            Return ColData(piCol)
        End Get
        Set(ByVal value As String)
            Dim piCol As Integer = Me(psColName)
            ColData(piCol) = value
        End Set
    End Property

    ''' <summary>
    ''' An out-of-range read returns "" rather than Nothing, so callers get a String in that case
    ''' even though the property is typed Object.
    ''' </summary>
    Public Property RowData(ByVal piRow As Integer) As Object
        Get
            If piRow < 0 OrElse piRow > LastRow Then
                Return ""
            End If
            Return _Grid.RowData(piRow)
        End Get
        Set(ByVal value As Object)
            If piRow < 0 OrElse piRow > LastRow Then
                Exit Property
            End If
            _Grid.RowData(piRow) = value
        End Set
    End Property

    ''' <summary>
    ''' An out-of-range read returns 0, and an out-of-range write is ignored.
    ''' </summary>
    Public Property RowHeight(ByVal piRow As Integer) As Integer
        Get
            If piRow < 0 OrElse piRow > LastRow Then
                Return 0
            End If
            Return _Grid.RowHeight(piRow)
        End Get
        Set(ByVal value As Integer)
            If piRow < 0 OrElse piRow > LastRow Then
                Exit Property
            End If
            _Grid.RowHeight(piRow) = value
        End Set
    End Property

    ''' <summary>
    ''' How a row counts as selected depends on the selection mode. List-box mode asks the grid.
    ''' Free and by-row modes compare with the current Row. By-column and other modes always answer
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsSelectedRow(ByVal piRow As Integer) As Boolean
        Get
            If piRow < 0 OrElse piRow > LastRow Then
                Return False
            End If
            Select Case SelectionMode
                Case SelModeSettings.flexSelectionListBox
                    Return _Grid.IsSelected(piRow)
                Case SelModeSettings.flexSelectionFree
                    If piRow = Row Then
                        Return True
                    Else
                        Return False
                    End If
                Case SelModeSettings.flexSelectionByColumn
                    Return False
                Case SelModeSettings.flexSelectionByRow
                    If piRow = Row Then
                        Return True
                    Else
                        Return False
                    End If
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A column name that does not resolve returns -1 without calling the grid. Otherwise the
    ''' search starts at piRow in that column.
    ''' </summary>
    Public Function FindRow(ByVal psItem As String, ByVal piRow As Integer, ByVal psColName As String) As Integer
        Dim piCol As Integer = Me(psColName)
        If piCol < 0 Then
            Return -1
        End If
        Return _Grid.FindRow(psItem, piRow, piCol)
    End Function

    ''' <summary>
    ''' Index form with no range check. The column and start row go to the grid unchanged.
    ''' </summary>
    Public Function FindRow(ByVal psItem As String, ByVal piRow As Integer, ByVal piCol As Integer) As Integer
        Return _Grid.FindRow(psItem, piRow, piCol)
    End Function

    ''' <summary> 設定或取得大綱欄的顯示和行為 </summary>
    Public Property OutlineBar As OutlineBarSettings
        Get
            Return _Grid.OutlineBar
        End Get
        Set(ByVal value As OutlineBarSettings)
            _Grid.OutlineBar = value
        End Set
    End Property

    Public Property MergeCells As MergeSettings
        Get
            Return _Grid.MergeCells
        End Get
        Set(ByVal value As MergeSettings)
            _Grid.MergeCells = value
        End Set
    End Property

    ''' <summary>
    ''' An index outside 0..LastRow reads as False and writes nothing.
    ''' </summary>
    Public Property IsSubtotal(ByVal piRow As Object) As Boolean
        Get
            If piRow < 0 OrElse piRow > LastRow Then
                Return False
            End If
            Return _Grid.IsSubtotal(piRow)
        End Get
        Set(ByVal value As Boolean)
            If piRow < 0 OrElse piRow > LastRow Then
                Exit Property
            End If
            _Grid.IsSubtotal(piRow) = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only trigger: assigning a level asks the grid to outline to that level. Nothing is
    ''' stored to read back.
    ''' </summary>
    Public WriteOnly Property Outline As Integer
        Set(ByVal value As Integer)
            _Grid.Outline(value)
        End Set
    End Property

    ''' <summary>
    ''' Pass-through with no range check, unlike most row members here.
    ''' </summary>
    Public Property IsCollapsed(ByVal piRow As Integer) As Boolean
        Get
            Return _Grid.IsCollapsed(piRow)
        End Get
        Set(ByVal value As Boolean)
            _Grid.IsCollapsed(piRow) = value
        End Set
    End Property

    Public Property OutlineCol As Integer
        Get
            Return _Grid.OutlineCol
        End Get
        Set(ByVal value As Integer)
            _Grid.OutlineCol = value
        End Set
    End Property

    Public Property EditText As String
        Get
            Return _Grid.EditText
        End Get
        Set(ByVal value As String)
            _Grid.EditText = value
        End Set
    End Property

    Public Property TopRow As Integer
        Get
            Return _Grid.TopRow
        End Get
        Set(ByVal value As Integer)
            _Grid.TopRow = value
        End Set
    End Property

    ''' <summary>
    ''' Removes the column through the column collection. An out-of-range index is ignored.
    ''' </summary>
    Public Sub RemoveCol(ByVal piCol As Integer)
        If piCol < 0 OrElse piCol > LastCol Then
            Exit Sub
        End If
        _Grid.ColumnCollection.Remove(piCol)
    End Sub

    Public ReadOnly Property SelectedRows As Integer
        Get
            Return _Grid.SelectedRows
        End Get
    End Property

    ''' <summary>
    ''' Converts the grid's Boolean with CInt, so a selected row reads as -1 and an unselected one
    ''' as 0, following VB's True-to-Integer rule.
    ''' </summary>
    Public ReadOnly Property IsSelected(ByVal piRow As Integer) As Integer
        Get
            Return CInt(_Grid.IsSelected(piRow))
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the whole layout from the recordset: one column per field named after it, one fixed
    ''' header row, no fixed columns, then one row per record. The recordset is left at EOF.
    ''' </summary>
    Public Sub LoadFG(ByRef pRS As IRecordSetBase)
        If pRS Is Nothing Then Exit Sub
        If _Grid Is Nothing Then Exit Sub
        With pRS
            Cols = pRS.FieldCount
            ' Setting Rows to 1 leaves only the header row before records are appended.
            Rows = 1
            FixedCols = 0
            FixedRows = 1
            For i As Integer = 0 To pRS.FieldCount - 1
                ColumnName(i) = pRS.FieldName(i)
            Next
            While Not pRS.EOF
                AddRow("")
                For i As Integer = 0 To pRS.FieldCount - 1
                    Item(LastRow, i) = pRS.Item(i)
                Next
                pRS.MoveNext()
            End While
        End With
    End Sub

    Public Sub LoadFG(ByVal psSQL As String)
        ' Same rebuild as the IRecordSetBase overload, but the recordset comes from running the
        ' SQL on the shared connection. Nothing happens if the call returns Nothing.
        Dim pRS As FitsRS = FitsDB.goFC.Execute(psSQL, 0)
        If pRS Is Nothing Then Exit Sub
        If _Grid Is Nothing Then Exit Sub
        With pRS
            Cols = pRS.FieldCount
            Rows = 1
            FixedCols = 0
            FixedRows = 1
            For i As Integer = 0 To pRS.FieldCount - 1
                ColumnName(i) = pRS.FieldName(i)
            Next
            While pRS.EOF = False
                AddRow("")
                For i As Integer = 0 To pRS.FieldCount - 1
                    Item(LastRow, i) = pRS(i)
                Next
                pRS.MoveNext()
            End While
        End With
    End Sub

    ''' <summary>
    ''' Empties pData and then stores each column's cell text from the given row under the column
    ''' Name lowercased. Columns with no Name all map to the same empty key.
    ''' </summary>
    Public Sub FillToFD(ByRef pData As FitsData, ByVal piRow As Integer)
        Dim lsField As String
        Dim lsValue As String
        pData.Clear()
        For liCol = 0 To LastCol
            lsField = Me.ColumnName(liCol)
            lsValue = Me.Item(piRow, liCol)
            pData.Item(lsField.ToLower) = lsValue
        Next
    End Sub

    ''' <summary>
    ''' Selects a single column over a row range. The row defaults are FixedRows through the last
    ''' row.
    ''' </summary>
    Public Sub SelectColumn(ByVal piCol As Integer, Optional ByVal piRowB As Integer = -1, Optional ByVal piRowE As Integer = -1)
        If piCol < 0 OrElse piCol > LastCol Then
            Exit Sub
        End If
        Dim I As Integer
        I = _Grid.FixedRows
        ' Only values above 0 override the defaults, so passing 0 for either bound behaves like
        ' passing -1.
        If piRowB > 0 Then
            I = piRowB
        End If
        Dim J As Integer
        J = _Grid.Rows - 1
        If piRowE > 0 Then
            J = piRowE
        End If
        ' The range must span more than one row. For example, FixedRows 1 with Rows 2 gives I = 1
        ' and J = 1, so nothing is selected.
        If J <= I Then
            Exit Sub
        End If
        _Grid.Select(I, piCol, J, piCol)
    End Sub

    ''' <summary>
    ''' Write-only: assigning a setting sorts the grid immediately according to the grid's current
    ''' column selection.
    ''' </summary>
    Public WriteOnly Property [Sort] As SortSettings
        Set(ByVal value As SortSettings)
            _Grid.Sort = value
        End Set
    End Property

    ''' <summary>
    ''' An out-of-range read returns -1, which is not a real outline level. An out-of-range write is
    ''' ignored.
    ''' </summary>
    Public Property RowOutlineLevel(ByVal piRow As Integer) As Integer
        Get
            If piRow < 0 OrElse piRow > LastRow Then
                Return -1
            End If
            Return _Grid.RowOutlineLevel(piRow)
        End Get
        Set(ByVal value As Integer)
            If piRow < 0 OrElse piRow > LastRow Then
                Exit Property
            End If
            _Grid.RowOutlineLevel(piRow) = value
        End Set
    End Property

    Public Property GridLines As GridStyleSettings
        Get
            Return _Grid.GridLines
        End Get
        Set(ByVal value As GridStyleSettings)
            _Grid.GridLines = value
        End Set
    End Property

    Public Property HighLight As HighLightEnum
        Get
            Return _Grid.HighLight
        End Get
        Set(ByVal value As HighLightEnum)
            _Grid.HighLight = value
        End Set
    End Property

    ''' <summary>
    ''' Row indices toggled in multi-select mode. The key is all that matters, and "S" is only a
    ''' placeholder value.
    ''' </summary>
    Private selectedRowDict As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Attached only while MultiSelectMode is on. Clicking a data row toggles it in or out of the
    ''' set and paints it with SelectedColor or back to the grid's BackColor. Clicks on header rows
    ''' are ignored.
    ''' </summary>
    Private Sub Grid_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim liRow = _Grid.Row
        If liRow < _Grid.FixedRows OrElse liRow > LastRow Then
            Exit Sub
        End If
        If selectedRowDict.ContainsKey(liRow) Then
            ' Clearing the current row means a deselected row is not left looking highlighted by
            ' the grid's own cursor.
            _Grid.Row = -1
            selectedRowDict.Remove(liRow)
            SetRowBackColor(liRow, _Grid.BackColor)
        Else
            selectedRowDict.Add(liRow, "S")
            SetRowBackColor(liRow, SelectedColor)
        End If
    End Sub

    ''' <summary>已選取的行數</summary>
    Public ReadOnly Property MultiSelectedRows As Integer
        Get
            ' Counts the toggled rows, not the grid's own selection, so it is 0 whenever
            ' multi-select mode is off.
            Return selectedRowDict.Keys.Count
        End Get
    End Property

    ''' <summary>已選取的行號</summary>
    Public ReadOnly Property MultiSelectedList As List(Of Integer)
        Get
            ' Returns a fresh copy of the keys, so callers can change the list without affecting
            ' the selection set.
            Dim items As New List(Of Integer)
            For Each liRow As Integer In selectedRowDict.Keys
                items.Add(liRow)
            Next
            Return items
        End Get
    End Property

    ''' <summary>選取列的顏色</summary>
    Public Property SelectedColor As Color = Color.Yellow

    ''' <summary>
    ''' The four fields below store the grid's settings from when multi-select mode was turned on,
    ''' so turning it off can restore them.
    ''' </summary>
    Private mMutliSelectMode As Boolean = False
    Private mExplorerBar As ExplorerBarSettings
    Private mSelectionMode As SelModeSettings
    Private mEditable As EditableSettings
    Private mHighLight As HighLightEnum

    ''' <summary>多行選取模式</summary>
    Public Property MultiSelectMode As Boolean
        Get
            Return mMutliSelectMode
        End Get
        Set(ByVal value As Boolean)
            ' Repeating the current value exits early. Without this check the handler would be
            ' attached twice and the saved settings would be overwritten with the overridden ones.
            If value = mMutliSelectMode Then Return
            mMutliSelectMode = value
            'Clear all selected rows
            _Grid.Row = -1
            ' Both switching on and switching off start from an empty selection.
            selectedRowDict.Clear()
            ' While multi-select is on, the explorer bar, editing and highlight are turned off,
            ' and selection is by row, so the only visible marking is the colour painted by
            ' Grid_Click.
            If value Then
                mExplorerBar = _Grid.ExplorerBar
                mSelectionMode = _Grid.SelectionMode
                mEditable = _Grid.Editable
                mHighLight = _Grid.HighLight

                _Grid.ExplorerBar = ExplorerBarSettings.flexExNone
                _Grid.SelectionMode = SelModeSettings.flexSelectionByRow
                _Grid.Editable = EditableSettings.flexEDNone
                _Grid.HighLight = HighLightEnum.Never

                ' The click handler is attached only here and detached in the Else branch, which
                ' keeps exactly one subscription while the mode is on.
                AddHandler _Grid.Click, AddressOf Grid_Click
            Else
                _Grid.ExplorerBar = mExplorerBar
                _Grid.SelectionMode = mSelectionMode
                _Grid.Editable = mEditable
                _Grid.HighLight = mHighLight
                RemoveHandler _Grid.Click, AddressOf Grid_Click
            End If

            ' Repaints every data row with the grid's BackColor, which clears previous selection
            ' colours. It also overwrites any other back colours that were set on data cells.
            For liRow As Integer = _Grid.FixedRows To LastRow
                SetRowBackColor(liRow, _Grid.BackColor)
            Next
        End Set
    End Property
End Class
