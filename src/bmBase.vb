Option Compare Text
Imports System.IO

''' <summary>
''' The shared helpers and globals that the other files call: the INI file, text and date
''' formatting, logging and error logging, and the encoding of stored passwords.
''' </summary>
Public Module bmBase
    Public gCalendar As String = "yyyy/MM/dd"
    Public gUserID As String = ""
    Public gGrpID As String = ""
    Public gUserPwd As String = ""
    Public gINIFile As String = App.Path & "\HookSend.ini"
    Public gIDMENUCNTSTR As String = ""
    Public gIDMENUTitle As String = ""
    Public gGetDate As String = ""
    Public gQuotDateChar As String = ""
    Public gWorkDir As String = CurDir()
    Private ReadOnly mLogLock As New Object

    ''' <summary>A key of section PARAM in gINIFile.</summary>
    Public Function getIni(ByVal psKey As String) As String
        Return getIni(gINIFile, "PARAM", psKey)
    End Function

    Public Function getIni(ByVal psSection As String, ByVal psKey As String) As String
        Return getIni(gINIFile, psSection, psKey)
    End Function

    ''' <summary>The value of key psKey in [psSection] of the INI file, or "" when there is none.</summary>
    Public Function getIni(ByVal psFile As String, ByVal psSection As String, ByVal psKey As String) As String
        If Not FileExists(psFile) Then Return ""
        Dim sSection As String = ""
        For Each sLine As String In File.ReadAllLines(psFile, System.Text.Encoding.Default)
            sLine = sLine.Trim
            If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                sSection = sLine.Substring(1, sLine.Length - 2).Trim
            ElseIf sSection = psSection AndAlso sLine.IndexOf("=") > 0 AndAlso Not sLine.StartsWith(";") Then
                Dim iEq As Integer = sLine.IndexOf("=")
                If sLine.Substring(0, iEq).Trim = psKey Then Return sLine.Substring(iEq + 1).Trim
            End If
        Next
        Return ""
    End Function

    Public Function DirExists(ByVal psDir As String) As Boolean
        Return Directory.Exists(psDir)
    End Function

    Public Function FileExists(ByVal psFile As String) As Boolean
        Return File.Exists(psFile)
    End Function

    Public Function FormatFS(ByVal pValue As Object, ByVal psFormat As String) As String
        Return Format(pValue, psFormat)
    End Function

    ''' <summary>Val of a value's text; Nothing and DBNull give 0.</summary>
    Public Function ValFS(ByVal pValue As Object) As Double
        Return Val(pValue & "")
    End Function

    Public Function LeftFS(ByVal psText As Object, ByVal piLength As Integer) As String
        Return Left(psText & "", piLength)
    End Function

    Public Function RightFS(ByVal psText As Object, ByVal piLength As Integer) As String
        Return Right(psText & "", piLength)
    End Function

    Public Function CVDate(ByVal pValue As Object) As Date
        Return CDate(pValue)
    End Function

    Public Function IsDate(ByVal pValue As Object) As Boolean
        Return Information.IsDate(pValue)
    End Function

    ''' <summary>A date as text, in gCalendar when no format is given.</summary>
    Public Function DateDisp(ByVal pDate As Object, Optional ByVal psFormat As String = "") As String
        If psFormat = "" Then psFormat = gCalendar
        Return Format(CVDate(pDate), psFormat)
    End Function

    ''' <summary>A value as an SQL string literal, its quotes doubled.</summary>
    Public Function QuotStr(ByVal pValue As Object) As String
        Return "'" & Replace(pValue & "", "'", "''") & "'"
    End Function

    ''' <summary>The text without the double or single quotes around it.</summary>
    Public Function UnQuot(ByVal psText As Object) As String
        Dim sText As String = (psText & "").Trim
        If sText.Length >= 2 AndAlso (sText.StartsWith("""") AndAlso sText.EndsWith("""") OrElse sText.StartsWith("'") AndAlso sText.EndsWith("'")) Then
            Return sText.Substring(1, sText.Length - 2)
        End If
        Return sText
    End Function

    ''' <summary>The values of a line of text, split at the commas that stand outside single-quoted text.</summary>
    Public Function SplitQuoted(ByVal psLine As String) As String()
        Return System.Text.RegularExpressions.Regex.Split(psLine, ",(?=(?:[^']*'[^']*')*[^']*$)")
    End Function

    Public Function GetFileNameNoExt(ByVal psFileName As String) As String
        Return System.IO.Path.GetFileNameWithoutExtension(psFileName.Replace("\", "/"))
    End Function

    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>Appends a timed line to psFile, or to the program's own log.</summary>
    Public Sub WriteLog(ByVal psMsg As String, Optional ByVal psFile As String = "")
        If psFile = "" Then psFile = App.Path & "\" & My.Application.Info.AssemblyName & ".log"
        SyncLock mLogLock
            Try
                File.AppendAllText(psFile, Format(Now, gCalendar & " HH:mm:ss") & " " & psMsg & vbCrLf, System.Text.Encoding.Default)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    Public Sub WriteErr(ByVal pEx As Exception, ByVal psWhere As String, Optional ByVal psMsg As String = "")
        WriteLog("Error " & psWhere & ":" & pEx.Message & " " & psMsg)
    End Sub

    ''' <summary>Logs the error at hand (Err) and shows no box.</summary>
    Public Sub ErrorSave(ByVal psWhere As String, Optional ByVal psMsg As String = "")
        WriteLog("Error " & psWhere & ":" & Err.Number & " " & Err.Description & " " & psMsg)
    End Sub

    Public Sub ErrorProc(ByVal psWhere As String)
        ErrorSave(psWhere)
    End Sub

    Public Sub CCenterForm(ByVal pForm As Form)
        Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        pForm.Left = oArea.Left + (oArea.Width - pForm.Width) \ 2
        pForm.Top = oArea.Top + (oArea.Height - pForm.Height) \ 2
    End Sub

    ''' <summary>Translation hook: there is no translation table, so the text comes back as it is.</summary>
    Public Function _T(ByVal psText As String, Optional ByVal psDefault As String = "") As String
        Return psText
    End Function

    ''' <summary>
    ''' The encoding of stored passwords: each printable character c becomes (k - c) mod 95 in the
    ''' printable range, k taken from the key, so that the same call decodes what it encoded.
    ''' </summary>
    Public Function Encrypt(ByVal psText As String, ByVal psKey As String) As String
        Dim sbText As New System.Text.StringBuilder(psText & "")
        For i As Integer = 0 To sbText.Length - 1
            Dim iChar As Integer = AscW(sbText(i)) - 32
            If iChar >= 0 AndAlso iChar < 95 AndAlso psKey <> "" Then
                Dim iKey As Integer = AscW(psKey(i Mod psKey.Length))
                sbText(i) = ChrW(32 + ((iKey - iChar) Mod 95 + 95) Mod 95)
            End If
        Next
        Return sbText.ToString
    End Function

    ''' <summary>A user's password as ID_User keeps it.</summary>
    Public Function IDCryptB(ByVal pvPwd As Object) As String
        Return Encrypt(pvPwd & "", "ID_KIT")
    End Function

    ''' <summary>Whether a debugger runs the program.</summary>
    Public Function CheckIDE() As Boolean
        Return Debugger.IsAttached
    End Function
End Module
