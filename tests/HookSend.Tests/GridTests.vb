Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Public Class GridTests
    ''' <summary>The control as a form hosts it: a press at a point, then the click that follows.</summary>
    Private Class ClickableGrid
        Inherits C1FlexGridClassic
        ''' <summary>
        ''' Raises the press, the release and then the click with the left button and a click count
        ''' of one, so a handler that reacts to any of the three sees them in the order a real mouse
        ''' gives.
        ''' </summary>
        Public Sub ClickAt(ByVal x As Integer, ByVal y As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
            OnClick(EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A grid of one fixed row and one fixed column, captions No, Amount and Name, and three data rows.</summary>
    Private Shared Function NewGrid(Optional ByVal pControl As C1FlexGridClassic = Nothing) As FitsGrid
        ' Wraps the control that the caller passes in, or a new one when there is none, so the
        ' multi-select test can click a ClickableGrid and still work through FitsGrid.
        Dim grid As New FitsGrid(If(pControl, New C1FlexGridClassic))
        ' The ^ and > prefixes set centre and right alignment and are not kept in the captions;
        ' Name has no prefix and reads back as left-aligned.
        grid.FormatString = "^No|>Amount|Name"
        grid.ColNames = "no|amt|name"
        ' Leaves only the fixed caption row, so the three AddRow calls fill rows 1 to 3 in order,
        ' one tab-separated field per column.
        grid.Rows = 1
        grid.AddRow("1" & vbTab & "10" & vbTab & "Cat")
        grid.AddRow("2" & vbTab & "2.5" & vbTab & "Dog")
        grid.AddRow("3" & vbTab & "7" & vbTab & "Ant")
        Return grid
    End Function

    ''' <summary>
    ''' Item gets two rows; row B has Qty 0 and a null Made, so the loads below also go through a
    ''' zero and an empty value; the same connection is returned so the call can be nested.
    ''' </summary>
    Private Shared Function ItemTable(ByVal cn As FitsConnection) As FitsConnection
        cn.Execute("create table Item (Code varchar(10), Qty integer, Price double, Made datetime)")
        cn.Execute("insert into Item values ('A', 1, 2.5, '2026-01-05')")
        cn.Execute("insert into Item values ('B', 0, 3, null)")
        Return cn
    End Function

    <Fact>
    Public Sub LayoutNamesAlignsSizesAndEditsRowsAndColumns()
        Dim grid As FitsGrid = NewGrid()
        ' The alignment prefixes do not come back in FormatString.
        Assert.Equal("No|Amount|Name", grid.FormatString)
        Assert.Equal(TextAlignEnum.CenterCenter, grid.ColAlign(0))
        Assert.Equal(TextAlignEnum.RightCenter, grid.ColAlign("amt"))
        Assert.Equal(TextAlignEnum.LeftCenter, grid.ColAlign("Name"))
        Assert.Equal("no|amt|name", grid.ColNames)
        ' Name lookup ignores case, so "AMT" finds column 1; an unknown name gives -1.
        Assert.Equal(1, grid.ColumnIndex("AMT"))
        Assert.Equal(-1, grid.ColumnIndex("none"))
        Assert.Equal("amt", grid.ColumnName(1))
        Assert.Equal("Dog", grid.Item(2, "name"))
        ' Writes to an unknown column or to a row past the end are expected to do nothing, and the
        ' matching reads give an empty string.
        grid.Item(2, "none") = "x"
        grid.Item(9, 0) = "x"
        Assert.Equal("", grid.Item(9, 0))
        Assert.Equal("", grid.Item(1, "none"))
        ' GetRowString joins the row's cells with tabs; the tabs are swapped for bars only to make
        ' the expected text readable.
        Assert.Equal("2|2.5|Dog", grid.GetRowString(2).Replace(vbTab, "|"))
        grid.Item(2, "name") = "Doe"
        Assert.Equal("Doe", grid.Item(2, 2))

        grid.FixedColAlign("name") = TextAlignEnum.RightCenter
        Assert.Equal(TextAlignEnum.RightCenter, grid.FixedColAlign(2))
        ' Column 9 does not exist; the fixed-column alignment then reads CenterCenter and the
        ' ordinary alignment reads GeneralCenter.
        Assert.Equal(TextAlignEnum.CenterCenter, grid.FixedColAlign(9))
        Assert.Equal(TextAlignEnum.GeneralCenter, grid.ColAlign(9))
        grid.ColWidth("name") = 120
        Assert.Equal(120, grid.ColWidth(2))
        ' An unknown column name gives a width of -1.
        Assert.Equal(-1, grid.ColWidth("none"))
        grid.Item(1, "name") = "A rather long name for a cat"
        ' The long text put into row 1 must make AutoSize widen the Name column beyond the number
        ' column.
        grid.AutoSize()
        Assert.True(grid.ColWidth(2) > grid.ColWidth(0))
        grid.ColHidden("amt") = True
        Assert.True(grid.ColHidden(1))
        ' Hiding the fixed caption row has no effect, while a data row such as row 2 can be
        ' hidden.
        grid.RowHidden(0) = True
        Assert.False(grid.RowHidden(0))
        grid.RowHidden(2) = True
        Assert.True(grid.RowHidden(2))
        ' ColData and RowData keep any value; a row past the end reads back as an empty string.
        grid.ColData("no") = "key"
        Assert.Equal("key", grid.ColData(0))
        grid.RowData(3) = 42
        Assert.Equal(42, grid.RowData(3))
        Assert.Equal("", grid.RowData(9))
        grid.RowHeight(1) = 30
        Assert.Equal(30, grid.RowHeight(1))

        ' Inserting at row 1 moves the three data rows down, so there are 5 rows in all; removing
        ' row 1 restores the old order, and removing row 99 is ignored.
        grid.InsertRow("0" & vbTab & "1" & vbTab & "Eel", 1)
        Assert.Equal("Eel", grid.Item(1, "name"))
        Assert.Equal(5, grid.Rows)
        grid.RemoveRow(1)
        grid.RemoveRow(99)
        Assert.Equal("1", grid.Item(1, 0))
        ' Dropping column 1 leaves two columns, and the Name column moves from index 2 to index 1.
        grid.RemoveCol(1)
        Assert.Equal(2, grid.Cols)
        Assert.Equal(1, grid.ColumnIndex("name"))
        ' The < prefix marks left alignment and is not kept in the caption.
        grid.FormatString = "<Left|Plain"
        Assert.Equal("Left|Plain", grid.FormatString)
        Assert.Equal(TextAlignEnum.LeftCenter, grid.ColAlign(0))
    End Sub

    <Fact>
    Public Sub RecordSetsSqlAndRowsLoadIntoTheGrid()
        Dim cn As FitsConnection = ItemTable(New FitsConnection(NewJetDb()))
        Dim grid As New FitsGrid
        grid.FormatString = "Code|Qty|Price|Made"
        ' Three rows means the caption row plus the two records; the column names take the field
        ' names. The trailing bar is added by the test, so only the first three cells are
        ' compared.
        grid.LoadRecordSet(cn.Execute("select * from Item order by Code"))
        Assert.Equal(3, grid.Rows)
        Assert.Equal("Code|Qty|Price|Made", grid.ColNames)
        Assert.Equal("A|1|2.5|", String.Join("|", {grid.Item(1, 0), grid.Item(1, 1), grid.Item(1, 2)}) & "|")

        ' With only two fields, values go in by position: Qty goes to column 0 and Code to column
        ' 1. Only the first two column names change; Price and Made keep their old names.
        grid.LoadRecordSet(CType(cn.Execute("select Qty, Code from Item order by Code"), IRecordSetBase))
        Assert.Equal("Qty|Code|Price|Made 1|A", grid.ColNames & " " & grid.Item(1, 0) & "|" & grid.Item(1, 1))
        grid.ColNames = "price|code"
        ' With True, each field goes to the column whose name matches, ignoring case: Price goes
        ' to column 0 and Code to column 1. Made has no matching column and is dropped.
        grid.LoadRecordSet(CType(cn.Execute("select Code, Made, Price from Item order by Code"), IRecordSetBase), True)
        Assert.Equal("2.5|A", grid.Item(1, 0) & "|" & grid.Item(1, 1))
        Assert.Equal("3|B", grid.Item(2, 0) & "|" & grid.Item(2, 1))
        grid.ColNames = "code|qty|price|made"
        ' A recordset from the underlying connection is accepted as well; the fields are again
        ' placed by name.
        grid.LoadRecordSet(cn.Connection.Execute("select Code, Qty from Item where Code = 'B'"), True)
        Assert.Equal("B|0", grid.Item(1, "code") & "|" & grid.Item(1, "qty"))

        ' Row -1 appends a new row after row 1, so the record lands in row 2, with its fields
        ' matched to columns by name.
        grid.LoadRowByRecordSet(cn.Execute("select Made, Code from Item where Code = 'A'"), -1, True)
        Assert.Equal("A", grid.Item(2, "code"))
        grid.LoadRowByRecordSet(CType(cn.Execute("select Code, Qty, Price, Made from Item where Code = 'A'"), IRecordSetBase), 1)
        ' Loading by position fills all four columns, and the date comes back written with slashes
        ' in year, month, day order.
        Assert.Equal("A|1|2.5|2026/01/05", grid.GetRowString(1).Replace(vbTab, "|"))
        Dim fd As New FitsData
        ' FillToFD copies row 1 into the FitsData under the lower-case column names, with the date
        ' in the same text form.
        grid.FillToFD(fd, 1)
        Assert.Equal("2026/01/05", fd("made"))

        ' LoadSQL takes only the SQL text and runs it on this shared connection.
        FitsDB.goFC = cn
        grid.LoadSQL("select Code, Price from Item order by Code desc")
        ' Only the first two column names take the field names; columns 3 and 4 keep the names
        ' they had before.
        Assert.Equal("Code|Price|price|made", grid.ColNames)
        Assert.Equal("B|3", grid.Item(1, 0) & "|" & grid.Item(1, 1))
        ' LoadFG reshapes the grid to the query: one column per field and no fixed column.
        grid.LoadFG("select Code, Made from Item order by Code")
        Assert.Equal(2, grid.Cols)
        Assert.Equal(0, grid.FixedCols)
        Assert.Equal("A|2026/01/05", grid.GetRowString(1).Replace(vbTab, "|"))
        grid.LoadFG(CType(cn.Execute("select Qty from Item order by Code"), IRecordSetBase))
        Assert.Equal("Qty", grid.ColumnName(0))
        Assert.Equal("0", grid.Item(2, 0))
    End Sub

    <Fact>
    Public Sub GridRoundTripsThroughCsvAndExcelFiles()
        Dim grid As FitsGrid = NewGrid()
        ' The comma makes the CSV writer and reader deal with a separator inside a value.
        grid.Item(3, "name") = "Ant, the small"
        Dim sDir As String = NewFolder()
        Assert.True(grid.SaveToCSV(Path.Combine(sDir, "g.csv")))
        For Each sFile As String In {"g.xls", "g.xlsx"}
            ' The .xls file is saved with an empty sheet name and the .xlsx file under Pets; each
            ' load below uses the same name.
            Assert.True(grid.SaveToExcel(Path.Combine(sDir, sFile), If(sFile = "g.xls", "", "Pets")))
        Next
        For Each sFile As String In {"g.csv", "g.xls", "g.xlsx"}
            Dim other As New FitsGrid
            ' With no fixed columns on the loading grid, the caption row and the number column of
            ' the saved grid come back as ordinary cells, which gives 4 rows and 3 columns.
            other.FixedCols = 0
            Dim bLoaded As Boolean = If(sFile = "g.csv", other.LoadGrid(Path.Combine(sDir, sFile)), other.LoadExcel(Path.Combine(sDir, sFile), If(sFile = "g.xlsx", "Pets", "")))
            Assert.True(bLoaded, sFile)
            Assert.Equal(4, other.Rows)
            Assert.Equal(3, other.Cols)
            Assert.Equal("No|Amount|Name", other.GetRowString(0).Replace(vbTab, "|"))
            Assert.Equal("3|7|Ant, the small", other.GetRowString(3).Replace(vbTab, "|"))
        Next
        ' A missing file, or an empty path to save to, gives False rather than an exception.
        Assert.False(grid.LoadGrid(Path.Combine(sDir, "none.csv")))
        Assert.False(grid.LoadExcel(Path.Combine(sDir, "none.xls")))
        Assert.False(grid.SaveToCSV(""))
    End Sub

    <Fact>
    Public Sub ColoursSumsAndSearchCoverTheirRanges()
        Dim grid As FitsGrid = NewGrid()
        ' A row colour reaches the data cells of row 2 but not the fixed number cell in column 0.
        grid.SetRowBackColor(2, Color.Red)
        Assert.Equal(Color.Red, grid.Grid.Cell(CellPropertySettings.flexcpBackColor, 2, 1, 2, 1))
        Assert.NotEqual(Color.Red, grid.Grid.Cell(CellPropertySettings.flexcpBackColor, 2, 0, 2, 0))
        ' A column colour reaches the data rows but not caption row 0.
        grid.SetColBackColor("amt", Color.Blue)
        Assert.Equal(Color.Blue, grid.Grid.Cell(CellPropertySettings.flexcpBackColor, 3, 1, 3, 1))
        Assert.NotEqual(Color.Blue, grid.Grid.Cell(CellPropertySettings.flexcpBackColor, 0, 1, 0, 1))
        grid.SetRowForeColor(1, Color.Green)
        Assert.Equal(Color.Green, grid.Grid.Cell(CellPropertySettings.flexcpForeColor, 1, 2, 1, 2))
        ' With the row range 2 to 3, row 1 keeps the green it was given before.
        grid.SetColForeColor(Color.Gray, "name", 2, 3)
        Assert.Equal(Color.Gray, grid.Grid.Cell(CellPropertySettings.flexcpForeColor, 3, 2, 3, 2))
        Assert.Equal(Color.Green, grid.Grid.Cell(CellPropertySettings.flexcpForeColor, 1, 2, 1, 2))

        ' The Amount column sums to 10 + 2.5 + 7 = 19.5, and rows 2 to 3 sum to 2.5 + 7 = 9.5.
        Assert.Equal(19.5D, grid.SumColumn("amt"))
        Assert.Equal(9.5D, grid.SumColumn(1, 2, 3))
        ' Counted from column 0, row 2 gives 2 + 2.5 = 4.5 and the text "Dog" adds nothing; by
        ' default the fixed column is skipped, which leaves 2.5.
        Assert.Equal(4.5, grid.SumRow(2, 0))
        Assert.Equal(2.5, grid.SumRow(2))
        ' The search starts at the given row, so "Cat" in row 1 is not found from row 2; an
        ' unknown column name gives -1.
        Assert.Equal(3, grid.FindRow("Ant", 1, "name"))
        Assert.Equal(-1, grid.FindRow("Ant", 1, "none"))
        Assert.Equal(-1, grid.FindRow("Cat", 2, 2))
    End Sub

    <Fact>
    Public Sub ClickedRowsToggleInMultiSelectModeAndTheSettingsComeBack()
        Dim control As New ClickableGrid
        Dim grid As FitsGrid = NewGrid(control)
        ' These four settings are set before multi-select is turned on, so the test can check that
        ' they come back afterwards.
        grid.SelectionMode = SelModeSettings.flexSelectionListBox
        grid.Editable = EditableSettings.flexEDKbdMouse
        grid.ExplorerBar = ExplorerBarSettings.flexExSort
        grid.HighLight = HighLightEnum.Always
        grid.MultiSelectMode = True
        ' Multi-select forces whole-row selection and turns off editing.
        Assert.Equal(SelModeSettings.flexSelectionByRow, grid.SelectionMode)
        Assert.Equal(EditableSettings.flexEDNone, grid.Editable)
        ' Rows are 20 high: row 2 spans y 40 to 59, and row 0 is the fixed caption row.
        control.ClickAt(100, 45)
        ' y 65 falls in row 3, which spans y 60 to 79.
        control.ClickAt(100, 65)
        ' The order of the list is not fixed, so it is sorted before the comparison.
        Assert.Equal({2, 3}, grid.MultiSelectedList.OrderBy(Function(i) i).ToArray())
        Assert.Equal(Color.Yellow, control.Cell(CellPropertySettings.flexcpBackColor, 2, 1, 2, 1))
        ' Clicking row 2 again deselects it and gives it back the control's BackColor; y 5 is on
        ' the caption row and changes nothing.
        control.ClickAt(100, 45)
        control.ClickAt(100, 5)
        Assert.Equal({3}, grid.MultiSelectedList.ToArray())
        Assert.Equal(1, grid.MultiSelectedRows)
        Assert.Equal(control.BackColor, control.Cell(CellPropertySettings.flexcpBackColor, 2, 1, 2, 1))
        ' Leaving multi-select clears the selection and restores the four saved settings.
        grid.MultiSelectMode = False
        Assert.Equal(0, grid.MultiSelectedRows)
        Assert.Equal(SelModeSettings.flexSelectionListBox, grid.SelectionMode)
        Assert.Equal(EditableSettings.flexEDKbdMouse, grid.Editable)
        Assert.Equal(ExplorerBarSettings.flexExSort, grid.ExplorerBar)
        Assert.Equal(HighLightEnum.Always, grid.HighLight)

        grid.SelectColumn(1)
        Assert.Equal(3, grid.SelectedRows)
        Assert.True(grid.IsSelectedRow(2))
        ' IsSelected gives -1, the Visual Basic True, for a selected row and 0 for any other.
        Assert.Equal(-1, grid.IsSelected(2))
        Assert.Equal(0, grid.IsSelected(0))
        grid.SelectionMode = SelModeSettings.flexSelectionByRow
        ' In by-row mode the test expects row 2 but not row 3 to count as selected after this
        ' call; in by-column mode row 2 no longer counts.
        grid.SelectColumn(2, 2, 3)
        Assert.True(grid.IsSelectedRow(2))
        Assert.False(grid.IsSelectedRow(3))
        grid.SelectionMode = SelModeSettings.flexSelectionByColumn
        Assert.False(grid.IsSelectedRow(2))
    End Sub

    <Fact>
    Public Sub OutlineCollapsesSubtotalsAndSortOrdersRows()
        Dim grid As FitsGrid = NewGrid()
        ' The doubled tab leaves the Amount cell empty, so group rows carry only a key and a
        ' caption.
        grid.InsertRow("A" & vbTab & vbTab & "Group A", 1)
        grid.InsertRow("B" & vbTab & vbTab & "Group B", 3)
        ' Rows: 1 Group A, 2 Cat, 3 Group B, 4 Dog, 5 Ant.
        grid.OutlineCol = 2
        grid.OutlineBar = OutlineBarSettings.flexOutlineBarComplete
        For Each iRow As Integer In {1, 3}
            ' Each group row becomes a level-0 subtotal, and the data rows under it become its
            ' children.
            grid.IsSubtotal(iRow) = True
            grid.RowOutlineLevel(iRow) = 0
        Next
        Assert.True(grid.IsSubtotal(3))
        Assert.False(grid.IsSubtotal(2))
        ' A row past the end has an outline level of -1.
        Assert.Equal(-1, grid.RowOutlineLevel(99))
        ' Collapsing to level 0 keeps the two group rows visible and hides every data row.
        grid.Outline = 0
        Assert.True(grid.IsCollapsed(1))
        Assert.True(grid.RowHidden(2) AndAlso grid.RowHidden(4) AndAlso grid.RowHidden(5))
        Assert.False(grid.RowHidden(3))
        ' Expanding group B shows its rows again, while group A stays collapsed.
        grid.IsCollapsed(3) = False
        Assert.True(grid.RowHidden(2))
        Assert.False(grid.RowHidden(4))
        ' Outline -1 expands every level.
        grid.Outline = -1
        Assert.False(grid.RowHidden(2))

        Dim plain As FitsGrid = NewGrid()
        plain.Col = 2
        ' Sort acts on the current column; here it is a text sort on the names.
        plain.Sort = SortSettings.flexSortGenericAscending
        Assert.Equal("Ant|Cat|Dog", String.Join("|", {plain.Item(1, 2), plain.Item(2, 2), plain.Item(3, 2)}))
        plain.Col = 1
        ' Descending on Amount gives 10, 7, 2.5, so the values are compared as numbers; as text
        ' the order would be 7, 2.5, 10.
        plain.Sort = SortSettings.flexSortGenericDescending
        Assert.Equal("10|7|2.5", String.Join("|", {plain.Item(1, 1), plain.Item(2, 1), plain.Item(3, 1)}))

        plain.MergeCells = MergeSettings.flexMergeFree
        plain.GridLines = GridStyleSettings.flexGridNone
        plain.ExtendLastCol = True
        plain.EditText = "typed"
        plain.TopRow = 2
        plain.Tag = "t"
        ' Each plain property reads back what was set, and the outline grid still has its column
        ' and bar after the collapse and expand.
        Assert.Equal("flexMergeFree|flexGridNone|True|typed|2|t|2|flexOutlineBarComplete",
                     String.Join("|", {plain.MergeCells.ToString(), plain.GridLines.ToString(), plain.ExtendLastCol.ToString(), plain.EditText, plain.TopRow.ToString(), plain.Tag.ToString(), grid.OutlineCol.ToString(), grid.OutlineBar.ToString()}))
    End Sub
End Class
