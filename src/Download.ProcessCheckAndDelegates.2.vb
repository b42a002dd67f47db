' Checks whether any running process name contains a given substring, using a case-sensitive
' match, so "note" matches "notepad" but not "Notepad". It also declares the integration kinds and
' the delegate signatures for callbacks that toggle a button, set progress or text, and show an
' error or report.
Partial Public Class Download
    Inherits System.Windows.Forms.Form

    Public Function IsProcessOpen(ByVal name As String) As Boolean
        For Each clsProcess As Process In Process.GetProcesses()
            If clsProcess.ProcessName.Contains(name) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Delegate Sub EnableDisableIntegrationBtn(ByVal status As Boolean)

    Public Enum IntegrationType As Integer
        None = 0
        myob = 1
        quickbooks = 2
    End Enum

    Public Delegate Sub SetProgressCallback(ByVal value As Integer)
    Public Delegate Sub SetTextCallback(ByVal msg As String)
    Public Delegate Sub ShowErrorCallBack()
    Public Delegate Sub ShowReportCallBack()
End Class
