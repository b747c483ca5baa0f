' Stand-in for the ComponentOne FlexGrid Classic control (C1.Win.C1FlexGrid.Classic), which no
' registry serves here. It keeps a table of cells with the row, column and outline settings that
' FitsGrid hands to it, reads and writes comma-separated text, and hands Excel workbooks on to NPOI.
' It paints its cells as plain text.
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports NPOI.SS.UserModel

Namespace C1.Win.C1FlexGrid.Classic

    Public Enum CellPropertySettings
        flexcpText = 0
        flexcpBackColor = 6
        flexcpForeColor = 7
    End Enum

    Public Enum SelModeSettings
        flexSelectionFree = 0
        flexSelectionByRow = 1
        flexSelectionByColumn = 2
        flexSelectionListBox = 3
    End Enum

    Public Enum EditableSettings
        flexEDNone = 0
        flexEDKbdMouse = 2
    End Enum

    Public Enum ExplorerBarSettings
        flexExNone = 0
        flexExSort = 1
    End Enum

    Public Enum OutlineBarSettings
        flexOutlineBarNone = 0
        flexOutlineBarComplete = 1
    End Enum

    Public Enum MergeSettings
        flexMergeNever = 0
        flexMergeFree = 1
    End Enum

    Public Enum SortSettings
        flexSortGenericAscending = 1
        flexSortGenericDescending = 2
    End Enum

    Public Enum GridStyleSettings
        flexGridNone = 0
        flexGridFlat = 1
    End Enum

    Friend Class GridCell
        Public Value As Object = ""
        Public BackColor As Color = Color.Empty
        Public ForeColor As Color = Color.Empty
    End Class

    Friend Class GridRow
        Public Cells As New List(Of GridCell)
        Public Hidden As Boolean
        Public Data As Object
        Public Height As Integer = 20
        Public IsSubtotal As Boolean
        Public OutlineLevel As Integer
        Public Collapsed As Boolean
        Public Selected As Boolean
    End Class

    Public Class C1FlexGridClassic
        Inherits Control

        Friend mRows As New List(Of GridRow)
        Private mFixedRows As Integer
        Private mFixedCols As Integer
        Private mRowSel As Integer
        Private mColSel As Integer

        Public ReadOnly Property ColumnCollection As ColumnCollection
        Public Property Row As Integer
        Public Property Col As Integer
        Public Property TopRow As Integer
        Public Property OutlineCol As Integer
        ''' <summary>
        ''' EditText, ExtendLastCol, Editable, ExplorerBar, HighLight, MergeCells, OutlineBar and
        ''' OutlineCol are only stored and never read in this stub. No cell editor opens, header
        ''' clicks don't sort, cells don't merge and no outline buttons are drawn, all of which the
        ''' control does when these are set.
        ''' </summary>
        Public Property EditText As String = ""
        Public Property ExtendLastCol As Boolean
        Public Property SelectionMode As SelModeSettings = SelModeSettings.flexSelectionFree
        Public Property Editable As EditableSettings = EditableSettings.flexEDNone
        Public Property ExplorerBar As ExplorerBarSettings = ExplorerBarSettings.flexExNone
        Public Property HighLight As HighLightEnum = HighLightEnum.Always
        Public Property GridLines As GridStyleSettings = GridStyleSettings.flexGridFlat
        Public Property MergeCells As MergeSettings = MergeSettings.flexMergeNever
        Public Property OutlineBar As OutlineBarSettings = OutlineBarSettings.flexOutlineBarNone

        Public Sub New()
            ColumnCollection = New ColumnCollection(Me)
            DoubleBuffered = True
            BackColor = SystemColors.Window
            Cols = 10
            Rows = 50
            FixedRows = 1
            FixedCols = 1
            Row = 1
            Col = 1
        End Sub

        Public Property Rows As Integer
            Get
                Return mRows.Count
            End Get
            Set(ByVal value As Integer)
                While mRows.Count > value
                    mRows.RemoveAt(mRows.Count - 1)
                End While
                While mRows.Count < value
                    mRows.Add(NewRow())
                End While
                If mFixedRows > value Then mFixedRows = value
                Invalidate()
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return ColumnCollection.Count
            End Get
            Set(ByVal value As Integer)
                ColumnCollection.Resize(value)
                For Each oRow As GridRow In mRows
                    While oRow.Cells.Count > value
                        oRow.Cells.RemoveAt(oRow.Cells.Count - 1)
                    End While
                    While oRow.Cells.Count < value
                        oRow.Cells.Add(New GridCell)
                    End While
                Next
                If mFixedCols > value Then mFixedCols = value
                Invalidate()
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return mFixedRows
            End Get
            Set(ByVal value As Integer)
                If value > Rows Then Rows = value
                mFixedRows = value
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return mFixedCols
            End Get
            Set(ByVal value As Integer)
                If value > Cols Then Cols = value
                mFixedCols = value
            End Set
        End Property

        Private Function NewRow() As GridRow
            Dim oRow As New GridRow
            For i As Integer = 1 To Cols
                oRow.Cells.Add(New GridCell)
            Next
            Return oRow
        End Function

        Default Public Property Item(ByVal piRow As Integer, ByVal piCol As Integer) As Object
            Get
                Return mRows(piRow).Cells(piCol).Value
            End Get
            Set(ByVal value As Object)
                mRows(piRow).Cells(piCol).Value = If(value, "")
                Invalidate()
            End Set
        End Property

        Private Function CellText(ByVal piRow As Integer, ByVal piCol As Integer) As String
            Return Convert.ToString(mRows(piRow).Cells(piCol).Value)
        End Function

        ''' <summary>
        ''' Reading flexcpText gives the range's texts, tabs between cells and a carriage return
        ''' between rows; the colours read from the first cell. Writing sets every cell of the range.
        ''' </summary>
        Public Property Cell(ByVal pSetting As CellPropertySettings, ByVal piRow1 As Integer, ByVal piCol1 As Integer, ByVal piRow2 As Integer, ByVal piCol2 As Integer) As Object
            Get
                Select Case pSetting
                    Case CellPropertySettings.flexcpBackColor
                        Return mRows(piRow1).Cells(piCol1).BackColor
                    Case CellPropertySettings.flexcpForeColor
                        Return mRows(piRow1).Cells(piCol1).ForeColor
                    Case Else
                        ' Over a range, the text comes back joined from every cell here, with tabs
                        ' and carriage returns; the control's Cell reads only the first cell,
                        ' (piRow1, piCol1).
                        Dim oLines As New List(Of String)
                        For r As Integer = Math.Min(piRow1, piRow2) To Math.Max(piRow1, piRow2)
                            Dim oTexts As New List(Of String)
                            For c As Integer = Math.Min(piCol1, piCol2) To Math.Max(piCol1, piCol2)
                                oTexts.Add(CellText(r, c))
                            Next
                            oLines.Add(String.Join(vbTab, oTexts))
                        Next
                        Return String.Join(vbCr, oLines)
                End Select
            End Get
            Set(ByVal value As Object)
                For r As Integer = Math.Min(piRow1, piRow2) To Math.Max(piRow1, piRow2)
                    For c As Integer = Math.Min(piCol1, piCol2) To Math.Max(piCol1, piCol2)
                        Dim oCell As GridCell = mRows(r).Cells(c)
                        Select Case pSetting
                            Case CellPropertySettings.flexcpBackColor
                                oCell.BackColor = CType(value, Color)
                            Case CellPropertySettings.flexcpForeColor
                                oCell.ForeColor = CType(value, Color)
                            Case Else
                                oCell.Value = If(value, "")
                        End Select
                    Next
                Next
                Invalidate()
            End Set
        End Property

        ''' <summary>Sums the cells of the range that hold numbers; other cells are skipped.</summary>
        Public Function Aggregate(ByVal pFunction As AggregateEnum, ByVal piRow1 As Integer, ByVal piCol1 As Integer, ByVal piRow2 As Integer, ByVal piCol2 As Integer) As Double
            ' pFunction is ignored, so the result is always the sum; the control also counts,
            ' averages, and takes the maximum or minimum according to the function given.
            Dim dSum As Double = 0
            For r As Integer = Math.Min(piRow1, piRow2) To Math.Max(piRow1, piRow2)
                For c As Integer = Math.Min(piCol1, piCol2) To Math.Max(piCol1, piCol2)
                    Dim dValue As Double
                    If Double.TryParse(CellText(r, c), dValue) Then dSum += dValue
                Next
            Next
            Return dSum
        End Function

        ''' <summary>The first row from piRow on whose cell in piCol is psText, else -1.</summary>
        Public Function FindRow(ByVal psText As String, ByVal piRow As Integer, ByVal piCol As Integer) As Integer
            For r As Integer = Math.Max(piRow, 0) To Rows - 1
                If CellText(r, piCol) = psText Then Return r
            Next
            Return -1
        End Function

        ''' <summary>Adds a row whose cells are psText split on tabs, at piRow when given, else at the end.</summary>
        Public Sub AddItem(ByVal psText As String, Optional ByVal piRow As Integer = -1)
            Dim oRow As GridRow = NewRow()
            Dim aTexts() As String = (psText & "").Split(CChar(vbTab))
            For c As Integer = 0 To Math.Min(aTexts.Length, Cols) - 1
                oRow.Cells(c).Value = aTexts(c)
            Next
            If piRow < 0 OrElse piRow >= Rows Then
                mRows.Add(oRow)
            Else
                mRows.Insert(piRow, oRow)
            End If
            Invalidate()
        End Sub

        Public Sub RemoveItem(ByVal piRow As Integer)
            mRows.RemoveAt(piRow)
            If mFixedRows > Rows Then mFixedRows = Rows
            Invalidate()
        End Sub

        Public Property RowHidden(ByVal piRow As Integer) As Boolean
            Get
                Return mRows(piRow).Hidden
            End Get
            Set(ByVal value As Boolean)
                mRows(piRow).Hidden = value
                Invalidate()
            End Set
        End Property

        Public Property RowData(ByVal piRow As Integer) As Object
            Get
                Return mRows(piRow).Data
            End Get
            Set(ByVal value As Object)
                mRows(piRow).Data = value
            End Set
        End Property

        Public Property RowHeight(ByVal piRow As Integer) As Integer
            Get
                Return mRows(piRow).Height
            End Get
            Set(ByVal value As Integer)
                mRows(piRow).Height = value
                Invalidate()
            End Set
        End Property

        Public Property ColHidden(ByVal piCol As Integer) As Boolean
            Get
                Return ColumnCollection(piCol).Hidden
            End Get
            Set(ByVal value As Boolean)
                ColumnCollection(piCol).Hidden = value
                Invalidate()
            End Set
        End Property

        Public Property ColData(ByVal piCol As Integer) As Object
            Get
                Return ColumnCollection(piCol).Data
            End Get
            Set(ByVal value As Object)
                ColumnCollection(piCol).Data = value
            End Set
        End Property

        ''' <summary>Widths from the texts of the columns piCol1 to piCol2, fixed rows included.</summary>
        Public Shadows Sub AutoSize(ByVal piCol1 As Integer, ByVal piCol2 As Integer)
            For c As Integer = piCol1 To piCol2
                Dim iWidth As Integer = 0
                For r As Integer = 0 To Rows - 1
                    iWidth = Math.Max(iWidth, TextRenderer.MeasureText(CellText(r, c), Font).Width)
                Next
                ColumnCollection(c).Width = iWidth + 8
            Next
            Invalidate()
        End Sub

        ''' <summary>Makes (piRow1, piCol1) the current cell and selects the range to (piRow2, piCol2).</summary>
        Public Overloads Sub [Select](ByVal piRow1 As Integer, ByVal piCol1 As Integer, ByVal piRow2 As Integer, ByVal piCol2 As Integer)
            Row = piRow1 : Col = piCol1 : mRowSel = piRow2 : mColSel = piCol2
            If SelectionMode = SelModeSettings.flexSelectionListBox Then
                For r As Integer = 0 To Rows - 1
                    mRows(r).Selected = r >= Math.Min(piRow1, piRow2) AndAlso r <= Math.Max(piRow1, piRow2)
                Next
            End If
            Invalidate()
        End Sub

        ''' <summary>In list-box mode, the rows selected; otherwise whether the row is in the selected range.</summary>
        Public ReadOnly Property IsSelected(ByVal piRow As Integer) As Boolean
            Get
                If SelectionMode = SelModeSettings.flexSelectionListBox Then Return mRows(piRow).Selected
                Return Row >= 0 AndAlso piRow >= Math.Min(Row, mRowSel) AndAlso piRow <= Math.Max(Row, mRowSel)
            End Get
        End Property

        Public ReadOnly Property SelectedRows As Integer
            Get
                Return Enumerable.Range(0, Rows).Count(Function(r) IsSelected(r))
            End Get
        End Property

        ''' <summary>Orders the data rows by the text of the current column, numbers by value.</summary>
        Public WriteOnly Property Sort As SortSettings
            Set(ByVal value As SortSettings)
                Dim iCol As Integer = Col
                Dim oData As List(Of GridRow) = mRows.Skip(FixedRows).ToList()
                Dim oComparer As Comparison(Of GridRow) =
                    Function(a, b)
                        Dim sA As String = Convert.ToString(a.Cells(iCol).Value), sB As String = Convert.ToString(b.Cells(iCol).Value)
                        Dim dA, dB As Double
                        If Double.TryParse(sA, dA) AndAlso Double.TryParse(sB, dB) Then Return dA.CompareTo(dB)
                        Return String.Compare(sA, sB, StringComparison.CurrentCultureIgnoreCase)
                    End Function
                Dim oOrder As IComparer(Of GridRow) = Comparer(Of GridRow).Create(oComparer)
                Dim oSorted As IEnumerable(Of GridRow) = If(value = SortSettings.flexSortGenericDescending, oData.OrderByDescending(Function(r) r, oOrder), oData.OrderBy(Function(r) r, oOrder))
                mRows = mRows.Take(FixedRows).Concat(oSorted.ToList()).ToList()
                Invalidate()
            End Set
        End Property

        Public Property IsSubtotal(ByVal piRow As Integer) As Boolean
            Get
                Return mRows(piRow).IsSubtotal
            End Get
            Set(ByVal value As Boolean)
                mRows(piRow).IsSubtotal = value
                ApplyOutline()
            End Set
        End Property

        Public Property RowOutlineLevel(ByVal piRow As Integer) As Integer
            Get
                Return mRows(piRow).OutlineLevel
            End Get
            Set(ByVal value As Integer)
                mRows(piRow).OutlineLevel = value
                ApplyOutline()
            End Set
        End Property

        Public Property IsCollapsed(ByVal piRow As Integer) As Boolean
            Get
                Return mRows(piRow).Collapsed
            End Get
            Set(ByVal value As Boolean)
                mRows(piRow).Collapsed = value
                ApplyOutline()
            End Set
        End Property

        ''' <summary>Collapses the subtotal rows at piLevel and deeper and expands the rest; -1 expands all.</summary>
        Public Sub Outline(ByVal piLevel As Integer)
            For Each oRow As GridRow In mRows
                If oRow.IsSubtotal Then oRow.Collapsed = piLevel >= 0 AndAlso oRow.OutlineLevel >= piLevel
            Next
            ApplyOutline()
        End Sub

        ''' <summary>
        ''' A subtotal row heads the rows below it up to the next subtotal row of its level or a
        ''' higher one; the rows under a collapsed one are hidden.
        ''' </summary>
        Private Sub ApplyOutline()
            Dim oNodes As New Stack(Of GridRow)
            For r As Integer = FixedRows To Rows - 1
                Dim oRow As GridRow = mRows(r)
                If oRow.IsSubtotal Then
                    While oNodes.Count > 0 AndAlso oNodes.Peek().OutlineLevel >= oRow.OutlineLevel
                        oNodes.Pop()
                    End While
                End If
                If oNodes.Count > 0 Then oRow.Hidden = oNodes.Any(Function(n) n.Collapsed)
                If oRow.IsSubtotal Then oNodes.Push(oRow)
            Next
            Invalidate()
        End Sub

        Public Sub SaveGrid(ByVal psFileName As String, ByVal pFormat As FileFormatEnum, ByVal pFlags As FileFlags, ByVal pEncoding As System.Text.Encoding)
            ' pFormat is ignored and only the IncludeFixedCells flag is read, so every file is
            ' written as comma-separated text; the control writes tab-separated text, its own
            ' binary form or a workbook according to the format.
            Using oWriter As New StreamWriter(psFileName, False, pEncoding)
                For Each oLine As List(Of String) In Table(pFlags)
                    oWriter.WriteLine(String.Join(",", oLine.Select(AddressOf CsvField)))
                Next
            End Using
        End Sub

        Public Sub LoadGrid(ByVal psFileName As String, ByVal pFormat As FileFormatEnum, ByVal pFlags As FileFlags, ByVal pEncoding As System.Text.Encoding)
            ' pFormat is ignored here as well, and the file is always parsed as comma-separated
            ' fields with double-quoted text, whatever format the caller names.
            Dim oTable As New List(Of List(Of String))
            Using oParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(psFileName, pEncoding)
                oParser.SetDelimiters(",")
                oParser.HasFieldsEnclosedInQuotes = True
                While Not oParser.EndOfData
                    oTable.Add(oParser.ReadFields().ToList())
                End While
            End Using
            FillTable(oTable, pFlags)
        End Sub

        Public Sub SaveExcel(ByVal psFileName As String, ByVal pFlags As FileFlags)
            SaveExcel(psFileName, "Sheet1", pFlags)
        End Sub

        Public Sub SaveExcel(ByVal psFileName As String, ByVal psSheetName As String, ByVal pFlags As FileFlags)
            Dim oBook As IWorkbook = NewWorkbook(psFileName)
            Dim oSheet As ISheet = oBook.CreateSheet(psSheetName)
            Dim oTable As List(Of List(Of String)) = Table(pFlags)
            For r As Integer = 0 To oTable.Count - 1
                Dim oRow As IRow = oSheet.CreateRow(r)
                For c As Integer = 0 To oTable(r).Count - 1
                    oRow.CreateCell(c).SetCellValue(oTable(r)(c))
                Next
            Next
            Using oStream As New FileStream(psFileName, FileMode.Create, FileAccess.Write)
                oBook.Write(oStream)
            End Using
        End Sub

        Public Sub LoadExcel(ByVal psFileName As String, ByVal pFlags As FileFlags)
            LoadExcel(psFileName, "", pFlags)
        End Sub

        Public Sub LoadExcel(ByVal psFileName As String, ByVal psSheetName As String, ByVal pFlags As FileFlags)
            Dim oBook As IWorkbook
            Using oStream As New FileStream(psFileName, FileMode.Open, FileAccess.Read)
                oBook = WorkbookFactory.Create(oStream)
            End Using
            Dim oSheet As ISheet = If(psSheetName = "", oBook.GetSheetAt(0), oBook.GetSheet(psSheetName))
            If oSheet Is Nothing Then Throw New ArgumentException("No sheet " & psSheetName & " in " & psFileName)
            Dim oFormatter As New DataFormatter
            Dim oTable As New List(Of List(Of String))
            For r As Integer = 0 To oSheet.LastRowNum
                Dim oLine As New List(Of String)
                Dim oRow As IRow = oSheet.GetRow(r)
                If oRow IsNot Nothing Then
                    For c As Integer = 0 To oRow.LastCellNum - 1
                        oLine.Add(oFormatter.FormatCellValue(oRow.GetCell(c)))
                    Next
                End If
                oTable.Add(oLine)
            Next
            FillTable(oTable, pFlags)
        End Sub

        Private Shared Function NewWorkbook(ByVal psFileName As String) As IWorkbook
            If Path.GetExtension(psFileName).Equals(".xlsx", StringComparison.OrdinalIgnoreCase) Then Return New NPOI.XSSF.UserModel.XSSFWorkbook()
            Return New NPOI.HSSF.UserModel.HSSFWorkbook()
        End Function

        ''' <summary>The cell texts, fixed cells included when the flags say so.</summary>
        Private Function Table(ByVal pFlags As FileFlags) As List(Of List(Of String))
            Dim bFixed As Boolean = (pFlags And FileFlags.IncludeFixedCells) <> 0
            Dim oTable As New List(Of List(Of String))
            For r As Integer = If(bFixed, 0, FixedRows) To Rows - 1
                Dim oLine As New List(Of String)
                For c As Integer = If(bFixed, 0, FixedCols) To Cols - 1
                    oLine.Add(CellText(r, c))
                Next
                oTable.Add(oLine)
            Next
            Return oTable
        End Function

        ''' <summary>Fills the grid from a table: the whole grid with the fixed cells, else the data cells.</summary>
        Private Sub FillTable(ByVal pTable As List(Of List(Of String)), ByVal pFlags As FileFlags)
            Dim bFixed As Boolean = (pFlags And FileFlags.IncludeFixedCells) <> 0
            Dim iRow0 As Integer = If(bFixed, 0, FixedRows), iCol0 As Integer = If(bFixed, 0, FixedCols)
            Rows = iRow0 + pTable.Count
            Cols = iCol0 + If(pTable.Count = 0, 0, pTable.Max(Function(l) l.Count))
            For r As Integer = 0 To pTable.Count - 1
                For c As Integer = 0 To pTable(r).Count - 1
                    Item(iRow0 + r, iCol0 + c) = pTable(r)(c)
                Next
            Next
        End Sub

        Private Shared Function CsvField(ByVal psText As String) As String
            If psText.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return psText
            Return """" & psText.Replace("""", """""") & """"
        End Function

        Private Function VisibleRows() As IEnumerable(Of Integer)
            Return Enumerable.Range(0, FixedRows).Concat(Enumerable.Range(Math.Max(TopRow, FixedRows), Math.Max(0, Rows - Math.Max(TopRow, FixedRows)))).Where(Function(r) Not mRows(r).Hidden)
        End Function

        Private Function VisibleCols() As IEnumerable(Of Integer)
            Return Enumerable.Range(0, Cols).Where(Function(c) Not ColumnCollection(c).Hidden)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' Selected cells are painted like any other, without the highlight that the control
            ' draws for the selection. No scroll bar is made, so rows past the bottom edge show
            ' only when code moves TopRow.
            Dim y As Integer = 0
            For Each r As Integer In VisibleRows()
                Dim x As Integer = 0
                For Each c As Integer In VisibleCols()
                    Dim oCell As GridCell = mRows(r).Cells(c)
                    Dim oBounds As New Rectangle(x, y, ColumnCollection(c).Width, mRows(r).Height)
                    Dim bFixed As Boolean = r < FixedRows OrElse c < FixedCols
                    Dim oBack As Color = If(oCell.BackColor.IsEmpty, If(bFixed, SystemColors.Control, BackColor), oCell.BackColor)
                    Using oBrush As New SolidBrush(oBack)
                        e.Graphics.FillRectangle(oBrush, oBounds)
                    End Using
                    Dim oAlign As TextAlignEnum = If(bFixed, ColumnCollection(c).TextAlignFixed, ColumnCollection(c).TextAlign)
                    Dim oFlags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis
                    If oAlign = TextAlignEnum.RightCenter Then oFlags = oFlags Or TextFormatFlags.Right
                    If oAlign = TextAlignEnum.CenterCenter Then oFlags = oFlags Or TextFormatFlags.HorizontalCenter
                    TextRenderer.DrawText(e.Graphics, CellText(r, c), Font, oBounds, If(oCell.ForeColor.IsEmpty, ForeColor, oCell.ForeColor), oFlags)
                    If GridLines <> GridStyleSettings.flexGridNone Then e.Graphics.DrawRectangle(SystemPens.ControlDark, oBounds)
                    x += oBounds.Width
                Next
                y += mRows(r).Height
            Next
        End Sub

        ''' <summary>A press on a cell makes it the current cell, as the Click that follows reads it.</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' A press only changes the current cell. No RowColChange, SelChange or other grid
            ' event is raised, as the control raises them, and there is no keyboard navigation.
            Dim y As Integer = 0
            For Each r As Integer In VisibleRows()
                If e.Y >= y AndAlso e.Y < y + mRows(r).Height Then
                    Dim x As Integer = 0
                    For Each c As Integer In VisibleCols()
                        If e.X >= x AndAlso e.X < x + ColumnCollection(c).Width Then [Select](r, c, r, c)
                        x += ColumnCollection(c).Width
                    Next
                End If
                y += mRows(r).Height
            Next
            MyBase.OnMouseDown(e)
        End Sub
    End Class
End Namespace
