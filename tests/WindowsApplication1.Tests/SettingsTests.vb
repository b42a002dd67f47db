''' <summary>
''' Drives the frmSettings dialog directly. Each test restores the shipped config with NewFolder,
''' shows the form, changes its controls and calls its private Button2_Click as the button would. A
''' DialogWatcher answers every message box and records its text, and the tests check those texts
''' for the success and warning messages. Saved values are checked by rereading the config through
''' ReloadSettings and by opening a new Download form, whose title follows the saved integration
''' type.
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' Tab page texts in display order; choosing an integration type changes which pages are
    ''' present.
    ''' </summary>
    Private Shared Function TabNames(ByVal form As frmSettings) As String()
        Return form.TabSettings.TabPages.Cast(Of TabPage)().Select(Function(t) t.Text).ToArray()
    End Function

    <Fact>
    Public Sub SavedValuesShowAndOkWritesThemForTheNextStart()
        NewFolder()
        ' The watcher answers the box that saving shows and keeps its text for the assertion
        ' below.
        Using form As New frmSettings(), watcher As New DialogWatcher()
            form.Show()
            ' These values come from the shipped App.config that NewFolder put back.
            Assert.True(form.rbMYOB.Checked)
            Assert.Equal("MYOB ODBC", form.txtMYOBDriverName.Text)
            Assert.Equal("demo", form.txtEdiUsername.Text)

            form.rbQuickBooks.Checked = True
            form.txtDataFile_QB.Text = "qb/company.xml"
            form.txtBankAccount_QB.Text = "Savings"
            form.txtEdiFiles.Text = "Other"
            form.txtAdminEmail.Text = "boss@localhost"
            CallPrivate(form, "Button2_Click", form, EventArgs.Empty)

            Assert.Equal({"Changes Saved. Please re-open the program, after it closes."}, watcher.Texts)
            Assert.False(form.Visible)
        End Using

        ReloadSettings()
        Dim saved = Configuration.ConfigurationManager.AppSettings
        Assert.Equal("QuickBooks", saved("IntegrationType"))
        Assert.Equal("qb/company.xml", saved("strDatabase"))
        Assert.Equal("Savings", saved("BankAccount"))
        ' LocalFiles is stored with a trailing backslash added to what was typed.
        Assert.Equal("Other\", saved("LocalFiles"))
        Assert.Equal("boss@localhost", saved("AdminEmail"))
        ' A field the test left alone keeps its saved value.
        Assert.Equal("MYOB ODBC", saved("strDriverName"))
        Using restarted As New Download()
            restarted.Show()
            ' A new Download reads the saved type and titles itself for QuickBooks.
            Assert.Equal("QuickBooks Integration", restarted.Label3.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PickingATypeShowsGeneralAndThatTypesTab()
        NewFolder()
        ' With an empty type, both type tabs show beside General.
        SetSetting("IntegrationType", "")
        Using form As New frmSettings()
            form.Show()
            Assert.Equal({"General", "MYOB", "QuickBooks"}, TabNames(form))
            form.rbQuickBooks.Checked = True
            Assert.Equal({"General", "QuickBooks"}, TabNames(form))
            form.rbMYOB.Checked = True
            Assert.Equal({"General", "MYOB"}, TabNames(form))
        End Using
    End Sub

    <Fact>
    Public Sub AKeyMissingFromTheConfigEndsInAWarning()
        NewFolder()
        Dim config = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        ' Every line mentioning the ValsaVexEmail key is dropped, then the settings are reread so
        ' the form sees the shortened file.
        File.WriteAllLines(config, File.ReadAllLines(config).Where(Function(l) Not l.Contains("""ValsaVexEmail""")))
        ReloadSettings()
        Using form As New frmSettings(), watcher As New DialogWatcher()
            form.Show()
            CallPrivate(form, "Button2_Click", form, EventArgs.Empty)
            Assert.Equal({"Key - [ValsaVexEmail] does not exist in the app.config file."}, watcher.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub AConfigThatCannotBeWrittenEndsInAWarning()
        NewFolder()
        ' Another program holds the settings file open for reading only.
        Using held = File.Open(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, FileMode.Open, FileAccess.Read, FileShare.Read),
              form As New frmSettings(), watcher As New DialogWatcher()
            form.Show()
            CallPrivate(form, "Button2_Click", form, EventArgs.Empty)
            ' Saving fails on the held file, and the one box shown reports the failure.
            Assert.StartsWith("Sharing violation", watcher.Texts.Single())
        End Using
    End Sub

End Class
