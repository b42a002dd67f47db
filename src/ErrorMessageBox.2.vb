''' <summary>
''' Form that shows an error text with a link. Show stores both values in fields, the Load handler
''' puts the text into the label, and clicking the link label opens the stored link.
''' </summary>
Public Class ErrorMessageBox
    Dim _link As String = String.Empty
    Dim _ErrorMessage As String = String.Empty
    Public Overloads Sub Show(ByVal link As String, ByVal ErrorMessage As String)
        _link = link
        _ErrorMessage = ErrorMessage
        ' Load fires during the first Show, so the fields must be set before this call.
        MyBase.Show()
    End Sub
    Private Sub ErrorMessageBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lblErrorMessage.Text = _ErrorMessage
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start(_link)
    End Sub
End Class
