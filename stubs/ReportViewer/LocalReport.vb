' Stand-in for the report viewer library (Microsoft.ReportViewer.WinForms), which cannot be had here:
' a report processed on this machine from an embedded report definition and the data sources given.
Imports System.Reflection

Namespace Microsoft.Reporting.WinForms

    ''' <summary>The processed report: a title, column headers and the rows as text.</summary>
    Friend Class ReportData
        Public Title As String
        Public Headers As String()
        Public ReadOnly Rows As New List(Of String())
    End Class

    Public Class LocalReport
        Private ReadOnly _dataSources As New ReportDataSourceCollection()
        Private _definition As ReportDefinition
        Private _definitionName As String

        Public ReadOnly Property DataSources As ReportDataSourceCollection
            Get
                Return _dataSources
            End Get
        End Property

        ''' <summary>Manifest resource name of the .rdlc, looked up in the entry assembly, then in every loaded one.</summary>
        Public Property ReportEmbeddedResource As String

        ''' <summary>Drops the loaded definition so that the next render reads it again.</summary>
        Public Sub Refresh()
            _definition = Nothing
            _definitionName = Nothing
        End Sub

        ''' <summary>Renders the report. Only "PDF" is supported.</summary>
        Public Function Render(ByVal format As String, ByVal deviceInfo As String, ByRef mimeType As String, ByRef encoding As String, ByRef fileNameExtension As String, ByRef streams As String(), ByRef warnings As Warning()) As Byte()
            ' Only PDF is accepted here and deviceInfo is ignored, while the real LocalReport also
            ' renders formats such as Excel, Word and Image and reads settings such as page size
            ' and margins from deviceInfo.
            If format Is Nothing OrElse Not format.Equals("PDF", StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("Specified argument was out of the range of valid values: rendering format '" & format & "' is not supported.", "format")
            End If
            Dim found As New List(Of Warning)
            Dim data = Process(found)
            Dim bytes = PdfReport.Write(data)
            mimeType = "application/pdf"
            encoding = Nothing
            fileNameExtension = "pdf"
            streams = New String() {}
            warnings = found.ToArray()
            Return bytes
        End Function

        Friend Function Process(ByVal warnings As List(Of Warning)) As ReportData
            Dim def = GetDefinition()
            For Each name In def.DataSetNames
                If _dataSources(name) Is Nothing Then
                    Throw New LocalProcessingException("An error occurred during local report processing.",
                        New InvalidOperationException("A data source instance has not been supplied for the data source '" & name & "'."))
                End If
            Next

            Dim data As New ReportData()
            data.Title = def.Title
            data.Headers = def.Columns.ConvertAll(Function(c) c.Header).ToArray()
            If def.TableDataSet Is Nothing Then Return data

            Dim table As DataTable
            Dim rows As IEnumerable
            Dim value = _dataSources(def.TableDataSet).Value
            If TypeOf value Is DataTable Then
                table = DirectCast(value, DataTable)
                rows = table.Rows
            ElseIf TypeOf value Is DataView Then
                table = DirectCast(value, DataView).Table
                rows = DirectCast(value, DataView)
            ElseIf value Is Nothing Then
                Return data
            Else
                ' Only a DataTable or DataView is read here, while the real library also accepts
                ' an IEnumerable of business objects as a data source value.
                Throw New LocalProcessingException("An error occurred during local report processing.",
                    New NotSupportedException("The data source '" & def.TableDataSet & "' holds a " & value.GetType().FullName & "; a DataTable or DataView is expected."))
            End If

            Dim ordinals(def.Columns.Count - 1) As Integer
            For i = 0 To def.Columns.Count - 1
                ordinals(i) = table.Columns.IndexOf(def.Columns(i).DataField)
                If ordinals(i) < 0 Then
                    warnings.Add(New Warning("rsMissingFieldInDataSet", "The data set '" & def.TableDataSet & "' contains no field '" & def.Columns(i).DataField & "'.", def.Columns(i).Header, "Textbox", Severity.Warning))
                End If
            Next
            For Each item In rows
                Dim row As DataRow = If(TypeOf item Is DataRowView, DirectCast(item, DataRowView).Row, DirectCast(item, DataRow))
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim cells(def.Columns.Count - 1) As String
                For i = 0 To cells.Length - 1
                    cells(i) = If(ordinals(i) < 0 OrElse row.IsNull(ordinals(i)), "", Convert.ToString(row(ordinals(i))))
                Next
                data.Rows.Add(cells)
            Next
            Return data
        End Function

        Private Function GetDefinition() As ReportDefinition
            Dim name = ReportEmbeddedResource
            If String.IsNullOrEmpty(name) Then
                Throw New LocalProcessingException("An error occurred during local report processing.",
                    New InvalidOperationException("The report definition for report '' has not been specified."))
            End If
            If _definition IsNot Nothing AndAlso _definitionName = name Then Return _definition

            Dim candidates As New List(Of Assembly)
            Dim entry = Assembly.GetEntryAssembly()
            If entry IsNot Nothing Then candidates.Add(entry)
            candidates.AddRange(AppDomain.CurrentDomain.GetAssemblies())
            For Each asm In candidates
                If asm.IsDynamic Then Continue For
                Using s = asm.GetManifestResourceStream(name)
                    If s IsNot Nothing Then
                        _definition = ReportDefinition.Load(s)
                        _definitionName = name
                        Return _definition
                    End If
                End Using
            Next
            Throw New LocalProcessingException("An error occurred during local report processing.",
                New InvalidOperationException("The report definition for report '" & name & "' has not been specified: no loaded assembly embeds a resource of that name."))
        End Function
    End Class

End Namespace
