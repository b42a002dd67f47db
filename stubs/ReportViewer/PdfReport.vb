' Stand-in for the report viewer library (Microsoft.ReportViewer.WinForms), which cannot be had here:
' writes a processed report as a plain PDF 1.4 file (landscape A4, Helvetica, a table of the rows,
' as many pages as the rows need).
Imports System.IO
Imports System.Text

Namespace Microsoft.Reporting.WinForms

    Friend Class PdfReport
        Private Const PageW As Double = 842, PageH As Double = 595, Margin As Double = 36
        Private Const FontSize As Double = 8, LineH As Double = 10, Pad As Double = 3, TitleSize As Double = 14

        ' Helvetica advance widths (1/1000 em) for characters 32..126.
        Private Shared ReadOnly Widths As Integer() = {
            278, 278, 355, 556, 556, 889, 667, 191, 333, 333, 389, 584, 278, 333, 278, 278,
            556, 556, 556, 556, 556, 556, 556, 556, 556, 556, 278, 278, 584, 584, 584, 556,
            1015, 667, 667, 722, 722, 667, 611, 778, 722, 278, 500, 667, 556, 833, 722, 778,
            667, 778, 722, 667, 611, 722, 667, 944, 667, 667, 611, 278, 278, 278, 469, 556,
            333, 556, 556, 500, 556, 556, 278, 556, 556, 222, 222, 500, 222, 833, 556, 556,
            556, 556, 333, 500, 278, 556, 500, 722, 500, 500, 500, 334, 260, 334, 584}

        ''' <summary>
        ''' Pages here are always landscape A4 with Helvetica text. The processed rows go into one
        ''' plain table, with a "Page x of y" footer on every page. The real renderer takes page
        ''' size, fonts, layout and any page footer from the report definition and from deviceInfo.
        ''' </summary>
        Public Shared Function Write(ByVal data As ReportData) As Byte()
            Dim n = data.Headers.Length
            Dim colW = ColumnWidths(data)

            ' Lay the rows out in lines, then cut them into pages.
            Dim top = PageH - Margin - TitleSize - 10
            Dim bottom = Margin + 16
            Dim headerLines = WrapRow(data.Headers, colW)
            Dim bodyTop = top - headerLines.Max(Function(c) c.Count) * LineH - 4
            Dim pages As New List(Of List(Of List(Of String)()))
            Dim current As New List(Of List(Of String)())
            Dim y = bodyTop
            For Each r In data.Rows
                Dim cells = WrapRow(r, colW)
                Dim h = Math.Max(1, cells.Max(Function(c) c.Count)) * LineH + 2
                If y - h < bottom AndAlso current.Count > 0 Then
                    pages.Add(current)
                    current = New List(Of List(Of String)())
                    y = bodyTop
                End If
                current.Add(cells)
                y -= h
            Next
            pages.Add(current)

            Dim contents As New List(Of String)
            For p = 0 To pages.Count - 1
                Dim sb As New StringBuilder()
                If data.Title <> "" Then Text(sb, "F2", TitleSize, Margin, PageH - Margin - TitleSize, data.Title)
                DrawRow(sb, headerLines, colW, top)
                Rule(sb, bodyTop + 2, 0.8)
                y = bodyTop
                For Each cells In pages(p)
                    DrawRow(sb, cells, colW, y)
                    y -= Math.Max(1, cells.Max(Function(c) c.Count)) * LineH + 2
                Next
                Rule(sb, y + 2, 0.4)
                Dim footer = "Page " & (p + 1) & " of " & pages.Count
                Text(sb, "F1", FontSize, PageW - Margin - TextWidth(footer), Margin, footer)
                contents.Add(sb.ToString())
            Next
            Return Assemble(contents)
        End Function

        Private Shared Sub DrawRow(ByVal sb As StringBuilder, ByVal cells As List(Of String)(), ByVal colW As Double(), ByVal y As Double)
            Dim x = Margin
            For i = 0 To cells.Length - 1
                For l = 0 To cells(i).Count - 1
                    Text(sb, "F1", FontSize, x + Pad, y - FontSize - l * LineH, cells(i)(l))
                Next
                x += colW(i)
            Next
        End Sub

        Private Shared Sub Text(ByVal sb As StringBuilder, ByVal font As String, ByVal size As Double, ByVal x As Double, ByVal y As Double, ByVal s As String)
            If s = "" Then Return
            sb.Append("BT /").Append(font).Append(" ").Append(Num(size)).Append(" Tf ").Append(Num(x)).Append(" ").Append(Num(y)).Append(" Td (")
            For Each ch In s
                Dim c = WinAnsi(ch)
                If c = AscW("("c) OrElse c = AscW(")"c) OrElse c = AscW("\"c) Then sb.Append("\"c)
                sb.Append(ChrW(c))
            Next
            sb.Append(") Tj ET").Append(vbLf)
        End Sub

        Private Shared Sub Rule(ByVal sb As StringBuilder, ByVal y As Double, ByVal width As Double)
            sb.Append(Num(width)).Append(" w ").Append(Num(Margin)).Append(" ").Append(Num(y)).Append(" m ").Append(Num(PageW - Margin)).Append(" ").Append(Num(y)).Append(" l S").Append(vbLf)
        End Sub

        ''' <summary>Natural widths when they fit the page; otherwise narrow columns keep theirs and the wide ones share the rest.</summary>
        Private Shared Function ColumnWidths(ByVal data As ReportData) As Double()
            Dim n = data.Headers.Length
            Dim natural(n - 1) As Double
            For i = 0 To n - 1
                natural(i) = TextWidth(data.Headers(i))
                For Each r In data.Rows
                    natural(i) = Math.Max(natural(i), TextWidth(r(i)))
                Next
                natural(i) = Math.Max(natural(i) + 2 * Pad, 24)
            Next
            Dim avail = PageW - 2 * Margin
            If natural.Sum() <= avail Then Return natural
            Dim result(n - 1) As Double
            Dim fixedCols As New HashSet(Of Integer)
            Do
                Dim left = avail - fixedCols.Sum(Function(i) natural(i))
                Dim share = left / (n - fixedCols.Count)
                Dim added = False
                For i = 0 To n - 1
                    If Not fixedCols.Contains(i) AndAlso natural(i) <= share Then fixedCols.Add(i) : added = True
                Next
                If Not added Then
                    For i = 0 To n - 1
                        result(i) = If(fixedCols.Contains(i), natural(i), share)
                    Next
                    Return result
                End If
            Loop
        End Function

        Private Shared Function WrapRow(ByVal cells As String(), ByVal colW As Double()) As List(Of String)()
            Dim result(cells.Length - 1) As List(Of String)
            For i = 0 To cells.Length - 1
                result(i) = Wrap(If(cells(i), ""), colW(i) - 2 * Pad)
            Next
            Return result
        End Function

        ''' <summary>Breaks text into lines no wider than width, at spaces where it can, inside a word where it must.</summary>
        Private Shared Function Wrap(ByVal s As String, ByVal width As Double) As List(Of String)
            Dim lines As New List(Of String)
            For Each para In s.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ChrW(10))
                Dim line = ""
                For Each word In para.Split(" "c)
                    Dim candidate = If(line = "", word, line & " " & word)
                    If TextWidth(candidate) <= width + 0.01 Then line = candidate : Continue For
                    If line <> "" Then lines.Add(line)
                    line = ""
                    For Each ch In word
                        If line <> "" AndAlso TextWidth(line & ch) > width + 0.01 Then lines.Add(line) : line = ""
                        line &= ch
                    Next
                Next
                lines.Add(line)
            Next
            Return lines
        End Function

        Private Shared Function TextWidth(ByVal s As String) As Double
            Dim total = 0
            For Each ch In If(s, "")
                Dim c = AscW(ch)
                total += If(c >= 32 AndAlso c <= 126, Widths(c - 32), 556)
            Next
            Return total * FontSize / 1000.0
        End Function

        ''' <summary>The WinAnsiEncoding byte for a character ('?' when it has none).</summary>
        Private Shared Function WinAnsi(ByVal ch As Char) As Integer
            Dim c = AscW(ch)
            If (c >= 32 AndAlso c <= 126) OrElse (c >= 160 AndAlso c <= 255) Then Return c
            Select Case c
                Case &H20AC : Return 128
                Case &H2018 : Return 145
                Case &H2019 : Return 146
                Case &H201C : Return 147
                Case &H201D : Return 148
                Case &H2013 : Return 150
                Case &H2014 : Return 151
                Case 9 : Return 32
            End Select
            Return AscW("?"c)
        End Function

        Private Shared Function Num(ByVal d As Double) As String
            Return Math.Round(d, 2).ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Catalog, page tree, two fonts, then a page and a content stream per page, and the xref table.</summary>
        Private Shared Function Assemble(ByVal contents As List(Of String)) As Byte()
            Dim objs As New List(Of String)
            Dim kids As New StringBuilder()
            For p = 0 To contents.Count - 1
                kids.Append(5 + 2 * p).Append(" 0 R ")
            Next
            objs.Add("<< /Type /Catalog /Pages 2 0 R >>")
            objs.Add("<< /Type /Pages /Kids [" & kids.ToString().Trim() & "] /Count " & contents.Count & " >>")
            objs.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            objs.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>")
            For p = 0 To contents.Count - 1
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & Num(PageW) & " " & Num(PageH) & "] /Resources << /Font << /F1 3 0 R /F2 4 0 R >> >> /Contents " & (6 + 2 * p) & " 0 R >>")
                objs.Add("<< /Length " & contents(p).Length & " >>" & vbLf & "stream" & vbLf & contents(p) & "endstream")
            Next

            Dim ms As New MemoryStream()
            Dim put = Sub(s As String)
                          Dim b(s.Length - 1) As Byte
                          For i = 0 To s.Length - 1
                              b(i) = CByte(AscW(s(i)) And &HFF)
                          Next
                          ms.Write(b, 0, b.Length)
                      End Sub
            put("%PDF-1.4" & vbLf & "%" & ChrW(226) & ChrW(227) & ChrW(207) & ChrW(211) & vbLf)
            Dim offsets As New List(Of Long)
            For i = 0 To objs.Count - 1
                offsets.Add(ms.Position)
                put((i + 1) & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref = ms.Position
            Dim sb As New StringBuilder()
            sb.Append("xref" & vbLf & "0 " & (objs.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                sb.Append(o.ToString("0000000000")).Append(" 00000 n " & vbLf)
            Next
            sb.Append("trailer" & vbLf & "<< /Size " & (objs.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            put(sb.ToString())
            Return ms.ToArray()
        End Function
    End Class

End Namespace
