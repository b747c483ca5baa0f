''' <summary>The program's database connection, which FitsGrid.LoadSQL and LoadFG run on; a caller sets it.</summary>
Public Module FitsDB
    Public goFC As FitsConnection
End Module
