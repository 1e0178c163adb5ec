' Stand-in for Telerik Reporting (not to be had here): writes laid-out pages as a PDF through
' PDFsharp, and measures text with PDFsharp's font metrics for the layout. Fonts come from the
' machine's TrueType files (Windows fonts, else DejaVu / Liberation under /usr/share/fonts); text
' is written WinAnsi-encoded.
Imports System.Drawing
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace Telerik.Reporting.Processing

    ''' <summary>Maps every family the reports ask for onto a sans-serif TrueType file found here.</summary>
    Friend Class MachineFontResolver
        Implements IFontResolver

        Private Shared ReadOnly Candidates As New Dictionary(Of String, String()) From {
            {"", {"arial.ttf", "LiberationSans-Regular.ttf", "DejaVuSans.ttf"}},
            {"b", {"arialbd.ttf", "LiberationSans-Bold.ttf", "DejaVuSans-Bold.ttf"}},
            {"i", {"ariali.ttf", "LiberationSans-Italic.ttf", "DejaVuSans-Oblique.ttf"}},
            {"bi", {"arialbi.ttf", "LiberationSans-BoldItalic.ttf", "DejaVuSans-BoldOblique.ttf"}}}

        Private Shared _files As Dictionary(Of String, String)

        Private Shared Function FontFiles() As Dictionary(Of String, String)
            If _files Is Nothing Then
                Dim files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim dirs = {System.IO.Path.Combine(If(Environment.GetEnvironmentVariable("WINDIR"), "C:\Windows"), "Fonts"), "/usr/share/fonts", "/usr/local/share/fonts",
                            System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts")}
                For Each d In dirs.Where(Function(x) System.IO.Directory.Exists(x))
                    For Each f In System.IO.Directory.EnumerateFiles(d, "*.ttf", System.IO.SearchOption.AllDirectories)
                        If Not files.ContainsKey(System.IO.Path.GetFileName(f)) Then files(System.IO.Path.GetFileName(f)) = f
                    Next
                Next
                _files = files
            End If
            Return _files
        End Function

        ''' <summary>
        ''' The family name is ignored. Every family is drawn from the same sans-serif file, chosen
        ''' only by bold and italic, and when none of the candidate files exist, from whichever
        ''' TrueType file is listed first. Telerik Reporting instead draws text in the font family
        ''' the report item names.
        ''' </summary>
        Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim key = If(isBold, "b", "") & If(isItalic, "i", "")
            For Each name In Candidates(key).Concat(Candidates(""))
                If FontFiles().ContainsKey(name) Then Return New FontResolverInfo(name)
            Next
            Dim any = FontFiles().Keys.FirstOrDefault()
            If any Is Nothing Then Throw New InvalidOperationException("No TrueType font was found on this machine for the PDF output.")
            Return New FontResolverInfo(any)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return System.IO.File.ReadAllBytes(FontFiles()(faceName))
        End Function

        Private Shared ReadOnly Lock As New Object

        Public Shared Sub Install()
            SyncLock Lock
                If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New MachineFontResolver
            End SyncLock
        End Sub
    End Class

    Friend Class PdfOutput
        Implements ITextMeasurer

        Private ReadOnly _fonts As New Dictionary(Of String, XFont)
        Private ReadOnly _measure As XGraphics

        Public Sub New()
            MachineFontResolver.Install()
            _measure = XGraphics.CreateMeasureContext(New XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards)
        End Sub

        Friend Function XFontOf(font As FontSpec) As XFont
            Dim key = $"{font.Name}|{font.Size}|{font.Bold}|{font.Italic}|{font.Underline}"
            Dim result As XFont = Nothing
            If Not _fonts.TryGetValue(key, result) Then
                Dim style = XFontStyleEx.Regular
                If font.Bold Then style = style Or XFontStyleEx.Bold
                If font.Italic Then style = style Or XFontStyleEx.Italic
                If font.Underline Then style = style Or XFontStyleEx.Underline
                result = New XFont(If(font.Name, "Arial"), font.Size, style, New XPdfFontOptions(PdfFontEncoding.WinAnsi))
                _fonts(key) = result
            End If
            Return result
        End Function

        Public Function MeasureWidth(text As String, font As FontSpec) As Double Implements ITextMeasurer.MeasureWidth
            Return _measure.MeasureString(text, XFontOf(font)).Width
        End Function

        Public Function LineHeight(font As FontSpec) As Double Implements ITextMeasurer.LineHeight
            Return XFontOf(font).GetHeight()
        End Function

        Private Shared Function XColorOf(c As Color) As XColor
            Return XColor.FromArgb(c.A, c.R, c.G, c.B)
        End Function

        Public Function Write(pages As List(Of LaidOutPage), title As String) As Byte()
            Using document As New PdfDocument
                document.Info.Title = If(title, "Report")
                For Each laid In pages
                    Dim page = document.AddPage()
                    page.Width = XUnit.FromPoint(laid.Width)
                    page.Height = XUnit.FromPoint(laid.Height)
                    Using gfx = XGraphics.FromPdfPage(page)
                        For Each p In laid.Prims
                            Draw(gfx, p)
                        Next
                    End Using
                Next
                Using ms As New System.IO.MemoryStream
                    document.Save(ms, False)
                    Return ms.ToArray()
                End Using
            End Using
        End Function

        Private Sub Draw(gfx As XGraphics, p As Prim)
            Select Case p.Kind
                Case PrimKind.Fill
                    gfx.DrawRectangle(New XSolidBrush(XColorOf(p.Color)), p.X, p.Y, p.W, p.H)
                Case PrimKind.Line
                    Dim pen As New XPen(XColorOf(p.Color), p.LineWidth)
                    If p.Dashed Then pen.DashStyle = XDashStyle.Dash
                    gfx.DrawLine(pen, p.X, p.Y, p.X2, p.Y2)
                Case PrimKind.Polygon
                    gfx.DrawPolygon(New XSolidBrush(XColorOf(p.Color)), p.Points.Select(Function(pt) New XPoint(pt.X, pt.Y)).ToArray(), XFillMode.Winding)
                Case PrimKind.Text
                    Dim format = If(p.Align = Drawing.HorizontalAlign.Center, XStringFormats.TopCenter, If(p.Align = Drawing.HorizontalAlign.Right, XStringFormats.TopRight, XStringFormats.TopLeft))
                    gfx.DrawString(p.Text, XFontOf(p.Font), New XSolidBrush(XColorOf(p.Color)), New XRect(p.X, p.Y, p.W, p.H), format)
                Case PrimKind.Image
                    Dim png As New System.IO.MemoryStream
                    p.Image.Save(png, Imaging.ImageFormat.Png)
                    png.Position = 0
                    Using img = XImage.FromStream(png)
                        gfx.DrawImage(img, p.X, p.Y, p.W, p.H)
                    End Using
            End Select
        End Sub
    End Class

End Namespace
