''' <summary>One record's values by field name, as FitsGrid.FillToFD fills it.</summary>
Public Class FitsData
    Inherits Dictionary(Of String, String)
End Class
