' Stand-in for ADO's Recordset, Fields and Field (ADODB is COM and can't be had here). A Recordset
' holds the rows that its statement gave. Opened on one table, it takes AddNew, Field.Value = v and
' Update, which it writes back as an INSERT or an UPDATE with parameters.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Public Enum CursorTypeEnum
    adOpenDynamic = 2
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockReadOnly = 1
    adLockPessimistic = 2
End Enum

Public Enum DataTypeEnum
    adSmallInt = 2
    adInteger = 3
    adSingle = 4
    adDouble = 5
    adCurrency = 6
    adDate = 7
    adBSTR = 8
    adDecimal = 14
    adTinyInt = 16
    adUnsignedTinyInt = 17
    adUnsignedSmallInt = 18
    adUnsignedInt = 19
    adBigInt = 20
    adUnsignedBigInt = 21
    adFileTime = 64
    adChar = 129
    adWChar = 130
    adNumeric = 131
    adDBDate = 133
    adDBTime = 134
    adDBTimeStamp = 135
    adVarNumeric = 139
    adVarChar = 200
    adLongVarChar = 201
    adVarWChar = 202
    adLongVarWChar = 203
End Enum

Public Class Recordset
    Private Const RowIdColumn As String = "__rowid__"
    Friend mNames As New List(Of String)
    Friend mTypes As New List(Of DataTypeEnum)
    Private mRows As New List(Of Object())
    Private mRowIds As New List(Of Object)
    Private mPos As Integer
    Private mOpen As Boolean
    Private mCnt As Connection
    Private mTable As String = ""
    Private mEdit As Object()
    Private mChanged As New List(Of Integer)
    Private mAdding As Boolean

    Public Property CursorLocation As CursorLocationEnum

    ''' <summary>
    ''' CursorType, LockType and Options are ignored here, so with adLockReadOnly a field can still
    ''' be set and Update still writes; ADO refuses to update a read-only Recordset.
    ''' </summary>
    Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object, Optional ByVal CursorType As CursorTypeEnum = -1, Optional ByVal LockType As LockTypeEnum = -1, Optional ByVal Options As Integer = -1)
        Dim cnt As Connection = DirectCast(ActiveConnection, Connection)
        Dim sSQL As String = CStr(Source)
        ' A query on one table also reads each row's rowid, so that Update can write the row back.
        Dim m As Match = Regex.Match(sSQL, "^\s*select\s+(?!distinct\b|top\b)(.+?\s+from\s+([A-Za-z_]\w*)(\s+where\s.*)?)\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim rs As Recordset
        If m.Success Then
            rs = cnt.Run("SELECT rowid AS " & RowIdColumn & ", " & m.Groups(1).Value, Nothing, Nothing, m.Groups(2).Value)
        Else
            rs = cnt.Run(sSQL, Nothing, Nothing)
        End If
        ' A statement that gives no rows, such as an UPDATE, has already run when this throws;
        ' ADO's Open runs such a statement and leaves the Recordset closed.
        If Not rs.mOpen Then Throw New COMException("The statement gave no rows to open.")
        mNames = rs.mNames : mTypes = rs.mTypes : mRows = rs.mRows : mRowIds = rs.mRowIds
        mCnt = cnt : mTable = rs.mTable : mPos = 0 : mOpen = True
    End Sub

    Friend Sub Load(ByVal reader As SqliteDataReader, ByVal cnt As Connection, ByVal psTable As String)
        Dim iFirst As Integer = If(psTable <> "", 1, 0)
        For i As Integer = iFirst To reader.FieldCount - 1
            mNames.Add(reader.GetName(i))
            mTypes.Add(TypeOfDeclared(reader.GetDataTypeName(i)))
        Next
        While reader.Read()
            Dim oRow(mNames.Count - 1) As Object
            For i As Integer = 0 To oRow.Length - 1
                oRow(i) = ReadValue(reader, i + iFirst, mTypes(i))
            Next
            mRows.Add(oRow)
            If iFirst = 1 Then mRowIds.Add(reader.GetValue(0))
        End While
        ' A column with no declared type (an expression) takes the type of its first value.
        For i As Integer = 0 To mTypes.Count - 1
            If reader.GetDataTypeName(i + iFirst) = "" AndAlso mRows.Count > 0 Then mTypes(i) = TypeOfValue(mRows(0)(i))
        Next
        mCnt = cnt : mTable = psTable : mOpen = True
    End Sub

    Private Shared Function ReadValue(ByVal reader As SqliteDataReader, ByVal i As Integer, ByVal pType As DataTypeEnum) As Object
        If reader.IsDBNull(i) Then Return DBNull.Value
        Dim oValue As Object
        Try
            oValue = reader.GetValue(i)
        Catch ex As FormatException
            ' A date kept in a form the provider does not parse comes back as its text.
            oValue = reader.GetString(i)
        End Try
        Dim dValue As Date
        If pType = DataTypeEnum.adDate AndAlso TypeOf oValue Is String AndAlso Date.TryParse(CStr(oValue), CultureInfo.InvariantCulture, DateTimeStyles.None, dValue) Then
            Return dValue
        End If
        Return oValue
    End Function

    Private Shared Function TypeOfDeclared(ByVal psType As String) As DataTypeEnum
        Dim sType As String = psType.ToUpperInvariant()
        If sType.Contains("DATE") OrElse sType.Contains("TIME") Then Return DataTypeEnum.adDate
        If sType.Contains("INT") Then Return DataTypeEnum.adInteger
        If sType.Contains("REAL") OrElse sType.Contains("FLOA") OrElse sType.Contains("DOUB") Then Return DataTypeEnum.adDouble
        If sType.Contains("CURRENCY") OrElse sType.Contains("MONEY") Then Return DataTypeEnum.adCurrency
        If sType.Contains("DEC") OrElse sType.Contains("NUM") Then Return DataTypeEnum.adNumeric
        Return DataTypeEnum.adVarWChar
    End Function

    Private Shared Function TypeOfValue(ByVal pValue As Object) As DataTypeEnum
        If TypeOf pValue Is Long OrElse TypeOf pValue Is Integer Then Return DataTypeEnum.adInteger
        If TypeOf pValue Is Double Then Return DataTypeEnum.adDouble
        If TypeOf pValue Is Decimal Then Return DataTypeEnum.adNumeric
        If TypeOf pValue Is Date Then Return DataTypeEnum.adDate
        Return DataTypeEnum.adVarWChar
    End Function

    Public ReadOnly Property EOF As Boolean
        Get
            CheckOpen()
            Return mPos >= mRows.Count
        End Get
    End Property

    Public ReadOnly Property BOF As Boolean
        Get
            CheckOpen()
            Return mPos < 0 OrElse mRows.Count = 0
        End Get
    End Property

    Public Sub MoveNext()
        ' A pending AddNew or field edit is neither saved nor dropped by a move in this stub, so
        ' GetValue keeps returning the edited values on the new row; ADO calls Update itself when
        ' the cursor leaves the record.
        If EOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
        mPos += 1
    End Sub

    Public Sub MovePrevious()
        If BOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
        mPos -= 1
    End Sub

    ''' <summary>
    ''' On an empty Recordset, MoveFirst and MoveLast succeed here and leave both BOF and EOF true;
    ''' ADO raises the BOF/EOF error instead.
    ''' </summary>
    Public Sub MoveFirst()
        CheckOpen()
        mPos = 0
    End Sub

    Public Sub MoveLast()
        CheckOpen()
        mPos = Math.Max(mRows.Count - 1, 0)
    End Sub

    Public ReadOnly Property Fields As Fields
        Get
            Return New Fields(Me)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            Return Fields(Index)
        End Get
    End Property

    Public Sub AddNew()
        CheckOpen()
        Dim oRow(mNames.Count - 1) As Object
        For i As Integer = 0 To oRow.Length - 1
            oRow(i) = DBNull.Value
        Next
        mEdit = oRow : mChanged.Clear() : mAdding = True
    End Sub

    Public Sub Update()
        CheckOpen()
        If mEdit Is Nothing Then Return
        If mTable = "" Then Throw New COMException("The Recordset is not open on one table and can't be updated.")
        Dim oValues As New List(Of Object)
        For Each i As Integer In mChanged
            oValues.Add(mEdit(i))
        Next
        Dim sColumns As String = String.Join(", ", mChanged.Select(Function(i) "[" & mNames(i) & "]"))
        If mAdding Then
            Dim sMarks As String = String.Join(", ", mChanged.Select(Function(i) "?"))
            mCnt.Run("INSERT INTO " & mTable & " (" & sColumns & ") VALUES (" & sMarks & ")", oValues, Nothing)
            mRows.Add(mEdit)
            mRowIds.Add(mCnt.Execute("SELECT last_insert_rowid()").Fields(0).Value)
            mPos = mRows.Count - 1
        ElseIf mChanged.Count > 0 Then
            oValues.Add(mRowIds(mPos))
            mCnt.Run("UPDATE " & mTable & " SET " & String.Join(", ", mChanged.Select(Function(i) "[" & mNames(i) & "] = ?")) & " WHERE rowid = ?", oValues, Nothing)
            mRows(mPos) = mEdit
        End If
        mEdit = Nothing : mChanged.Clear() : mAdding = False
    End Sub

    Public Sub CancelUpdate()
        CheckOpen()
        mEdit = Nothing : mChanged.Clear() : mAdding = False
    End Sub

    Public Sub Close()
        CheckOpen()
        mOpen = False
        mRows.Clear()
    End Sub

    Private Sub CheckOpen()
        If Not mOpen Then Throw New COMException("Operation is not allowed when the object is closed.")
    End Sub

    Friend Function GetValue(ByVal piIndex As Integer) As Object
        If mEdit IsNot Nothing Then Return mEdit(piIndex)
        If EOF OrElse BOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
        Return mRows(mPos)(piIndex)
    End Function

    Friend Sub SetValue(ByVal piIndex As Integer, ByVal pValue As Object)
        If mEdit Is Nothing Then
            If EOF OrElse BOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
            mEdit = CType(mRows(mPos).Clone(), Object())
        End If
        mEdit(piIndex) = Connection.ToDbValue(pValue)
        If Not mChanged.Contains(piIndex) Then mChanged.Add(piIndex)
    End Sub

    Friend ReadOnly Property FieldCount As Integer
        Get
            If Not mOpen Then Return 0
            Return mNames.Count
        End Get
    End Property
End Class

Public Class Fields
    Private ReadOnly mRS As Recordset

    Friend Sub New(ByVal rs As Recordset)
        mRS = rs
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mRS.FieldCount
        End Get
    End Property

    ''' <summary>A field by its index, or by its name in any case.</summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            Dim iIndex As Integer = -1
            If TypeOf Index Is String Then
                iIndex = mRS.mNames.FindIndex(Function(s) String.Equals(s, CStr(Index), StringComparison.OrdinalIgnoreCase))
            Else
                iIndex = CInt(Index)
            End If
            If iIndex < 0 OrElse iIndex >= Count Then Throw New COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            Return New Field(mRS, iIndex)
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly mRS As Recordset
    Private ReadOnly mIndex As Integer

    Friend Sub New(ByVal rs As Recordset, ByVal piIndex As Integer)
        mRS = rs
        mIndex = piIndex
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return mRS.mNames(mIndex)
        End Get
    End Property

    Public ReadOnly Property Type As DataTypeEnum
        Get
            Return mRS.mTypes(mIndex)
        End Get
    End Property

    Public Property Value As Object
        Get
            Return mRS.GetValue(mIndex)
        End Get
        Set(ByVal value As Object)
            mRS.SetValue(mIndex, value)
        End Set
    End Property
End Class
