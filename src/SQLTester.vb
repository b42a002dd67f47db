Public Class SQLTester
    ' The main form that runs the statements against its MYOB connection.
    Public dl As Download

    ''' <summary>
    ''' Puts the last failing SQL in the box for editing.
    ''' </summary>
    Public Sub setText(ByVal sql As String)
        txtSql.Text = sql
    End Sub

    Private Sub btnQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuery.Click
        Try
            DataGridView1.DataSource = dl.SelectMyobTest(txtSql.Text)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click
        MsgBox(dl.InsertMyobTest(txtSql.Text))
    End Sub

End Class
