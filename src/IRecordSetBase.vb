''' <summary>
''' Declares the types that a record-set reader is built on. FitsDataType gives a field's kind and
''' DBType lists five database kinds. IRecordSetBase is a cursor that moves first, last, next and
''' back, and reads the current record's fields as strings by index or by name; it also gives the
''' field count, the field names, their types and their positions.
''' </summary>
Public Enum FitsDataType
    DateTime
    Numeric
    Text
    Unknown
End Enum

Public Enum DBType
    MSSQL
    SQLite
    Oracle
    Postgres
    Access
End Enum

''' <summary>A record set read field by field; FitsRS implements it. Its default property is a field's value, as FitsRS's is.</summary>
Public Interface IRecordSetBase
    ReadOnly Property FieldName(ByVal piIndex As Integer) As String
    ReadOnly Property FieldCount As Integer
    ''' <summary>
    ''' Item is overloaded, so a caller's rs(0) and rs("NAME") both give the current record's value
    ''' as text.
    ''' </summary>
    Default ReadOnly Property Item(ByVal piIndex As Integer) As String
    Default ReadOnly Property Item(ByVal psFieldName As String) As String
    ReadOnly Property DataType(ByVal piIndex As Integer) As FitsDataType
    ReadOnly Property IndexOf(ByVal psFieldName As String) As Integer
    ReadOnly Property IsNull As Boolean
    ReadOnly Property EOF As Boolean
    ReadOnly Property BOF As Boolean
    Function MoveNext() As Boolean
    Function MoveLast() As Boolean
    Function MoveFirst() As Boolean
    Function MovePrevious() As Boolean
    Function WriteToFile(ByVal psFileName As String,
                         Optional ByVal psTableName As String = "",
                         Optional ByVal pbAppend As Boolean = False,
                         Optional ByVal pbQuot As Boolean = True,
                         Optional ByVal psSeparator As String = ",") As Boolean
End Interface
