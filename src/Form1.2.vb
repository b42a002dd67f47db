' Renders a CustomerCreditPayment through the embedded Report1.rdlc local report, writes the
' result to a PDF file and shows the report in the viewer.
Imports System.IO
Imports Microsoft.Reporting.WinForms

Public Class Form1
    Private m_Reportdatasource1 As Object
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub ShowReport(ByVal c As CustomerCreditPayment, ByVal LocalfileName As String)
        Me.Show()
        Dim m_Reportdatasource1 = New Microsoft.Reporting.WinForms.ReportDataSource()
        ' This name must match the dataset name in the report definition, or rendering fails for a
        ' missing data source.
        m_Reportdatasource1.Name = "WindowsApplication1_CustomerCreditPayment"
        m_Reportdatasource1.Value = c
        ' Clearing first stops repeated calls from stacking data sources.
        ReportViewer1.LocalReport.DataSources.Clear()
        ReportViewer1.LocalReport.ReportEmbeddedResource = "WindowsApplication1.Report1.rdlc"
        ReportViewer1.LocalReport.DataSources.Add(m_Reportdatasource1)
        Dim mimeType As String = Nothing
        Dim encoding As String = Nothing
        Dim fileNameExtension As String = Nothing
        Dim streams As String() = Nothing
        Dim warnings As Warning() = Nothing
        ' Render fills the ByRef outputs, and only the bytes are used. FileMode.Create overwrites
        ' any existing file at LocalfileName.
        Dim bytes As Byte() = ReportViewer1.LocalReport.Render("PDF", Nothing, mimeType, encoding, fileNameExtension, streams, warnings)
        Dim filepath As String = LocalfileName
        Using fs As New FileStream(filepath, FileMode.Create)
            fs.Write(bytes, 0, bytes.Length)
        End Using
        ReportViewer1.LocalReport.Refresh()
        Me.ReportViewer1.RefreshReport()
        Me.ReportViewer1.ShowExportButton = True
        Me.ReportViewer1.RefreshReport()
    End Sub

    Private Sub ReportViewer1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportViewer1.Load

    End Sub
End Class
