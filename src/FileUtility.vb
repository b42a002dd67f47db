' Downloads files from configured server URLs into local folders. Each request carries username
' and password headers, which the constructor reads from AppSettings and the properties can
' replace. Download first probes the URL for its status code and a Filename header. It then
' fetches the body with a WebClient into a path checked to stay inside the local folder, asks the
' server to delete its copy, and reports to the owning Download form. The other helpers create
' folders, move files and strip non-ASCII characters.
Imports System.Configuration.ConfigurationManager
Imports System.Net
Imports System.IO

Public Class FileUtility
    Private _ComapnyloginCode As String
    Private _CompanyPassword As String
    Private _Download As Download

    Public Property comapnyLoginCode() As String
        Get
            Return _ComapnyloginCode
        End Get
        Set(ByVal value As String)
            _ComapnyloginCode = value
        End Set
    End Property

    Public Property comapnyPassword() As String
        Get
            Return _CompanyPassword
        End Get
        Set(ByVal value As String)
            _CompanyPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the credentials from the UserName and Password AppSettings keys. A missing key makes
    ''' AppSettings return Nothing, so ToString throws and construction fails.
    ''' </summary>
    Public Sub New(ByRef d As Download)
        _ComapnyloginCode = AppSettings("UserName").ToString
        _CompanyPassword = AppSettings("Password").ToString
        _Download = d
    End Sub

    ''' <summary>
    ''' Both arguments are AppSettings keys, not values: serverFileKey names the URL, and
    ''' LocalFileKey names a subfolder appended to the LocalFiles setting with no separator added.
    ''' Returns the HTTP status as text, such as "200". Any other success status skips the download
    ''' and is returned as is.
    ''' </summary>
    Public Function Download(ByVal serverFileKey As String, ByVal LocalFileKey As String) As String
        Dim serverUrl = AppSettings(serverFileKey).ToString

        Dim LocalDir = AppSettings("LocalFiles").ToString & AppSettings(LocalFileKey).ToString
        Dim wc As New WebClient
        Dim StatusCode As String = ""
        Dim httpResponse As HttpWebResponse
        Dim httprequest As WebRequest
        Dim FileName As String
        Dim res As WebResponse
        CheckDirExitsAndCreate(LocalDir)

        ' GetResponse throws a WebException for error statuses, so those surface as the connection
        ' exception below rather than as a returned code.
        Try
            httprequest = WebRequest.Create(serverUrl)
            httprequest.Headers.Add("username", _ComapnyloginCode)
            httprequest.Headers.Add("password", _CompanyPassword)
            res = httprequest.GetResponse
            httpResponse = httprequest.GetResponse
            ' The status enum converts to an integer and then to a string, so 200 OK becomes "200"
            ' for the comparison below.
            StatusCode = CInt(httpResponse.StatusCode)
        Catch ex As Exception
            Throw New System.Exception("Connection to the server could not be established. Please check your internet settings and try again.", ex)
        Finally
            If res IsNot Nothing Then res.Close()
        End Try

        Try
            ' The file name comes from the probe response's Filename header. The body is fetched
            ' by a separate WebClient request that needs the same credentials added again.
            If StatusCode = "200" Then
                FileName = res.Headers.Item("Filename")
                wc.Headers.Add("username", _ComapnyloginCode)
                wc.Headers.Add("password", _CompanyPassword)
                wc.DownloadFile(serverUrl, GetLocalFilePath(LocalDir, FileName))
                ' Deletion runs only after DownloadFile returns, so a failed local write leaves
                ' the server copy in place.
                DeleteServerFile(serverUrl, FileName)
                _Download.UpdateStatusMessage("Downloaded: " + FileName)
            End If
        Catch ex As Exception
            Throw New System.Exception("Error occurred during file downloading. Please check your folder security settings and try again.", ex)
        End Try

        Return StatusCode

    End Function

    ''' <summary>
    ''' Resolves dir\fileName to an absolute path and throws unless it starts with the normalised
    ''' folder plus one separator. For example, dir C:\in with name ..\x.txt resolves to C:\x.txt,
    ''' which lacks the C:\in\ prefix. The trailing separator keeps C:\inbox\a from counting as
    ''' inside C:\in.
    ''' </summary>
    Private Shared Function GetLocalFilePath(ByVal dir As String, ByVal fileName As String) As String
        Dim baseDir As String = Path.GetFullPath(dir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(dir + "\" + fileName)
        If Not target.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("File name is outside the download folder: " + fileName)
        End If
        Return target
    End Function

    ''' <summary>
    ''' Sends the file name URL-escaped in the query string alongside doDelete=true, so a space
    ''' becomes %20. The response is closed without being read.
    ''' </summary>
    Private Sub DeleteServerFile(ByVal srverUrl As String, ByVal fileName As String)
        Dim httprequest = WebRequest.Create(srverUrl + "?doDelete=true&deleteFileName=" + Uri.EscapeDataString(fileName))
        httprequest.Headers.Add("username", _ComapnyloginCode)
        httprequest.Headers.Add("password", _CompanyPassword)
        Dim res = httprequest.GetResponse
        res.Close()
    End Sub


    ''' <summary>
    ''' Makes the same credentialed request as the probe in Download but returns only the Filename
    ''' header, which is Nothing when the server omits it.
    ''' </summary>
    Function GetDownloadFileName(ByVal srverUrl As String) As String
        Dim httpResponse As HttpWebResponse
        Dim httprequest As WebRequest
        Dim FileName As String = ""
        Dim res As WebResponse
        Try
            httprequest = WebRequest.Create(srverUrl)
            httprequest.Headers.Add("username", _ComapnyloginCode)
            httprequest.Headers.Add("password", _CompanyPassword)
            res = httprequest.GetResponse
            httpResponse = httprequest.GetResponse
            FileName = res.Headers.Item("Filename")
            res.Close()
        Catch ex As Exception
            Throw New System.Exception("Error occurred during file downloading. Connection to the server could not be established. Please check your internet settings and try again.", ex)
        End Try

        Return FileName
    End Function

    ''' <summary>
    ''' CreateDirectory also creates any missing parent folders.
    ''' </summary>
    Public Sub CheckDirExitsAndCreate(ByVal Dir As String)
        If Directory.Exists(Dir) = False Then
            Directory.CreateDirectory(Dir)
        End If
    End Sub

    ''' <summary>
    ''' The source folder must exist, and the destination is created when missing. File.Move throws
    ''' if the source file is absent or the target name already exists. Returns "File Moved." on
    ''' success, and failures surface as exceptions.
    ''' </summary>
    Public Function MoveFile(ByVal FileName As String, ByVal MoveFrom As String, ByVal MoveTo As String) As String
        MoveFile = ""
        If Directory.Exists(MoveFrom) = False Then
            Throw New DirectoryNotFoundException("Error occurred during file processing. Source folder not exists " + MoveFrom)
        End If
        CheckDirExitsAndCreate(MoveTo)
        File.Move(MoveFrom + "\" + FileName, MoveTo + "\" + FileName)
        Return "File Moved."
    End Function

    ''' <summary>
    ''' Encodes the string as UTF-8 bytes, then converts them to an ASCII encoding whose replacement
    ''' fallback is empty, so each non-ASCII character is dropped; for example, "café" becomes
    ''' "caf".
    ''' </summary>
    Public Shared Function RemoveNonAsciiChars(ByVal inputString As String) As String
        Dim toRet As String = System.Text.Encoding.ASCII.GetString(System.Text.Encoding.Convert( _
        System.Text.Encoding.UTF8, _
        System.Text.Encoding.GetEncoding( _
            System.Text.Encoding.ASCII.EncodingName, _
            New System.Text.EncoderReplacementFallback(String.Empty), _
            New System.Text.DecoderExceptionFallback()), _
        System.Text.Encoding.UTF8.GetBytes(inputString)))
        Return toRet
    End Function


End Class
