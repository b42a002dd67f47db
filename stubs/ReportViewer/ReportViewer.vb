' Stand-in for the report viewer library (Microsoft.ReportViewer.WinForms), which cannot be had here:
' the viewer control. It shows the processed report's title and rows in a grid on RefreshReport,
' or the processing error in place of the report, and offers an "Export to PDF" button.
Namespace Microsoft.Reporting.WinForms

    Public Class ReportViewer
        Inherits UserControl

        Private ReadOnly _localReport As New LocalReport()
        ''' <summary>
        ''' The toolbar here holds only a PDF export button, while the real viewer's toolbar also
        ''' offers page navigation, zoom, printing, search and export to other formats.
        ''' </summary>
        Private ReadOnly _toolStrip As New ToolStrip()
        Private ReadOnly _exportButton As New ToolStripButton("Export to PDF")
        Private ReadOnly _title As New Label()
        Private ReadOnly _grid As New DataGridView()
        Private ReadOnly _message As New Label()

        Public Sub New()
            _grid.Dock = DockStyle.Fill
            _grid.ReadOnly = True
            _grid.AllowUserToAddRows = False
            _grid.AllowUserToDeleteRows = False
            _grid.RowHeadersVisible = False
            _grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            _title.Dock = DockStyle.Top
            _title.Height = 28
            _title.Font = New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold)
            _title.TextAlign = ContentAlignment.MiddleLeft
            _message.Dock = DockStyle.Fill
            _message.Padding = New Padding(8)
            _message.Visible = False
            AddHandler _grid.CellPainting, AddressOf PaintCell
            _toolStrip.Dock = DockStyle.Top
            _toolStrip.Items.Add(_exportButton)
            AddHandler _exportButton.Click, AddressOf ExportClick
            ' Added in reverse docking order: the grid fills what the strip and the title leave.
            Controls.Add(_grid)
            Controls.Add(_message)
            Controls.Add(_title)
            Controls.Add(_toolStrip)
        End Sub

        Public ReadOnly Property LocalReport As LocalReport
            Get
                Return _localReport
            End Get
        End Property

        Public Property ShowExportButton As Boolean
            Get
                Return _exportButton.Visible
            End Get
            Set(ByVal value As Boolean)
                _exportButton.Visible = value
            End Set
        End Property

        ''' <summary>Processes the local report again and shows it; a processing error is shown instead of the rows.</summary>
        Public Sub RefreshReport()
            ' The report is shown here as a plain grid of the title and rows, while the real
            ' viewer displays the rendered report layout.
            _grid.Rows.Clear()
            _grid.Columns.Clear()
            Dim data As ReportData
            Try
                data = _localReport.Process(New List(Of Warning))
            Catch ex As LocalProcessingException
                _title.Text = ""
                _message.Text = ex.Message & If(ex.InnerException IsNot Nothing, vbCrLf & ex.InnerException.Message, "")
                _message.Visible = True
                _grid.Visible = False
                Return
            End Try
            _message.Visible = False
            _grid.Visible = True
            _title.Text = data.Title
            For Each h In data.Headers
                Dim col As New DataGridViewTextBoxColumn()
                col.HeaderText = h
                col.SortMode = DataGridViewColumnSortMode.NotSortable
                _grid.Columns.Add(col)
            Next
            For Each r In data.Rows
                _grid.Rows.Add(r)
            Next
        End Sub

        ''' <summary>Draws cell text as it is: an ampersand is not a mnemonic prefix.</summary>
        Private Sub PaintCell(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim selected = (e.State And DataGridViewElementStates.Selected) <> 0
            Using back As New SolidBrush(If(selected, e.CellStyle.SelectionBackColor, e.CellStyle.BackColor))
                e.Graphics.FillRectangle(back, e.CellBounds)
            End Using
            e.Paint(e.ClipBounds, DataGridViewPaintParts.Border)
            Dim bounds = Rectangle.Inflate(e.CellBounds, -2, 0)
            TextRenderer.DrawText(e.Graphics, Convert.ToString(e.FormattedValue), e.CellStyle.Font, bounds,
                If(selected, e.CellStyle.SelectionForeColor, e.CellStyle.ForeColor),
                TextFormatFlags.NoPrefix Or TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
            e.Handled = True
        End Sub

        Private Sub ExportClick(ByVal sender As Object, ByVal e As EventArgs)
            Using dlg As New SaveFileDialog()
                dlg.Filter = "PDF (*.pdf)|*.pdf"
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                Try
                    Dim mimeType As String = Nothing, encoding As String = Nothing, extension As String = Nothing
                    Dim streams As String() = Nothing, warnings As Warning() = Nothing
                    IO.File.WriteAllBytes(dlg.FileName, _localReport.Render("PDF", Nothing, mimeType, encoding, extension, streams, warnings))
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Sub
    End Class

End Namespace
