' Stand-in for Telerik Reporting (not to be had here): writes laid-out pages as a plain Word
' (DOCX) or Excel (XLSX) file. Text on one line of a page becomes one paragraph (tab-separated) or
' one worksheet row (a cell per text box).
Imports System.IO.Compression
Imports System.Security

Namespace Telerik.Reporting.Processing

    Friend Class OfficeOutput

        ''' <summary>The texts of each visual line, top to bottom, left to right.</summary>
        Private Shared Function Lines(pages As List(Of LaidOutPage)) As List(Of List(Of String))
            Dim result As New List(Of List(Of String))
            For Each page In pages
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

        Public Shared Function WriteXlsx(pages As List(Of LaidOutPage)) As Byte()
            Dim rows As New Text.StringBuilder
            Dim r = 0
            For Each line In Lines(pages)
                r += 1
                rows.Append($"<row r=""{r}"">")
                For c = 0 To line.Count - 1
                    rows.Append($"<c r=""{ColumnName(c)}{r}"" t=""inlineStr""><is><t xml:space=""preserve"">{SecurityElement.Escape(line(c))}</t></is></c>")
                Next
                rows.Append("</row>")
            Next
            Return Zip(New Dictionary(Of String, String) From {
                {"[Content_Types].xml", Xml & "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>"},
                {"_rels/.rels", Xml & "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""xl/workbook.xml""/></Relationships>"},
                {"xl/workbook.xml", Xml & "<workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""Report"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>"},
                {"xl/_rels/workbook.xml.rels", Xml & "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>"},
                {"xl/worksheets/sheet1.xml", Xml & "<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData>" & rows.ToString() & "</sheetData></worksheet>"}})
        End Function

        Private Shared Function ColumnName(index As Integer) As String
            Dim name = ""
            index += 1
            While index > 0
                Dim m = (index - 1) Mod 26
                name = ChrW(65 + m) & name
                index = (index - m - 1) \ 26
            End While
            Return name
        End Function
    End Class

End Namespace
