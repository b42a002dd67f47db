''' <summary>
''' Loading the main form follows the IntegrationType setting: one type shows the log-off
''' instruction, makes the SQL Tester menu item available and sets an icon, while the other shows
''' its own heading and hides the SQL Tester item.
''' </summary>
Public Class MainWindowTests

    <Fact>
    Public Sub MainFormLoadFollowsIntegrationType()
        NewFolder()
        SetSetting("IntegrationType", "MYOB")
        Using form As New Download()
            form.Show()
            Assert.Equal("1. Please log off all users from MYOB", form.Label3.Text)
            Assert.True(form.SQLTesterToolStripMenuItem.Available)
            Assert.NotNull(form.Icon)
        End Using

        SetSetting("IntegrationType", "QuickBooks")
        Using form As New Download()
            form.Show()
            Assert.Equal("QuickBooks Integration", form.Label3.Text)
            Assert.False(form.SQLTesterToolStripMenuItem.Available)
        End Using
    End Sub

End Class
