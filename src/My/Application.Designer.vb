Namespace My

    ' The start of the program: with MyType WindowsForms, Download is the main form.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WindowsApplication1.Download
        End Sub

    End Class

End Namespace
