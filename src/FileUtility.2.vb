' Downloads a file from a server URL named in app settings into a local folder, then asks the
' server to delete its copy. Every request carries the account credentials from app settings as
' headers. Download first probes the URL for a status code and a file name, then saves the file
' with WebClient and calls DeleteServerFile. It reports progress through the Download object held
' since construction. GetLocalFilePath keeps each saved file inside the target folder, and further
' helpers move files, create folders and strip non-ASCII text.
Imports System.Net
Imports System.IO
Public Class FileUtility
    Private _ComapnyloginCode As String
    Public Property comapnyLoginCode() As String
        Get
            Return Me._ComapnyloginCode
        End Get
        Set(ByVal Value As String)
            Me._ComapnyloginCode = Value
        End Set
    End Property
    Private _CompanyPassword As String
    Public Property comapnyPassword() As String
        Get
            Return Me._CompanyPassword
        End Get
        Set(ByVal Value As String)
            Me._CompanyPassword = Value
        End Set
    End Property
    Private _Download As Download
    ''' <summary>
    ''' A missing UserName or Password setting makes Item return Nothing, so ToString throws a
    ''' NullReferenceException here.
    ''' </summary>
    Public Sub New(ByRef d As Download)
        _ComapnyloginCode = System.Configuration.ConfigurationManager.AppSettings.Item("UserName").ToString
        _CompanyPassword = System.Configuration.ConfigurationManager.AppSettings.Item("Password").ToString
        _Download = d
    End Sub
    ''' <summary>
    ''' Returns the status code as text. "200" means a file was saved and deleted on the server, and
    ''' any other value means nothing was saved. The local path is the LocalFiles setting joined to
    ''' the LocalFileKey setting with no separator added.
    ''' </summary>
    Public Function Download(ByVal serverFileKey As String, ByVal LocalFileKey As String) As String
        Dim srverUrl = System.Configuration.ConfigurationManager.AppSettings.Item(serverFileKey).ToString
        Dim localPath = System.Configuration.ConfigurationManager.AppSettings.Item("LocalFiles").ToString + System.Configuration.ConfigurationManager.AppSettings.Item(LocalFileKey).ToString
        Dim webClient As New System.Net.WebClient()
        Dim resp As WebResponse = Nothing
        Dim req As WebRequest
        Dim statusCode As String = ""
        Dim fileName As String
        Dim response As HttpWebResponse
        ' The folder is created before contacting the server, so the save path exists.
        CheckDirExitsAndCreate(localPath)
        Try
            req = WebRequest.Create(srverUrl)
            req.Headers.Add("username", _ComapnyloginCode)
            req.Headers.Add("password", _CompanyPassword)
            resp = req.GetResponse()
            response = (CType(req.GetResponse(), HttpWebResponse))
            ' VB converts the HttpStatusCode enum to its number, so OK becomes "200", which is the
            ' text compared below.
            statusCode = response.StatusCode
        Catch err As Exception
            ' GetResponse throws a WebException for error statuses, so server errors also end up
            ' here, with the original kept as inner exception.
            Throw New Exception("Connection to the server could not be established. Please check your internet settings and try again.", err)
        Finally
            If resp IsNot Nothing Then
                resp.Close()
            End If
        End Try
        Try
            If statusCode = "200" Then
                ' The server names the file in a custom Filename response header. The headers stay
                ' readable after the response above was closed.
                fileName = resp.Headers.Item("Filename")
                webClient.Headers.Add("username", _ComapnyloginCode)
                webClient.Headers.Add("password", _CompanyPassword)
                webClient.DownloadFile(srverUrl, GetLocalFilePath(localPath, fileName))
                ' Deletion runs only once DownloadFile has returned without throwing, so a failed
                ' save leaves the server copy in place.
                DeleteServerFile(srverUrl, fileName)
                _Download.UpdateStatusMessage("Downloaded: " + fileName)
            End If
        Catch err As Exception
            Throw New Exception("Error occurred during file downloading. Please check your folder security settings and try again.", err)
        End Try
        Return statusCode

    End Function
    ''' <summary>
    ''' Throws unless the resolved path lies strictly inside the folder. With folder C:\Data, the
    ''' name ..\x.txt resolves to C:\x.txt, which lacks the C:\Data\ prefix and throws. An empty
    ''' name resolves to the folder itself, is not longer than the base, and also throws.
    ''' </summary>
    Private Shared Function GetLocalFilePath(ByVal folder As String, ByVal fileName As String) As String
        Dim basePath As String = Path.GetFullPath(folder + "\")
        ' The trailing separator ensures that a sibling such as C:\Data2 cannot pass the prefix
        ' test for C:\Data.
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basePath = basePath + Path.DirectorySeparatorChar
        End If
        Dim targetPath As String = Path.GetFullPath(folder + "\" + fileName)
        If targetPath.Length <= basePath.Length OrElse Not targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Invalid file name: " + fileName)
        End If
        Return targetPath
    End Function
    Private Sub DeleteServerFile(ByVal srverUrl As String, ByVal fileName As String)
        Dim req As WebRequest
        ' The name is escaped so that characters such as & or spaces cannot change the query
        ' string.
        req = WebRequest.Create(srverUrl + "?doDelete=true&deleteFileName=" + Uri.EscapeDataString(fileName))
        req.Headers.Add("username", _ComapnyloginCode)
        req.Headers.Add("password", _CompanyPassword)
        Dim resp As WebResponse = req.GetResponse()
        resp.Close()
    End Sub
    ''' <summary>
    ''' Takes a URL directly rather than a settings key, and returns Nothing when the Filename
    ''' header is absent.
    ''' </summary>
    Public Function GetDownloadFileName(ByVal srverUrl As String) As String
        Dim fileName As String = ""
        Try

            Dim req As WebRequest = System.Net.WebRequest.Create(srverUrl)
            Dim resp As WebResponse
            req.Headers.Add("username", _ComapnyloginCode)
            req.Headers.Add("password", _CompanyPassword)
            resp = req.GetResponse()
            Dim response As HttpWebResponse
            response = (CType(req.GetResponse(), HttpWebResponse))
            fileName = resp.Headers.Item("Filename")
            resp.Close()
            Return fileName
        Catch err As Exception
            Throw New Exception("Error occurred during file downloading. Connection to the server could not be established. Please check your internet settings and try again.", err)
        End Try

    End Function
    Public Sub CheckDirExitsAndCreate(ByVal Dir As String)
        If (Not System.IO.Directory.Exists(Dir)) Then
            System.IO.Directory.CreateDirectory(Dir)
        End If
    End Sub
    ''' <summary>
    ''' Paths are joined with a backslash. File.Move throws if the source file is missing or the
    ''' target file already exists.
    ''' </summary>
    Public Function MoveFile(ByVal FileName As String, ByVal MoveFrom As String, ByVal MoveTo As String) As String
        Dim msg As String = ""

        If (Not System.IO.Directory.Exists(MoveFrom)) Then
            Throw New System.IO.DirectoryNotFoundException("Error occurred during file processing. Source folder not exists " + MoveFrom)
        End If
        CheckDirExitsAndCreate(MoveTo)
        System.IO.File.Move(MoveFrom + "\" + FileName, MoveTo + "\" + FileName)
        Return "File Moved."
    End Function

    ''' <summary>
    ''' Converts UTF-8 bytes to ASCII with an empty replacement fallback, so each non-ASCII
    ''' character is dropped. For example, "café" becomes "caf".
    ''' </summary>
    Public Shared Function RemoveNonAsciiChars(ByVal inputString As String) As String
        Return System.Text.Encoding.ASCII.GetString( _
            System.Text.Encoding.Convert( _
                System.Text.Encoding.UTF8, _
                System.Text.Encoding.GetEncoding( _
                    System.Text.Encoding.ASCII.EncodingName, _
                    New System.Text.EncoderReplacementFallback(String.Empty), _
                    New System.Text.DecoderExceptionFallback() _
                ), _
                System.Text.Encoding.UTF8.GetBytes(inputString) _
            ) _
        )


    End Function
End Class
