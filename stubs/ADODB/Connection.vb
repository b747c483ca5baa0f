' Stand-in for ADO's Connection (ADODB is COM and can't be had here). It does the work through
' Mono.Data.Sqlite: a Jet connection string (Provider=Microsoft.Jet.OLEDB.4.0;Data Source=FILE)
' opens FILE as an SQLite file, which stands in for the .mdb; a string that names SQLite3 opens its
' Database= or Data Source= file. Any other provider fails to open, as a missing driver does.
Imports System.Globalization
Imports System.Runtime.InteropServices

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Enum CursorLocationEnum
    adUseClient = 3
End Enum

Public Enum ExecuteOptionEnum
    adExecuteNoRecords = 128
End Enum

Public Class Connection
    Private mDb As SqliteConnection
    Private mJet As Boolean

    Public Property ConnectionString As String = ""
    Public Property CursorLocation As CursorLocationEnum
    Public Property ConnectionTimeout As Integer
    Public Property CommandTimeout As Integer

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(JetNow))
    End Sub

    ''' <summary>adModeUnknown: the stand-in sets no access mode.</summary>
    Public ReadOnly Property Mode As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>The provider that the connection string names; ADO's default is MSDASQL.</summary>
    Public ReadOnly Property Provider As String
        Get
            Dim sProvider As String = Nothing
            If Not ParseConnectionString(ConnectionString).TryGetValue("provider", sProvider) Then Return "MSDASQL"
            Return sProvider
        End Get
    End Property

    Public ReadOnly Property State As Integer
        Get
            If mDb Is Nothing Then Return ObjectStateEnum.adStateClosed
            Return ObjectStateEnum.adStateOpen
        End Get
    End Property

    Public Sub Open(Optional ByVal psConnectionString As String = "")
        If psConnectionString <> "" Then ConnectionString = psConnectionString
        Dim oParts As Dictionary(Of String, String) = ParseConnectionString(ConnectionString)
        Dim sFile As String = Nothing
        mJet = Provider.StartsWith("Microsoft.Jet.OLEDB", StringComparison.OrdinalIgnoreCase)
        If mJet Then
            oParts.TryGetValue("data source", sFile)
        ElseIf ConnectionString.IndexOf("SQLite3", StringComparison.OrdinalIgnoreCase) >= 0 Then
            If Not oParts.TryGetValue("database", sFile) Then oParts.TryGetValue("data source", sFile)
        Else
            Throw New COMException("Provider cannot be found. It may not be properly installed: " & Provider)
        End If
        If String.IsNullOrEmpty(sFile) Then Throw New COMException("No database file is named in the connection string.")
        sFile = sFile.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        If mJet AndAlso Not System.IO.File.Exists(sFile) Then Throw New COMException("Could not find file '" & sFile & "'.")
        Dim oDb As New SqliteConnection("Data Source=" & sFile)
        oDb.Open()
        mDb = oDb
    End Sub

    Public Sub Close()
        If mDb Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.")
        mDb.Close()
        mDb = Nothing
    End Sub

    Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
        Return Run(CommandText, Nothing, RecordsAffected)
    End Function

    Public Sub BeginTrans()
        Run("BEGIN TRANSACTION", Nothing, Nothing)
    End Sub

    Public Sub CommitTrans()
        Run("COMMIT TRANSACTION", Nothing, Nothing)
    End Sub

    Public Sub RollbackTrans()
        Run("ROLLBACK TRANSACTION", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs one statement with positional parameters. A statement that gives rows comes back as an
    ''' open Recordset holding them; any other gives a closed one and sets RecordsAffected.
    ''' </summary>
    Friend Function Run(ByVal psSQL As String, ByVal pValues As IEnumerable(Of Object), ByRef pRecordsAffected As Object, Optional ByVal psTable As String = "") As Recordset
        If mDb Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.")
        Dim sSQL As String = psSQL
        ' Jet's @@IDENTITY is the row id that the connection's last INSERT made.
        If mJet Then sSQL = System.Text.RegularExpressions.Regex.Replace(sSQL, "@@IDENTITY", "last_insert_rowid()", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' Jet's #date# and #date time# literals, outside quoted text, become the text kept for a date.
        If mJet Then sSQL = System.Text.RegularExpressions.Regex.Replace(sSQL, "'(?:[^']|'')*'|#([^#']+)#", AddressOf JetDate)
        Dim rs As New Recordset
        Using cmd As New SqliteCommand(sSQL, mDb)
            If pValues IsNot Nothing Then
                For Each oValue As Object In pValues
                    cmd.Parameters.Add(New SqliteParameter With {.Value = ToDbValue(oValue)})
                Next
            End If
            Using reader As SqliteDataReader = cmd.ExecuteReader()
                If reader.FieldCount > 0 Then
                    rs.Load(reader, Me, psTable)
                Else
                    pRecordsAffected = reader.RecordsAffected
                End If
            End Using
        End Using
        Return rs
    End Function

    Friend Shared Function ToDbValue(ByVal pValue As Object) As Object
        If pValue Is Nothing Then Return DBNull.Value
        If TypeOf pValue Is Date Then Return CDate(pValue).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        Return pValue
    End Function

    Private Shared Function JetDate(ByVal pMatch As System.Text.RegularExpressions.Match) As String
        Dim dDate As Date
        If Not pMatch.Groups(1).Success OrElse Not Date.TryParse(pMatch.Groups(1).Value, CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) Then Return pMatch.Value
        Return "'" & ToDbValue(dDate) & "'"
    End Function

    Private Shared Function ParseConnectionString(ByVal psConnectionString As String) As Dictionary(Of String, String)
        Dim oParts As New Dictionary(Of String, String)
        For Each sPart As String In (psConnectionString & "").Split(";"c)
            Dim iEq As Integer = sPart.IndexOf("="c)
            If iEq > 0 Then oParts(sPart.Substring(0, iEq).Trim().ToLowerInvariant()) = sPart.Substring(iEq + 1).Trim()
        Next
        Return oParts
    End Function

    ''' <summary>Jet's now(), the local date and time, as the text that SQLite keeps for a date.</summary>
    <SqliteFunction(Name:="now", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class JetNow
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return ToDbValue(Date.Now)
        End Function
    End Class
End Class
