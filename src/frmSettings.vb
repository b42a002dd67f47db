' Reads the accounting-integration, EDI and email settings from appSettings into text boxes and
' writes them back through AppConfigFileSettings.UpdateAppSettings. On load, the stored
' IntegrationType decides which integration tab stays. Afterwards the two radio buttons rebuild
' the tab set through CheckingIntegrationType and ResetTabs, reloading that integration's fields
' from configuration. Saving writes only the checked integration's keys plus the EDI and email
' keys, then closes Download and this form whether or not the writes succeeded. Both integrations
' read and write the same strDatabase key, so saving one replaces the data file path of the other.
Imports System.Configuration

Public Class frmSettings
    ''' <summary>
    ''' Falls back to None when the key is absent or empty. A value that names no enum member makes
    ''' Enum.Parse throw, and that exception leaves the Load handler that reads this property.
    ''' </summary>
    Private ReadOnly Property FinancialType As Download.IntegrationType
        Get
            Dim integrationType As Download.IntegrationType = Download.IntegrationType.None
            ' The guard keeps Nothing and empty strings away from Enum.Parse, which throws on
            ' both.
            If Not ConfigurationManager.AppSettings("IntegrationType") Is Nothing AndAlso ConfigurationManager.AppSettings("IntegrationType") <> String.Empty Then
                integrationType = CType([Enum].Parse(GetType(Download.IntegrationType), ConfigurationManager.AppSettings("IntegrationType").ToLower), Download.IntegrationType)
            End If
            Return integrationType
        End Get
    End Property

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' DefaultExt is assigned outside the With block, but it sits on the shared
        ' OpenFileDialog1, so it persists into the other browse buttons.
        OpenFileDialog1.DefaultExt = ".exe"

        With OpenFileDialog1
            .FileName = "Myobp.exe"
            .Filter = "Executables (*.exe)|*.exe"
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtMyobExe.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' If setting a radio button below changes its state, CheckedChanged runs
    ''' CheckingIntegrationType first. That rebuilds the tabs and fills the same fields, so the
    ''' Remove call in each branch only has to drop the other integration's page.
    ''' </summary>
    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Integration type.
        Select Case FinancialType
            Case Download.IntegrationType.MYOB
                rbMYOB.Checked = True

                'General settings
                txtMyobExe.Text = ConfigurationManager.AppSettings("strMyobExe")
                txtDataFile.Text = ConfigurationManager.AppSettings("strDatabase")
                txtMyobUsername.Text = ConfigurationManager.AppSettings("strUserName")
                txtMyobPassword.Text = ConfigurationManager.AppSettings("strPassword")
                txtMYOBDriverName.Text = ConfigurationManager.AppSettings("strDriverName")

                TabSettings.TabPages.Remove(TabQuickBooks)

            Case Download.IntegrationType.QuickBooks
                rbQuickBooks.Checked = True

                'General settings
                txtDataFile_QB.Text = ConfigurationManager.AppSettings("strDatabase")
                txtAccountsReceivable_QB.Text = ConfigurationManager.AppSettings("AccountsReceivable")
                txtDepositAccount_QB.Text = ConfigurationManager.AppSettings("DepositAccount")
                txtBankAccount_QB.Text = ConfigurationManager.AppSettings("BankAccount")
                txtAccountsPayable_QB.Text = ConfigurationManager.AppSettings("AccountsPayable")
                txtDefaultTax.Text = ConfigurationManager.AppSettings("paramDefaultTax")
                txtDefaultTaxFree.Text = ConfigurationManager.AppSettings("paramDefaultTaxFree")
                txtDefaultPurchaseTax.Text = ConfigurationManager.AppSettings("paramDefaultPurchaseTax")
                txtDefaultPurchaseTaxFree.Text = ConfigurationManager.AppSettings("paramDefaultPurchaseTaxFree")


                TabSettings.TabPages.Remove(TabMYOB)

            ' No tab is removed in this branch, so both integration pages stay as they were before
            ' Load ran.
            Case Download.IntegrationType.None
                rbMYOB.Checked = False
                rbQuickBooks.Checked = False
        End Select

        'EDI Settings
        txtEdiFiles.Text = ConfigurationManager.AppSettings("LocalFiles")
        txtEdiUsername.Text = ConfigurationManager.AppSettings("UserName")
        txtEdiPassword.Text = ConfigurationManager.AppSettings("Password")

        'Email Settings
        txtSmtpServer.Text = ConfigurationManager.AppSettings("ExchangeServer")
        txtAdminEmail.Text = ConfigurationManager.AppSettings("AdminEmail")
        txtValsaVexEmail.Text = ConfigurationManager.AppSettings("ValsaVexEmail")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The first failing write skips every write after it, as well as the success message.
        Try
            'General settings
            If rbMYOB.Checked Then
                AppConfigFileSettings.UpdateAppSettings("IntegrationType", "MYOB")
                AppConfigFileSettings.UpdateAppSettings("strMyobExe", txtMyobExe.Text)
                AppConfigFileSettings.UpdateAppSettings("strDatabase", txtDataFile.Text)
                AppConfigFileSettings.UpdateAppSettings("strUserName", txtMyobUsername.Text)
                AppConfigFileSettings.UpdateAppSettings("strPassword", txtMyobPassword.Text)
                AppConfigFileSettings.UpdateAppSettings("strDriverName", txtMYOBDriverName.Text)
            Else
                ' With neither button checked, IntegrationType and the integration keys are not
                ' written, so the stored integration stays unchanged.
                If rbQuickBooks.Checked Then
                    AppConfigFileSettings.UpdateAppSettings("IntegrationType", "QuickBooks")
                    AppConfigFileSettings.UpdateAppSettings("strDatabase", txtDataFile_QB.Text)
                    AppConfigFileSettings.UpdateAppSettings("AccountsReceivable", txtAccountsReceivable_QB.Text)
                    AppConfigFileSettings.UpdateAppSettings("DepositAccount", txtDepositAccount_QB.Text)
                    AppConfigFileSettings.UpdateAppSettings("BankAccount", txtBankAccount_QB.Text)
                    AppConfigFileSettings.UpdateAppSettings("AccountsPayable", txtAccountsPayable_QB.Text)
                    AppConfigFileSettings.UpdateAppSettings("paramDefaultTax", txtDefaultTax.Text)
                    AppConfigFileSettings.UpdateAppSettings("paramDefaultTaxFree", txtDefaultTaxFree.Text)
                    AppConfigFileSettings.UpdateAppSettings("paramDefaultPurchaseTax", txtDefaultPurchaseTax.Text)
                    AppConfigFileSettings.UpdateAppSettings("paramDefaultPurchaseTaxFree", txtDefaultPurchaseTaxFree.Text)
                End If
            End If

            'EDI Settings
            AppConfigFileSettings.UpdateAppSettings("LocalFiles", CStr(IIf(txtEdiFiles.Text.EndsWith("\"), txtEdiFiles.Text, txtEdiFiles.Text & "\")))
            AppConfigFileSettings.UpdateAppSettings("UserName", txtEdiUsername.Text)
            AppConfigFileSettings.UpdateAppSettings("Password", txtEdiPassword.Text)

            'Email Settings
            AppConfigFileSettings.UpdateAppSettings("ExchangeServer", txtSmtpServer.Text)
            AppConfigFileSettings.UpdateAppSettings("AdminEmail", txtAdminEmail.Text)
            AppConfigFileSettings.UpdateAppSettings("ValsaVexEmail", txtValsaVexEmail.Text)

            ' The prompt to reopen matches the Finally block, which closes the form right after
            ' this message.
            MsgBox("Changes Saved. Please re-open the program, after it closes.")

        Catch ex As Exception
            ' A wrapped InformationException shows its own message; any other exception shows
            ' its message, so a failed write is never taken for a save.
            If TypeOf ex.InnerException Is InformationException Then
                MessageBox.Show(ex.InnerException.Message, "Warning ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Else
                MessageBox.Show(ex.Message, "Warning ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            End If

        Finally
            ' Finally runs after both the success message and the warning box. Download.Close and
            ' this form's Close therefore happen on every path out of the Try.
            Download.Close()
            Close()
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        OpenFileDialog1.DefaultExt = ".exe"
        With OpenFileDialog1
            ' "*.myo" pre-fills the name box as a wildcard, so the dialog opens listing data files
            ' instead of proposing one name.
            .FileName = "*.myo"
            .Filter = "Myob Datafile (*.MYO)|*.MYO"
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The text box changes only on OK; Cancel keeps the previous path.
                txtDataFile.Text = .FileName
            End If
        End With
    End Sub
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        With FolderBrowserDialog1
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' SelectedPath usually has no trailing backslash; the save handler adds one before
                ' writing LocalFiles.
                txtEdiFiles.Text = .SelectedPath
            End If
        End With
    End Sub
    
    ''' <summary>
    ''' DefaultExt is not set here, so the dialog keeps whatever value Button1 or Button3 last
    ''' assigned to the shared OpenFileDialog1.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        With OpenFileDialog1
            .FileName = "*.qbw"
            .Filter = "QuickBooks Datafile (*.QBW)|*.QBW"
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtDataFile_QB.Text = .FileName
            End If
        End With
    End Sub
    ''' <summary>
    ''' When the two buttons share a container, switching between them fires both handlers. Each
    ''' call rebuilds the tabs from scratch, so the second call yields the same result.
    ''' </summary>
    Private Sub rbMYOB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbMYOB.CheckedChanged
        CheckingIntegrationType()
    End Sub

    Private Sub rbQuickBooks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbQuickBooks.CheckedChanged
        CheckingIntegrationType()
    End Sub
    ''' <summary>
    ''' ResetTabs runs first so that adding an integration page never duplicates one already shown.
    ''' Reloading from ConfigurationManager replaces any unsaved edits in that tab's boxes.
    ''' </summary>
    Private Sub CheckingIntegrationType()
        ResetTabs()
        If rbMYOB.Checked Then
            'General settings
            txtMyobExe.Text = ConfigurationManager.AppSettings("strMyobExe")
            txtDataFile.Text = ConfigurationManager.AppSettings("strDatabase")
            txtMyobUsername.Text = ConfigurationManager.AppSettings("strUserName")
            txtMyobPassword.Text = ConfigurationManager.AppSettings("strPassword")
            txtMYOBDriverName.Text = ConfigurationManager.AppSettings("strDriverName")
            ' The MYOB page is added after General, so it always appears second.
            TabSettings.TabPages.Add(TabMYOB)

        ElseIf rbQuickBooks.Checked Then
            'General settings
            txtDataFile_QB.Text = ConfigurationManager.AppSettings("strDatabase")
            txtAccountsReceivable_QB.Text = ConfigurationManager.AppSettings("AccountsReceivable")
            txtDepositAccount_QB.Text = ConfigurationManager.AppSettings("DepositAccount")
            txtBankAccount_QB.Text = ConfigurationManager.AppSettings("BankAccount")
            txtAccountsPayable_QB.Text = ConfigurationManager.AppSettings("AccountsPayable")
            txtDefaultTax.Text = ConfigurationManager.AppSettings("paramDefaultTax")
            txtDefaultTaxFree.Text = ConfigurationManager.AppSettings("paramDefaultTaxFree")
            txtDefaultPurchaseTax.Text = ConfigurationManager.AppSettings("paramDefaultPurchaseTax")
            txtDefaultPurchaseTaxFree.Text = ConfigurationManager.AppSettings("paramDefaultPurchaseTaxFree")

            ' When neither button is checked, only the General page is left after ResetTabs.
            TabSettings.TabPages.Add(TabQuickBooks)
        End If
    End Sub
    ''' <summary>
    ''' Clear detaches the pages from the control, but the form's fields still hold the TabPage
    ''' objects. That is why CheckingIntegrationType can add them back with their controls intact.
    ''' General is re-added first on every call.
    ''' </summary>
    Private Sub ResetTabs()
        TabSettings.TabPages.Clear()
        TabSettings.TabPages.Add(TabGeneral)
    End Sub
End Class
