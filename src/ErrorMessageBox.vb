''' <summary>
''' Form that shows an error message with a link. Show stores the link and the message before the
''' base Show raises Load, and Load copies the message into the label. Clicking the link label
''' passes the stored link to Process.Start, and Button1 closes the form.
''' </summary>
Public Class ErrorMessageBox
    Private _link As String = String.Empty
    Private _ErrorMessage As String = String.Empty

    Public Overloads Sub Show(ByVal link As String, ByVal ErrorMessage As String)
        _link = link
        _ErrorMessage = ErrorMessage
        MyBase.Show()
    End Sub

    Private Sub ErrorMessageBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblErrorMessage.Text = _ErrorMessage
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start(_link)
    End Sub
End Class
