' Stand-in for the report viewer library (Microsoft.ReportViewer.WinForms), which cannot be had here:
' reads the parts of a report definition (.rdlc XML, 2005 or 2008 schema) that this renderer uses:
' the DataSet names and fields, the columns of the first table and a title text box.
Imports System.Xml
Imports System.Text.RegularExpressions

Namespace Microsoft.Reporting.WinForms

    Friend Class ReportColumn
        Public Header As String
        Public DataField As String
    End Class

    Friend Class ReportDefinition
        ''' <summary>Names of every DataSet the definition declares.</summary>
        Public ReadOnly DataSetNames As New List(Of String)
        ''' <summary>The DataSet the table (or, with no table, the first DataSet) reads.</summary>
        Public TableDataSet As String
        Public Title As String = ""
        Public ReadOnly Columns As New List(Of ReportColumn)

        Private Shared ReadOnly FieldExpr As New Regex("^\s*=\s*Fields!(\w+)\.Value\s*$", RegexOptions.IgnoreCase)

        Public Shared Function Load(ByVal stream As IO.Stream) As ReportDefinition
            Dim doc As New XmlDocument()
            doc.XmlResolver = Nothing
            doc.Load(stream)
            Dim def As New ReportDefinition()

            ' Field name -> DataField, per DataSet.
            Dim fieldsOf As New Dictionary(Of String, List(Of KeyValuePair(Of String, String)))(StringComparer.OrdinalIgnoreCase)
            For Each ds As XmlElement In Elements(doc.DocumentElement, "DataSet")
                If ds.ParentNode Is Nothing OrElse ds.ParentNode.LocalName <> "DataSets" Then Continue For
                Dim name = ds.GetAttribute("Name")
                def.DataSetNames.Add(name)
                Dim fields As New List(Of KeyValuePair(Of String, String))
                For Each f As XmlElement In Elements(ds, "Field")
                    Dim dataField = ChildText(f, "DataField")
                    If dataField = "" Then dataField = f.GetAttribute("Name")
                    fields.Add(New KeyValuePair(Of String, String)(f.GetAttribute("Name"), dataField))
                Next
                fieldsOf(name) = fields
            Next
            If def.DataSetNames.Count > 0 Then def.TableDataSet = def.DataSetNames(0)

            Dim table As XmlElement = Nothing
            ' Only the first Tablix or Table found is read here, while the real library renders
            ' every table of the report.
            For Each el As XmlElement In Elements(doc.DocumentElement, "*")
                If el.LocalName = "Tablix" OrElse el.LocalName = "Table" Then table = el : Exit For
            Next

            If table IsNot Nothing Then
                Dim tableDs = ChildText(table, "DataSetName")
                If tableDs <> "" Then def.TableDataSet = tableDs
                Dim fields As List(Of KeyValuePair(Of String, String)) = Nothing
                fieldsOf.TryGetValue(If(def.TableDataSet, ""), fields)

                ' Rows in document order; the detail row is the first that shows fields, the header the row before it.
                Dim rows As New List(Of List(Of String))
                For Each r As XmlElement In Elements(table, "*")
                    If r.LocalName <> "TablixRow" AndAlso r.LocalName <> "TableRow" Then Continue For
                    Dim cells As New List(Of String)
                    For Each tb As XmlElement In Elements(r, "Textbox")
                        cells.Add(TextboxValue(tb))
                    Next
                    rows.Add(cells)
                Next
                ' Only cells that are exactly =Fields!Name.Value become columns here, and any
                ' other expression in the row is dropped, while the real library evaluates every
                ' expression in the definition.
                Dim detail = rows.FindIndex(Function(cells) cells.Exists(Function(v) FieldExpr.IsMatch(v)))
                If detail >= 0 Then
                    Dim header As List(Of String) = If(detail > 0, rows(detail - 1), Nothing)
                    For i = 0 To rows(detail).Count - 1
                        Dim m = FieldExpr.Match(rows(detail)(i))
                        If Not m.Success Then Continue For
                        Dim fieldName = m.Groups(1).Value
                        Dim dataField = fieldName
                        If fields IsNot Nothing Then
                            For Each kv In fields
                                If String.Equals(kv.Key, fieldName, StringComparison.OrdinalIgnoreCase) Then dataField = kv.Value
                            Next
                        End If
                        Dim headerText = fieldName
                        If header IsNot Nothing AndAlso i < header.Count AndAlso Not header(i).StartsWith("=") Then headerText = header(i)
                        def.Columns.Add(New ReportColumn With {.Header = headerText, .DataField = dataField})
                    Next
                End If
            End If

            ' No table (or no field cells in it): every field of the DataSet, in order.
            If def.Columns.Count = 0 AndAlso def.TableDataSet IsNot Nothing AndAlso fieldsOf.ContainsKey(def.TableDataSet) Then
                For Each kv In fieldsOf(def.TableDataSet)
                    def.Columns.Add(New ReportColumn With {.Header = kv.Key, .DataField = kv.Value})
                Next
            End If

            ' Title: the first text box outside any table with a literal value.
            For Each tb As XmlElement In Elements(doc.DocumentElement, "Textbox")
                If InsideTable(tb) Then Continue For
                Dim v = TextboxValue(tb).Trim()
                If v <> "" AndAlso Not v.StartsWith("=") Then def.Title = v : Exit For
            Next
            Return def
        End Function

        Private Shared Function Elements(ByVal root As XmlElement, ByVal localName As String) As List(Of XmlElement)
            Dim result As New List(Of XmlElement)
            For Each n As XmlNode In root.GetElementsByTagName("*")
                If localName = "*" OrElse n.LocalName = localName Then result.Add(DirectCast(n, XmlElement))
            Next
            Return result
        End Function

        Private Shared Function ChildText(ByVal el As XmlElement, ByVal localName As String) As String
            For Each n As XmlNode In el.ChildNodes
                If n.NodeType = XmlNodeType.Element AndAlso n.LocalName = localName Then Return n.InnerText.Trim()
            Next
            Return ""
        End Function

        ''' <summary>2008: the TextRun values joined; 2005: the Value child.</summary>
        Private Shared Function TextboxValue(ByVal tb As XmlElement) As String
            Dim runs = Elements(tb, "TextRun")
            If runs.Count > 0 Then
                Dim sb As New Text.StringBuilder()
                For Each run In runs
                    sb.Append(ChildText(run, "Value"))
                Next
                Return sb.ToString()
            End If
            Return ChildText(tb, "Value")
        End Function

        Private Shared Function InsideTable(ByVal el As XmlNode) As Boolean
            Dim p = el.ParentNode
            While p IsNot Nothing
                If p.LocalName = "Tablix" OrElse p.LocalName = "Table" Then Return True
                p = p.ParentNode
            End While
            Return False
        End Function
    End Class

End Namespace
