Option Compare Text
Imports System.IO
Imports System.Net

''' <summary>
''' Stand-in for WinINet's FTP calls (wininet.dll, which can't be had here), with WinINet's names and
''' argument order, doing the work over System.Net.FtpWebRequest. Handles are non-zero integers; 0
''' or False means failure. Each connection keeps its current directory for the calls after
''' FtpSetCurrentDirectory.
''' </summary>
Public Module bmFitsFTP
    Public Const INTERNET_SERVICE_FTP As Integer = 1
    Public Const INTERNET_FLAG_PASSIVE As Integer = &H8000000
    Public Const INTERNET_NO_CALLBACK As Integer = 0
    Public Const MAX_PATH As Integer = 260
    Public Const S_OK As Integer = 0

    ''' <summary>
    ''' Only the name is carried, while WinINet's WIN32_FIND_DATA also gives attributes, sizes and
    ''' times.
    ''' </summary>
    Public Structure WIN32_FIND_DATA
        Public cFileName As String
    End Structure

    Private Class FtpSession
        Public Host As String
        Public Port As Integer
        Public Credentials As NetworkCredential
        Public Passive As Boolean
        Public Dir As String = ""
    End Class

    Private ReadOnly mHandles As New Dictionary(Of Integer, Object)
    Private mNextHandle As Integer = 0
    <ThreadStatic> Private mLastResponse As String

    Private Function NewHandle(ByVal pObject As Object) As Integer
        SyncLock mHandles
            mNextHandle += 1
            mHandles(mNextHandle) = pObject
            Return mNextHandle
        End SyncLock
    End Function

    Private Function Session(ByVal hConnect As Integer) As FtpSession
        SyncLock mHandles
            If Not mHandles.ContainsKey(hConnect) Then Return Nothing
            Return TryCast(mHandles(hConnect), FtpSession)
        End SyncLock
    End Function

    ''' <summary>A path below the session's current directory; one that starts with / is taken as it is.</summary>
    Private Function Combine(ByVal pSession As FtpSession, ByVal psName As String) As String
        Dim sPath As String = psName.Replace("\", "/")
        If Not sPath.StartsWith("/") Then sPath = pSession.Dir.TrimEnd("/"c) & "/" & sPath
        Dim oParts As New List(Of String)
        For Each sPart As String In sPath.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            If sPart = ".." Then
                If oParts.Count > 0 Then oParts.RemoveAt(oParts.Count - 1)
            ElseIf sPart <> "." Then
                oParts.Add(sPart)
            End If
        Next
        Return String.Join("/", oParts)
    End Function

    Private Function AsDir(ByVal psDir As String) As String
        Return If(psDir = "", "", psDir & "/")
    End Function

    ''' <summary>Sends one request, each name in the path escaped so that it reaches the server as it is; the server's reply is kept for InternetGetLastResponseInfo.</summary>
    Private Function Request(ByVal pSession As FtpSession, ByVal psPath As String, ByVal psMethod As String, Optional ByVal psRenameTo As String = "", Optional ByVal pUpload As Stream = Nothing, Optional ByVal pDownload As Stream = Nothing) As String
        Dim oRequest As FtpWebRequest = CType(WebRequest.Create(New Uri("ftp://" & pSession.Host & ":" & pSession.Port & "/" & String.Join("/", psPath.Split("/"c).Select(AddressOf Uri.EscapeDataString)))), FtpWebRequest)
        oRequest.Method = psMethod
        oRequest.Credentials = pSession.Credentials
        oRequest.UsePassive = pSession.Passive
        oRequest.UseBinary = True
        ' Every request opens a new connection and logs in again, unlike WinINet, where a connect
        ' handle keeps one control connection; with UseBinary set, every transfer is binary.
        oRequest.KeepAlive = False
        oRequest.Timeout = 20000
        If psRenameTo <> "" Then oRequest.RenameTo = psRenameTo
        Try
            If pUpload IsNot Nothing Then
                Using oStream As Stream = oRequest.GetRequestStream()
                    pUpload.CopyTo(oStream)
                End Using
            End If
            Using oResponse As FtpWebResponse = CType(oRequest.GetResponse(), FtpWebResponse)
                Dim sText As String = ""
                Using oStream As Stream = oResponse.GetResponseStream()
                    If pDownload IsNot Nothing Then
                        oStream.CopyTo(pDownload)
                    Else
                        sText = New StreamReader(oStream).ReadToEnd()
                    End If
                End Using
                mLastResponse = oResponse.StatusDescription
                Return sText
            End Using
        Catch ex As WebException When TypeOf ex.Response Is FtpWebResponse
            mLastResponse = CType(ex.Response, FtpWebResponse).StatusDescription
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A failure here sets no last-error code, whereas WinINet's failing calls leave one for
    ''' GetLastError.
    ''' </summary>
    Private Function Attempt(ByVal pAction As Action) As Boolean
        Try
            pAction()
            Return True
        Catch ex As Exception When TypeOf ex Is WebException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            If Not TypeOf ex Is WebException Then mLastResponse = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Access type, proxy names and flags are ignored, though WinINet's InternetOpen applies them.
    ''' </summary>
    Public Function InternetOpen(ByVal psAgent As String, ByVal plAccessType As Integer, ByVal psProxyName As String, ByVal psProxyBypass As String, ByVal plFlags As Integer) As Integer
        Return NewHandle(psAgent)
    End Function

    ''' <summary>Logs in to the host and port with the user and password; 0 when the server refuses.</summary>
    Public Function InternetConnect(ByVal hInternet As Integer, ByVal psServerName As String, ByVal piServerPort As Integer, ByVal psUserName As String, ByVal psPassword As String, ByVal plService As Integer, ByVal plFlags As Integer, ByVal plContext As Integer) As Integer
        ' hInternet, the service and the context go unchecked, so any parent handle, even 0,
        ' yields an FTP session.
        Dim oSession As New FtpSession With {.Host = psServerName, .Port = piServerPort, .Credentials = New NetworkCredential(psUserName, psPassword), .Passive = (plFlags And INTERNET_FLAG_PASSIVE) <> 0}
        If Not Attempt(Sub() Request(oSession, "", WebRequestMethods.Ftp.PrintWorkingDirectory)) Then Return 0
        Return NewHandle(oSession)
    End Function

    Public Function InternetCloseHandle(ByVal hInternet As Integer) As Boolean
        SyncLock mHandles
            Return mHandles.Remove(hInternet)
        End SyncLock
    End Function

    Public Function FtpSetCurrentDirectory(ByVal hConnect As Integer, ByVal psDirectory As String) As Boolean
        Dim oSession As FtpSession = Session(hConnect)
        If oSession Is Nothing Then Return False
        Dim sDir As String = Combine(oSession, psDirectory)
        If Not Attempt(Sub() Request(oSession, AsDir(sDir), WebRequestMethods.Ftp.ListDirectory)) Then Return False
        ' The directory is kept only in the session after a listing test; no CWD reaches the
        ' server, as it would from WinINet.
        oSession.Dir = sDir
        Return True
    End Function

    Public Function FtpCreateDirectory(ByVal hConnect As Integer, ByVal psDirectory As String) As Boolean
        Dim oSession As FtpSession = Session(hConnect)
        Return oSession IsNot Nothing AndAlso Attempt(Sub() Request(oSession, Combine(oSession, psDirectory), WebRequestMethods.Ftp.MakeDirectory))
    End Function

    ''' <summary>
    ''' plFlags is ignored, so an ASCII transfer type is still sent in binary.
    ''' </summary>
    Public Function FtpPutFile(ByVal hConnect As Integer, ByVal psLocalFile As String, ByVal psNewRemoteFile As String, ByVal plFlags As Integer, ByVal plContext As Integer) As Boolean
        Dim oSession As FtpSession = Session(hConnect)
        If oSession Is Nothing Then Return False
        Return Attempt(Sub()
                       Using oFile As New FileStream(psLocalFile, FileMode.Open, FileAccess.Read)
                           Request(oSession, Combine(oSession, psNewRemoteFile), WebRequestMethods.Ftp.UploadFile, , oFile)
                       End Using
                   End Sub)
    End Function

    ''' <summary>Fetches a file; an existing local file is overwritten unless pbFailIfExists.</summary>
    Public Function FtpGetFile(ByVal hConnect As Integer, ByVal psRemoteFile As String, ByVal psNewFile As String, ByVal pbFailIfExists As Boolean, ByVal plFlagsAndAttributes As Integer, ByVal plFlags As Integer, ByVal plContext As Integer) As Boolean
        ' The flags are ignored as in FtpPutFile, and the whole remote file is held in memory
        ' before it is written.
        Dim oSession As FtpSession = Session(hConnect)
        If oSession Is Nothing OrElse (pbFailIfExists AndAlso File.Exists(psNewFile)) Then Return False
        Dim oData As New MemoryStream
        If Not Attempt(Sub() Request(oSession, Combine(oSession, psRemoteFile), WebRequestMethods.Ftp.DownloadFile, , , oData)) Then Return False
        Return Attempt(Sub() File.WriteAllBytes(psNewFile, oData.ToArray()))
    End Function

    Public Function FtpRenameFile(ByVal hConnect As Integer, ByVal psExisting As String, ByVal psNew As String) As Boolean
        Dim oSession As FtpSession = Session(hConnect)
        Return oSession IsNot Nothing AndAlso Attempt(Sub() Request(oSession, Combine(oSession, psExisting), WebRequestMethods.Ftp.Rename, psNew))
    End Function

    Public Function FtpDeleteFile(ByVal hConnect As Integer, ByVal psFileName As String) As Boolean
        Dim oSession As FtpSession = Session(hConnect)
        Return oSession IsNot Nothing AndAlso Attempt(Sub() Request(oSession, Combine(oSession, psFileName), WebRequestMethods.Ftp.DeleteFile))
    End Function

    ''' <summary>
    ''' Lists the current directory and keeps the names that match the pattern; the first comes back
    ''' in pFindData, the rest through InternetFindNextFile. 0 when none matches.
    ''' </summary>
    Public Function FtpFindFirstFile(ByVal hConnect As Integer, ByVal psSearchFile As String, ByRef pFindData As WIN32_FIND_DATA, ByVal plFlags As Integer, ByVal plContext As Integer) As Integer
        Dim oSession As FtpSession = Session(hConnect)
        If oSession Is Nothing Then Return 0
        Dim sListing As String = ""
        If Not Attempt(Sub() sListing = Request(oSession, AsDir(oSession.Dir), WebRequestMethods.Ftp.ListDirectory)) Then Return 0
        Dim oNames As New Queue(Of String)
        ' NLST names are matched here with Like under Option Compare Text rather than filtered by
        ' the server, so # and [ ] also act as Like patterns.
        For Each sLine As String In sListing.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim sName As String = sLine.Substring(sLine.LastIndexOf("/") + 1)
            If sName Like psSearchFile Then oNames.Enqueue(sName)
        Next
        If oNames.Count = 0 Then Return 0
        pFindData.cFileName = oNames.Dequeue()
        Return NewHandle(oNames)
    End Function

    ''' <summary>The next matching name; once they run out, the name is empty and the result False.</summary>
    Public Function InternetFindNextFile(ByVal hFind As Integer, ByRef pFindData As WIN32_FIND_DATA) As Boolean
        Dim oNames As Queue(Of String)
        SyncLock mHandles
            oNames = If(mHandles.ContainsKey(hFind), TryCast(mHandles(hFind), Queue(Of String)), Nothing)
        End SyncLock
        If oNames Is Nothing OrElse oNames.Count = 0 Then
            pFindData.cFileName = ""
            Return False
        End If
        pFindData.cFileName = oNames.Dequeue()
        Return True
    End Function

    ''' <summary>
    ''' The server's last reply. A buffer length too small for it gets the length needed and False;
    ''' the next call, with a buffer of that length, gets the text.
    ''' </summary>
    Public Function InternetGetLastResponseInfo(ByRef plError As Integer, ByRef psBuffer As String, ByRef plBufferLength As Integer) As Boolean
        Dim sText As String = (mLastResponse & "").TrimEnd()
        ' WinINet passes an error number here; this stub always gives 0.
        plError = 0
        If plBufferLength < sText.Length + 1 Then
            plBufferLength = sText.Length + 1
            Return False
        End If
        psBuffer = sText
        plBufferLength = sText.Length
        Return True
    End Function
End Module
