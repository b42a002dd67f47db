''' <summary>
''' With the user name setting empty, clicking Integrate opens exactly one settings window and
''' starts nothing: the status box stays empty, the button stays enabled and the local files folder
''' stays empty.
''' </summary>
Public Class IntegrateTests

    <Fact>
    Public Sub IntegrateWithNothingSetUpOpensSettings()
        Dim files = NewFolder()
        SetSetting("UserName", "")
        SetSetting("LocalFiles", files & "\")
        Using form As New Download()
            form.Show()
            CallPrivate(form, "Integrate_Click", form, EventArgs.Empty)
            Dim settings = Application.OpenForms.OfType(Of frmSettings)().Single()
            settings.Close()
            Assert.True(form.btnIntegrate.Enabled)
            Assert.Equal("", form.txtStatusBox.Text)
            Assert.Empty(Directory.GetFileSystemEntries(files))
        End Using
    End Sub

End Class
