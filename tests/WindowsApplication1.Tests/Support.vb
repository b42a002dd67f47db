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

End Module
