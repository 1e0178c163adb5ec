' Stand-in for Telerik Reporting (not to be had here): writes laid-out pages as a plain Word
' (DOCX) file, text on one line of a page as one paragraph (tab-separated), or as an Excel (XLSX)
' sheet through EPPlus, a row per line of text boxes and a cell per text box.
Imports System.IO.Compression
Imports System.Security

Namespace Telerik.Reporting.Processing

    Friend Class OfficeOutput

        ''' <summary>The texts of each visual line, top to bottom, left to right.</summary>
        Private Shared Function Lines(pages As List(Of LaidOutPage)) As List(Of List(Of String))
            Dim result As New List(Of List(Of String))
            For Each page In pages
                ' Only text primitives reach the Word body, so fills, lines, polygons and images
                ' are left out, whereas Telerik Reporting's DOCX rendering also writes the
                ' report's pictures.
                Dim texts = page.Prims.Where(Function(p) p.Kind = PrimKind.Text).OrderBy(Function(p) Math.Round(p.Y)).ThenBy(Function(p) p.X).ToList()
                Dim current As List(Of String) = Nothing
                Dim currentY As Double = Double.MinValue
                For Each t In texts
                    If current Is Nothing OrElse t.Y - currentY > t.H / 2 Then
                        current = New List(Of String)
                        result.Add(current)
                        currentY = t.Y
                    End If
                    current.Add(t.Text)
                Next
            Next
            Return result
        End Function

        Private Shared Sub AddEntry(zip As ZipArchive, name As String, content As String)
            Using w As New IO.StreamWriter(zip.CreateEntry(name).Open(), New Text.UTF8Encoding(False))
                w.Write(content)
            End Using
        End Sub

        Private Shared Function Zip(parts As Dictionary(Of String, String)) As Byte()
            Using ms As New IO.MemoryStream
                Using archive As New ZipArchive(ms, ZipArchiveMode.Create, True)
                    For Each part In parts
                        AddEntry(archive, part.Key, part.Value)
                    Next
                End Using
                Return ms.ToArray()
            End Using
        End Function

        Private Const Xml As String = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>"

        Public Shared Function WriteDocx(pages As List(Of LaidOutPage)) As Byte()
            Dim body As New Text.StringBuilder
            For Each line In Lines(pages)
                body.Append("<w:p><w:r>")
                For i = 0 To line.Count - 1
                    If i > 0 Then body.Append("<w:tab/>")
                    body.Append("<w:t xml:space=""preserve"">").Append(SecurityElement.Escape(line(i))).Append("</w:t>")
                Next
                body.Append("</w:r></w:p>")
            Next
            Return Zip(New Dictionary(Of String, String) From {
                {"[Content_Types].xml", Xml & "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/></Types>"},
                {"_rels/.rels", Xml & "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/></Relationships>"},
                {"word/document.xml", Xml & "<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body>" & body.ToString() & "</w:body></w:document>"}})
        End Function

        ''' <summary>
        ''' One worksheet: a row per line of text boxes that share their top, a cell per text box
        ''' (its whole text), a column per left edge, so header cells stand above their values.
        ''' Numbers and dates keep their type, with the text box's format as the number format.
        ''' </summary>
        Public Shared Function WriteXlsx(pages As List(Of LaidOutPage)) As Byte()
            Dim cells As New List(Of Prim)
            Dim top As Double = 0
            For Each page In pages
                cells.AddRange(page.Prims.Where(Function(p) p.Kind = PrimKind.Cell).Select(Function(p) p.Moved(0, top)))
                top += page.Height
            Next
            Dim lefts = cells.Select(Function(p) Math.Round(p.X)).Distinct().OrderBy(Function(x) x).ToList()
            Using package As New OfficeOpenXml.ExcelPackage
                Dim sheet = package.Workbook.Worksheets.Add("Report")
                Dim r = 0
                Dim rowY As Double = Double.MinValue
                For Each cell In cells.OrderBy(Function(p) p.Y).ThenBy(Function(p) p.X)
                    If cell.Y - rowY >= 1 Then
                        r += 1
                        rowY = cell.Y
                    End If
                    Dim c = lefts.IndexOf(Math.Round(cell.X)) + 1
                    Dim target = sheet.Cells(r, c)
                    If target.Value IsNot Nothing Then
                        target.Value = target.Text & " " & cell.Text
                    Else
                        SetValue(target, cell)
                    End If
                    target.Style.Font.Bold = cell.Font.Bold
                    If cell.Text.Contains(vbLf) Then target.Style.WrapText = True
                    sheet.Column(c).Width = Math.Max(sheet.Column(c).Width, Math.Min(100, cell.W / 5.25))
                Next
                Return package.GetAsByteArray()
            End Using
        End Function

        ''' <summary>A number or date as itself where the box shows it alone ("{0}" or "{0:spec}"), else the text.</summary>
        Private Shared Sub SetValue(target As OfficeOpenXml.ExcelRange, cell As Prim)
            Dim spec = Text.RegularExpressions.Regex.Match(If(cell.Format, "{0}"), "^\{0(?::([^}]*))?\}$")
            Dim v = cell.Value
            Dim isNumber = TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse
                           TypeOf v Is Decimal OrElse TypeOf v Is Double OrElse TypeOf v Is Single
            If Not spec.Success OrElse Not (isNumber OrElse TypeOf v Is DateTime) Then
                target.Value = cell.Text
                Return
            End If
            target.Value = v
            Dim f = spec.Groups(1).Value
            If TypeOf v Is DateTime Then
                target.Style.Numberformat.Format = If(f = "", If(CDate(v).TimeOfDay = TimeSpan.Zero, "dd/mm/yyyy", "dd/mm/yyyy hh:mm"), f.ToLowerInvariant().Replace("tt", "AM/PM"))
                Return
            End If
            Dim standard = Text.RegularExpressions.Regex.Match(f, "^([NnFfCcPp])(\d*)$")
            If standard.Success Then
                Dim kind = standard.Groups(1).Value.ToUpperInvariant()
                Dim decimals = If(standard.Groups(2).Value = "", 2, CInt(standard.Groups(2).Value))
                Dim whole = If(kind = "F", "0", If(kind = "C", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol, "") & "#,##0")
                target.Style.Numberformat.Format = whole & If(decimals > 0, "." & New String("0"c, decimals), "") & If(kind = "P", "%", "")
            ElseIf f <> "" AndAlso Not f.Any(AddressOf Char.IsLetter) Then
                target.Style.Numberformat.Format = f
            End If
        End Sub

    End Class

End Namespace
