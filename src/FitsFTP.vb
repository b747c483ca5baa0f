' Wraps WinINet FTP calls for uploading, listing, downloading, renaming and creating remote
' directories, keeping one session handle and one connection handle in fields. A caller builds the
' object from stored settings or from explicit arguments, calls Open, then uses ChDir and the
' transfer methods on that connection, and finally calls Close. Every transfer method uses
' mhConnection, so Open must have succeeded first. ListFile, GetFile and GetRenameFile close and
' reopen the connection after enumerating, which drops any directory chosen with ChDir. Option
' Compare Text makes the string tests case-insensitive, so "y" matches "Y".
Option Compare Text
Imports ADODB
Public Class FitsFTP

    Public Property RemoteHost As String = ""
    Public Property RemoteUser As String = ""
    Public Property RemotePwd As String = ""
    Public Property PassiveMode As Boolean = False
    ''' <summary>
    ''' Zero means no port was given; Open then connects on 21.
    ''' </summary>
    Public Property RemotePort As Integer = 0
    ''' <summary>
    ''' Holds the text of the latest failure; it is never cleared on success, so read it only after
    ''' a False return.
    ''' </summary>
    Public Property ErrorMesssage As String = ""
    Public Property SendDir As String = ""
    Public Property GetDir As String = ""


    ''' <summary>
    ''' Loads every connection value with GetSetting. An empty FtpPort leaves RemotePort at 0, and a
    ''' non-numeric one makes CInt throw.
    ''' </summary>
    Public Sub New()
        Dim lsPass, lsPort As String
        RemoteHost = GetSetting("BKSendBHQ", "FTP", "FtpHostIP", "")
        RemoteUser = GetSetting("BKSendBHQ", "FTP", "FtpUserName", "")
        RemotePwd = GetSetting("BKSendBHQ", "FTP", "FtpPassword", "")
        SendDir = GetSetting("BKSendBHQ", "FTP", "SendDir", "")
        GetDir = GetSetting("BKSendBHQ", "FTP", "GetDir", "")
        lsPort = GetSetting("BKSendBHQ", "FTP", "FtpPort", "")
        If lsPort <> "" Then
            RemotePort = CInt(lsPort)
        End If
        ' The passive flag comes from a different application and section than the other FTP
        ' settings. Anything other than "Y" means active mode.
        lsPass = GetSetting("BK3", "BKSendBHQ", "chkPassiveMode", "")
        If lsPass = "Y" Then
            PassiveMode = True
        Else
            PassiveMode = False
        End If
    End Sub
    ''' <summary>
    ''' Explicit "Y" or "N" overrides the stored passive setting. Any other value, including the
    ''' default "", falls back to the stored setting.
    ''' </summary>
    Public Sub New(ByVal psHost As String, ByVal psUser As String, ByVal psPwd As String, Optional ByVal psPassiveMode As String = "", Optional ByVal psPort As String = "")
        RemoteHost = psHost
        RemoteUser = psUser
        RemotePwd = psPwd

        If psPassiveMode = "Y" Then
            PassiveMode = True
        ElseIf psPassiveMode = "N" Then
            PassiveMode = False
        Else
            Dim lsPass As String
            lsPass = GetSetting("BK3", "BKSendBHQ", "chkPassiveMode", "")
            If lsPass = "Y" Then
                PassiveMode = True
            Else
                PassiveMode = False
            End If
        End If

        ' The port is taken only when it is non-empty and ValFS reports it positive. Otherwise
        ' RemotePort stays 0.
        If psPort <> "" And ValFS(psPort) > 0 Then
            RemotePort = CInt(psPort)
        End If
    End Sub
    ''' <summary>
    ''' The FTP connection handle returned by InternetConnect. Every remote operation passes it, and
    ''' Close releases it.
    ''' </summary>
    Dim mhConnection As Integer
    ''' <summary>The WinINet session that Open starts and Close ends.</summary>
    Dim mhSession As Integer
    ''' <summary>
    ''' Rejects empty, "." and "..", and any name holding a character invalid in a Windows file
    ''' name, including "\" and "/". This keeps psLocalDir &amp; "\" &amp; name a single file inside
    ''' psLocalDir.
    ''' </summary>
    Private Function IsPlainFileName(ByVal psName As String) As Boolean
        If psName = "" OrElse psName = "." OrElse psName = ".." Then Return False
        Return psName.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0
    End Function
    ''' <summary>
    ''' Opens a WinINet session, checks that host and user are set, then connects. It returns True
    ''' only when both handles are non-zero. Calling it again without Close replaces the handles
    ''' held in the fields.
    ''' </summary>
    Public Function Open() As Boolean
        On Error GoTo ErrHand
        Dim liRet As Long
        Dim lnPort As Integer
        Open = False

        liRet = bmFitsFTP.InternetOpen("WININET", 1, vbNullString, vbNullString, 0)
        ' The session handle is stored before the checks, so Close can still release it when the
        ' host or user is missing.
        mhSession = liRet

        If liRet = 0 Then
            ErrorMesssage = _T("無法開啟連線")
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        If RemoteHost = "" Then
            ErrorMesssage = _T("沒有設定FTP主機")
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        If RemoteUser = "" Then
            ErrorMesssage = _T("沒有設定FTP登入帳號")
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        If RemotePort = 0 Then
            lnPort = 21
        Else
            lnPort = RemotePort
        End If

        ' INTERNET_FLAG_PASSIVE tells the server to open the data port. The call is otherwise
        ' identical to the active-mode one.
        If PassiveMode Then
            mhConnection = bmFitsFTP.InternetConnect(CInt(liRet), RemoteHost, lnPort, RemoteUser, RemotePwd, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, 0)
        Else
            mhConnection = bmFitsFTP.InternetConnect(CInt(liRet), RemoteHost, lnPort, RemoteUser, RemotePwd, INTERNET_SERVICE_FTP, 0, 0)
        End If

        If mhConnection = 0 Then
            ErrorMesssage = _T("無法登入FTP") & ":" & RemoteHost & "/" & RemoteUser
            WriteLog(ErrorMesssage)
            Exit Function
        End If
        Open = True
        Exit Function
ErrHand:
        ErrorSave("FitsFTP.Open")
    End Function
    ''' <summary>
    ''' Releases the connection before the session it belongs to. Errors are ignored, so calling it
    ''' twice or before Open does not raise.
    ''' </summary>
    Public Sub Close()
        On Error Resume Next
        If mhConnection <> 0 Then
            bmFitsFTP.InternetCloseHandle(mhConnection)
        End If
        If mhSession <> 0 Then
            bmFitsFTP.InternetCloseHandle(mhSession)
        End If
    End Sub
    ''' <summary>
    ''' The directory applies only to the current connection, and the reopen done by the listing
    ''' methods resets it.
    ''' </summary>
    Public Function ChDir(ByVal psDir As String) As Boolean
        On Error GoTo ErrHand
        Dim lnRet As Boolean
        ChDir = False
        lnRet = bmFitsFTP.FtpSetCurrentDirectory(mhConnection, psDir)

        If lnRet = False Then
            ErrorMesssage = _T("無法CD到下載目錄") & ":" & psDir
            WriteLog(ErrorMesssage)
            Exit Function
        End If
        ChDir = True
        Exit Function
ErrHand:
        ErrorSave("FitsFTP.ChDir")
    End Function
    ''' <summary>
    ''' Uploads one file and treats it as successful only when the server's last reply contains
    ''' "226". A local file that does not exist is reported without contacting the server.
    ''' </summary>
    Public Function PutFile(ByVal psLocalFile As String, ByVal psRemoteFile As String, Optional ByRef psErrMsg As String = "") As Boolean
        On Error GoTo ErrHand
        Dim lnRet As Integer
        If Not FileExists(psLocalFile) Then
            ErrorMesssage = _T("檔案找不到") & ":" & psLocalFile
            psErrMsg = ErrorMesssage
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        lnRet = bmFitsFTP.FtpPutFile(mhConnection, psLocalFile, psRemoteFile, &H80000002, 0)
        '20200909 如果檢查不到 226 Transfer complete. 表示有問題
        Dim lnErrorCode As Integer = 0
        Dim lsBuf As String = ""
        Dim lnCharacterCount As Integer = 0
        ' The first call reports the reply length in lnCharacterCount. The buffer is then sized to
        ' that length and the second call fills it.
        bmFitsFTP. _
           InternetGetLastResponseInfo( _
              lnErrorCode, _
              lsBuf, _
              lnCharacterCount)
        lsBuf = New String(vbNullChar, lnCharacterCount)
        bmFitsFTP. _
           InternetGetLastResponseInfo( _
              lnErrorCode, _
              lsBuf, _
              lnCharacterCount)
        ' A non-zero FtpPutFile result still counts as failure without "226". For example, a reply
        ' of "550 Permission denied" leaves lnRet at 0.
        If InStr(lsBuf, "226") < 1 Then
            lnRet = 0
        End If
        '20200909
        If lnRet = 0 Then
            ' lnRet is always 0 here, so the message ends in ":0".
            ErrorMesssage = _T("上傳失敗") & ":" & lnRet
            psErrMsg = ErrorMesssage
            WriteLog(ErrorMesssage)
            Exit Function
        End If
        PutFile = True
        Exit Function
ErrHand:
        ErrorSave("FitsFTP.PutFile")
        ErrorMesssage = Err.Description
    End Function
    ''' <summary>
    ''' Appends matching names to pFileList without clearing it, so pFileList must be non-Nothing
    ''' and earlier entries remain.
    ''' </summary>
    Public Function ListFile(ByVal psPattern As String, ByRef pFileList As List(Of String), Optional ByRef psErrMsg As String = "") As Boolean
        On Error GoTo ErrHand
        Dim lnError As Long
        Dim lsMsg As String = ""
        Dim lsError As String = ""
        Dim lsFileName As String
        Dim lnRet, lnNext As Integer
        ListFile = False
        lnRet = 0
        lnNext = 0
        Dim lpFile As New WIN32_FIND_DATA

        lpFile.cFileName = New String(vbNullChar, MAX_PATH)
        lnRet = bmFitsFTP.FtpFindFirstFile(mhConnection, psPattern, lpFile, 0, INTERNET_NO_CALLBACK)
        ' No match is not an error. The method returns True and adds nothing.
        If lnRet = 0 Then
            ListFile = True
            Exit Function
        End If

        lnError = S_OK
        lsFileName = lpFile.cFileName
        ' The name buffer is cleared before each InternetFindNextFile, and the loop ends once a
        ' call leaves the name empty. The return value lnNext is not tested.
        Do While lsFileName <> ""
            pFileList.Add(lsFileName)
            lpFile.cFileName = New String(vbNullChar, MAX_PATH)
            lnNext = bmFitsFTP.InternetFindNextFile(lnRet, lpFile)
            lsFileName = lpFile.cFileName
        Loop
        ListFile = True
        ' Reopening discards the enumeration, so a later FtpFindFirstFile can start on a fresh
        ' connection.
        Close()
        Open()

        Exit Function
ErrHand:
        ErrorProc("ListFile")
    End Function
    ''' <summary>
    ''' Returns FtpCreateDirectory's result directly, without setting ErrorMesssage or logging.
    ''' </summary>
    Public Function MKDir(ByVal psDirName As String) As Boolean
        On Error GoTo ErrHand
        Dim lsMsg, lsError As String
        MKDir = False
        lsMsg = ""
        lsError = ""
        MKDir = bmFitsFTP.FtpCreateDirectory(mhConnection, psDirName)
        Exit Function
ErrHand:
        ErrorSave("FitsFTP.MKDir")
    End Function
    Public Function ReNameFile(ByVal psFileName As String, ByVal psNewName As String) As Boolean
        On Error GoTo ErrHand
        Dim lsMsg, lsError As String
        ReNameFile = False
        lsMsg = ""
        lsError = ""
        ReNameFile = bmFitsFTP.FtpRenameFile(mhConnection, psFileName, psNewName)
        Exit Function
ErrHand:
        ErrorSave("FitsFTP.ReNameFile")
    End Function

    ''' <summary>
    ''' A pattern without "*" or "?" downloads that one name. Otherwise each matching plain name is
    ''' downloaded into psLocalDir and its local path is optionally collected.
    ''' </summary>
    Public Function GetFile(ByVal psLocalDir As String, ByVal psPattern As String, Optional ByRef pFileList As List(Of String) = Nothing, Optional ByRef psErrMsg As String = "") As Boolean
        On Error GoTo ErrHand
        Dim lnSeek As Integer
        Dim lnError As Long
        Dim lsPath As String
        Dim lsError, lsFileName As String
        Dim lnRet As Integer
        Dim lvRet As Boolean
        GetFile = False
        lnSeek = 0

        ' The single-file branch neither validates the name nor fills pFileList. The False passed
        ' to FtpGetFile lets an existing local file be overwritten.
        If InStr(psPattern, "*") < 1 And InStr(psPattern, "?") < 1 Then
            lsFileName = psPattern
            lsPath = psLocalDir & "\" & lsFileName
            lnRet = bmFitsFTP.FtpGetFile(mhConnection, lsFileName, lsPath, False, 128, &H80000002, 0)
            GetFile = (lnRet <> 0)
            Exit Function
        End If

        Dim lpFile As New WIN32_FIND_DATA

        lpFile.cFileName = New String(vbNullChar, MAX_PATH)
        lnSeek = bmFitsFTP.FtpFindFirstFile(mhConnection, psPattern, lpFile, 0, INTERNET_NO_CALLBACK)
        If lnSeek = 0 Then
            ErrorMesssage = _T("沒有下載檔案") & ".."
            psErrMsg = ErrorMesssage
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        lnError = S_OK
        lsError = ""
        lsFileName = lpFile.cFileName
        Do While lsFileName <> ""
            ' Names that fail IsPlainFileName are skipped silently, but enumeration continues.
            If IsPlainFileName(lsFileName) Then
                lsPath = psLocalDir & "\" & lsFileName
                ' The path is recorded before the download and whatever its outcome. The method
                ' returns True even if individual downloads fail.
                If pFileList Is Nothing Then
                Else
                    pFileList.Add(lsPath)
                End If
                lnRet = bmFitsFTP.FtpGetFile(mhConnection, lsFileName, lsPath, False, 128, &H80000002, 0)
            End If
            lpFile.cFileName = New String(vbNullChar, MAX_PATH)
            lvRet = bmFitsFTP.InternetFindNextFile(lnSeek, lpFile)
            lsFileName = lpFile.cFileName
        Loop

        ' Reopening ends the enumeration but loses the working directory.
        Close()
        Open()
        GetFile = True

        Exit Function
ErrHand:
        ErrorSave("FitsFTP.GetFile:" & psPattern)
        ErrorMesssage = Err.Description
    End Function

    ''' <summary>
    ''' Works like GetFile's wildcard path, but after each successful download the remote file is
    ''' renamed to GetFileNameNoExt of its name plus ".OK". This way the same pattern does not pick
    ''' it up again. Only downloaded files are added to pFileList.
    ''' </summary>
    Public Function GetRenameFile(ByVal psLocalDir As String, ByVal psPattern As String, Optional ByRef pFileList As List(Of String) = Nothing, Optional ByRef psErrMsg As String = "") As Boolean
        On Error GoTo ErrHand
        Dim lvRet As Boolean
        Dim lnSeek As Integer
        Dim lnError As Long
        Dim lsPath As String
        Dim lsError, lsFileName As String
        Dim lnRet As Integer
        Dim lvNext As Boolean
        GetRenameFile = False
        lnSeek = 0

        If InStr(psPattern, "*") < 1 And InStr(psPattern, "?") < 1 Then
            lsFileName = psPattern
            lsPath = psLocalDir & "\" & lsFileName
            lnRet = bmFitsFTP.FtpGetFile(mhConnection, lsFileName, lsPath, False, 128, &H80000002, 0)
            GetRenameFile = (lnRet <> 0)
            Exit Function
        End If
        Debug.Print(psPattern)
        Dim lpFile As New WIN32_FIND_DATA

        lpFile.cFileName = New String(vbNullChar, MAX_PATH)
        lnSeek = bmFitsFTP.FtpFindFirstFile(mhConnection, psPattern, lpFile, 0, INTERNET_NO_CALLBACK)
        If lnSeek = 0 Then
            ErrorMesssage = _T("沒有下載檔案") & ".."
            psErrMsg = ErrorMesssage
            WriteLog(ErrorMesssage)
            Exit Function
        End If

        lnError = S_OK

        lsError = ""
        lsFileName = lpFile.cFileName
        Do While lsFileName <> ""
            Dim lsNewName As String = lsFileName
            ' An unusable name is logged and skipped, and no rename is attempted.
            If Not IsPlainFileName(lsFileName) Then
                ErrorMesssage = _T("無法下載檔案") & lsFileName
                WriteLog(ErrorMesssage)
            Else
            lsPath = psLocalDir & "\" & lsFileName
            lvRet = bmFitsFTP.FtpGetFile(mhConnection, lsFileName, lsPath, False, 128, &H80000002, 0)
            lsFileName = lsNewName
            If Not lvRet Then
                ErrorMesssage = _T("無法下載檔案") & lsFileName
                WriteLog(ErrorMesssage)
            Else
                If pFileList Is Nothing Then
                Else
                    pFileList.Add(lsPath)
                End If
                Dim lsOkName As String = GetFileNameNoExt(lsNewName) & ".OK"
                lvRet = bmFitsFTP.FtpRenameFile(mhConnection, lsNewName, lsOkName)
                lsNewName = lsFileName
                ' A failed rename is assumed to collide with an existing ".OK" file. That file is
                ' deleted and the rename is tried once more, with its result ignored.
                If Not lvRet Then
                    ErrorMesssage = _T("檔案Rename失敗重試:") & lsNewName
                    WriteLog(ErrorMesssage)
                    lsOkName = GetFileNameNoExt(lsNewName) & ".OK"
                    bmFitsFTP.FtpDeleteFile(mhConnection, lsOkName)
                    lsOkName = GetFileNameNoExt(lsNewName) & ".OK"
                    bmFitsFTP.FtpRenameFile(mhConnection, lsNewName, lsOkName)
                End If
            End If
            End If

            lpFile.cFileName = New String(vbNullChar, MAX_PATH)
            lvNext = bmFitsFTP.InternetFindNextFile(lnSeek, lpFile)
            lsFileName = lpFile.cFileName
        Loop

        ' Only unexpected errors reach ErrHand. Per-file download and rename failures are logged
        ' and still return True.
        Close()
        Open()
        GetRenameFile = True
        Exit Function
ErrHand:
        ErrorSave("FitsFTP.GetRenameFile:" & psPattern)
        ErrorMesssage = Err.Description
    End Function
End Class
