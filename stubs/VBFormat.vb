''' <summary>
''' Stand-in for Visual Basic's Format where Mono's fails: given text, Mono's Format returns the
''' style itself ("yyyy/MM/dd" for "2026/01/05"). Text that reads as a number or a date is formatted
''' as one, other text comes back as it is; every other value goes on to Strings.Format.
''' </summary>
Friend Module VBFormat
    Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
        If TypeOf Expression Is String AndAlso Style <> "" Then
            If IsNumeric(Expression) Then Return Strings.Format(CDbl(Expression), Style)
            If Information.IsDate(Expression) Then Return Strings.Format(CDate(Expression), Style)
            Return CStr(Expression)
        End If
        Return Strings.Format(Expression, Style)
    End Function
End Module
