''' <summary>Folders and databases that the tests make for themselves.</summary>
Public Module TestFiles
    ''' <summary>A new empty folder of its own under the system's temporary folder.</summary>
    Public Function NewFolder() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "hooksend-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>A new, empty Jet database file (an SQLite file on the stand-in) and its connection string.</summary>
    Public Function NewJetDb(Optional ByVal psName As String = "test.mdb") As String
        Dim sFile As String = Path.Combine(NewFolder(), psName)
        File.WriteAllBytes(sFile, {})
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFile & ";Persist Security Info=False"
    End Function
End Module
