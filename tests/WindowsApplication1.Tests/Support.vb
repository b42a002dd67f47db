Imports System.Configuration
Imports System.Reflection

' The tests share one settings file and forms, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Helpers the tests share: the repository's folders and the program's settings file.</summary>
Public Module Support

    ''' <summary>The repository root (the folder holding stubs/).</summary>
    Public ReadOnly Property RepoRoot As String
        Get
            Dim dir = AppDomain.CurrentDomain.BaseDirectory
            Do Until Directory.Exists(Path.Combine(dir, "stubs"))
                dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
            Loop
            Return dir
        End Get
    End Property

    ''' <summary>Writes a setting through the program's own AppConfigFileSettings and rereads it.</summary>
    Public Sub SetSetting(ByVal key As String, ByVal value As String)
        AppConfigFileSettings.UpdateAppSettings(key, value)
        ReloadSettings()
    End Sub

    ''' <summary>Rereads the settings file. Mono's RefreshSection does nothing, so its cached copy is dropped too.</summary>
    Public Sub ReloadSettings()
        ConfigurationManager.RefreshSection("appSettings")
        Dim system = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.Static Or BindingFlags.NonPublic)?.GetValue(Nothing)
        system?.GetType().GetField("cfg", BindingFlags.Instance Or BindingFlags.NonPublic)?.SetValue(system, Nothing)
    End Sub

    ''' <summary>
    ''' Puts the shipped settings back and returns a new empty folder under the temp folder; also makes
    ''' the C: folder that Log writes into.
    ''' </summary>
    Public Function NewFolder() As String
        File.Copy(Path.Combine(RepoRoot, "src", "App.config"), AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, True)
        ReloadSettings()
        Directory.CreateDirectory("C:")
        Dim dir = Path.Combine(Path.GetTempPath(), "wa1-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Calls a member the form keeps private, as its event would.</summary>
    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args As Object()) As Object
        Dim m = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Try
            Return m.Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>A fresh MYOB company file (the stand-in's company.sql) in folder; returns its path.</summary>
    Public Function NewMyobCompany(ByVal folder As String) As String
        Dim file = Path.Combine(folder, "company.myo")
        Dim info As New ProcessStartInfo("sqlite3", "-bail """ & file & """") With {.UseShellExecute = False, .RedirectStandardInput = True}
        Using p = Process.Start(info)
            p.StandardInput.Write(IO.File.ReadAllText(Path.Combine(RepoRoot, "stubs", "myob", "company.sql")))
            p.StandardInput.Close()
            p.WaitForExit()
        End Using
        Return file
    End Function

    ''' <summary>A copy of the QuickBooks stand-in's seed company in folder; returns its path.</summary>
    Public Function NewQuickBooksCompany(ByVal folder As String) As String
        Dim file = Path.Combine(folder, "company.xml")
        IO.File.Copy(Path.Combine(RepoRoot, "stubs", "Interop.QBFC8", "seed-company.xml"), file)
        Return file
    End Function

    ''' <summary>A free TCP port on 127.0.0.1.</summary>
    Public Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Starts the ValsaVex service stand-in on a free port serving root, and points the four URL
    ''' settings at it. Stop the process when done.
    ''' </summary>
    Public Function StartFileService(ByVal root As String, ByVal user As String, ByVal password As String) As Process
        Dim port = FreePort()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ValsaVexService.exe")
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" {3} {4}", exe, port, root, user, password)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim p = Process.Start(info)
        p.StandardOutput.ReadLine()
        For Each kind In {"Payments", "Purchases", "Sales", "Customers"}
            SetSetting(kind & "File", String.Format("http://127.0.0.1:{0}/{1}", port, kind.ToLower))
        Next
        Return p
    End Function

    ''' <summary>Ends a process the tests started.</summary>
    Public Sub StopProcess(ByVal p As Process)
        If Not p.HasExited Then p.Kill()
        p.WaitForExit()
        p.Dispose()
    End Sub

End Module

''' <summary>
''' Answers the message boxes the program shows while it is alive (on the thread that made it),
''' recording each box's text.
''' </summary>
Public Class DialogWatcher
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly _answer As DialogResult
    Private WithEvents _timer As New Timer With {.Interval = 100}

    Public Sub New(Optional ByVal answer As DialogResult = DialogResult.OK)
        _answer = answer
        _timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                f.DialogResult = _answer
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub

End Class
