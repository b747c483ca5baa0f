' Stand-in for the ComponentOne FlexGrid's column collection and the enums of C1.Win.C1FlexGrid that
' FitsGrid names; the control that no registry serves here is C1FlexGridClassic beside this file.
Imports C1.Win.C1FlexGrid.Classic

Namespace C1.Win.C1FlexGrid

    Public Enum TextAlignEnum
        LeftCenter = 1
        CenterCenter = 4
        RightCenter = 7
        GeneralCenter = 10
    End Enum

    Public Enum AggregateEnum
        Sum = 2
    End Enum

    Public Enum FileFormatEnum
        TextComma = 0
    End Enum

    <Flags>
    Public Enum FileFlags
        IncludeFixedCells = 1
    End Enum

    Public Enum HighLightEnum
        Never = 0
        Always = 1
    End Enum

    Public Class Column
        Private ReadOnly mGrid As C1FlexGridClassic

        Public Property Name As String = ""
        Public Property TextAlign As TextAlignEnum = TextAlignEnum.GeneralCenter
        Public Property TextAlignFixed As TextAlignEnum = TextAlignEnum.GeneralCenter
        Public Property Width As Integer = 64
        Friend Hidden As Boolean
        Friend Data As Object

        Friend Sub New(ByVal pGrid As C1FlexGridClassic)
            mGrid = pGrid
        End Sub

        ''' <summary>The text of the column's cell in row 0.</summary>
        Public Property Caption As String
            Get
                If mGrid.Rows = 0 Then Return ""
                Return Convert.ToString(mGrid(0, mGrid.ColumnCollection.mColumns.IndexOf(Me)))
            End Get
            Set(ByVal value As String)
                If mGrid.Rows > 0 Then mGrid(0, mGrid.ColumnCollection.mColumns.IndexOf(Me)) = value
            End Set
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly mGrid As C1FlexGridClassic
        Friend mColumns As New List(Of Column)

        Friend Sub New(ByVal pGrid As C1FlexGridClassic)
            mGrid = pGrid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mColumns.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal piIndex As Integer) As Column
            Get
                Return mColumns(piIndex)
            End Get
        End Property

        ''' <summary>The index of the column of that name in any case, or -1 when no column has it.</summary>
        Public Function IndexOf(ByVal psName As String) As Integer
            Return mColumns.FindIndex(Function(c) String.Equals(c.Name, psName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub Remove(ByVal piIndex As Integer)
            For Each oRow As GridRow In mGrid.mRows
                oRow.Cells.RemoveAt(piIndex)
            Next
            mColumns.RemoveAt(piIndex)
            If mGrid.FixedCols > Count Then mGrid.FixedCols = Count
            mGrid.Invalidate()
        End Sub

        Friend Sub Resize(ByVal piCount As Integer)
            While mColumns.Count > piCount
                mColumns.RemoveAt(mColumns.Count - 1)
            End While
            While mColumns.Count < piCount
                mColumns.Add(New Column(mGrid))
            End While
        End Sub
    End Class
End Namespace
