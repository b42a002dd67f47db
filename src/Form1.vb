' Renders a CustomerCreditPayment through an embedded RDLC local report, saves the result as a PDF
' file and shows the report in the form's viewer.
Imports Microsoft.Reporting.WinForms
Imports System.IO

Public Class Form1
    Dim m_Reportdatasource1


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' The data source name must match the dataset name in the embedded report definition for the
    ''' report to bind its data. Rendering happens before the file is opened, so a render error
    ''' writes nothing. FileMode.Create overwrites an existing file at LocalfileName.
    ''' </summary>
    Public Sub ShowReport(ByVal c As CustomerCreditPayment, ByVal LocalfileName As String)
        Me.Show()
        Dim datasource As New ReportDataSource()
        datasource.Name = "WindowsApplication1_CustomerCreditPayment"
        Dim bytes As Byte()
        Dim fs As FileStream

        datasource.Value = c
        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.ReportEmbeddedResource = "WindowsApplication1.Report1.rdlc"
        ReportViewer1.LocalReport.DataSources.Add(datasource)
        Dim mimeType As String = Nothing
        Dim encoding As String = Nothing
        Dim extension As String = Nothing
        Dim streamIds As String() = Nothing
        Dim warnings As Warning() = Nothing
        ' Render fills the Nothing-initialised out parameters, and only the returned PDF bytes are
        ' kept.
        bytes = ReportViewer1.LocalReport.Render("PDF", Nothing, mimeType, encoding, extension, streamIds, warnings)
        fs = New FileStream(LocalfileName, FileMode.Create)
        Using fs
            fs.Write(bytes, 0, bytes.Length)
        End Using
        ReportViewer1.LocalReport.Refresh()
        ReportViewer1.RefreshReport()
        ReportViewer1.ShowExportButton = True
        ReportViewer1.RefreshReport()
    End Sub

    Private Sub ReportViewer1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportViewer1.Load

    End Sub
End Class
