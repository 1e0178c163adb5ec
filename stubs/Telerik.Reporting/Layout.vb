' Stand-in for Telerik Reporting (not to be had here): lays a report out on pages. Sections become
' bands (one per data row for details, one per group for group headers and footers), sub-reports
' are laid out inline, items that grow push the items below them down, and bands are cut into
' pages between the page header and footer (continuous paper, and the Excel sheet: one page as
' long as its content). The result is a list of plain drawing primitives that
' the PDF, Office and screen outputs draw.
Imports System.Drawing
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Telerik.Reporting.Drawing

Namespace Telerik.Reporting.Processing

    Friend Enum PrimKind
        Text
        Fill
        Line
        Image
        Polygon
        ''' <summary>A text box as one table cell (Excel): its whole text and its value; not drawn.</summary>
        Cell
    End Enum

    Friend Class FontSpec
        Public Name As String = "Arial"
        Public Size As Double = 8
        Public Bold As Boolean
        Public Italic As Boolean
        Public Underline As Boolean
    End Class

    ''' <summary>One drawing operation, in points from the top left of its band or page.</summary>
    Friend Class Prim
        Public Kind As PrimKind
        Public X, Y, W, H As Double
        Public X2, Y2 As Double
        Public Text As String
        Public Font As FontSpec
        Public Color As Color
        Public Align As HorizontalAlign
        Public LineWidth As Double = 0.75
        Public Dashed As Boolean
        Public Image As Image
        Public Points As PointF()
        Public Value As Object
        Public Format As String

        Public Function Moved(dx As Double, dy As Double) As Prim
            Dim p = CType(MemberwiseClone(), Prim)
            p.X += dx : p.Y += dy : p.X2 += dx : p.Y2 += dy
            If Points IsNot Nothing Then p.Points = Points.Select(Function(pt) New PointF(CSng(pt.X + dx), CSng(pt.Y + dy))).ToArray()
            Return p
        End Function
    End Class

    Friend Class Band
        Public Height As Double
        Public ReadOnly Prims As New List(Of Prim)
        Public PageBreakBefore As Boolean
        Public PageBreakAfter As Boolean
        ''' <summary>Group headers printed again at the top of a page that starts inside their group.</summary>
        Public RepeatHeaders As New List(Of Band)
    End Class

    Friend Class LaidOutPage
        Public Width As Double
        Public Height As Double
        Public ReadOnly Prims As New List(Of Prim)
    End Class

    ''' <summary>Measures text; the PDF output supplies the font metrics.</summary>
    Friend Interface ITextMeasurer
        Function MeasureWidth(text As String, font As FontSpec) As Double
        Function LineHeight(font As FontSpec) As Double
    End Interface

    Friend Class ReportLayout
        Private ReadOnly _measurer As ITextMeasurer

        Public Sub New(measurer As ITextMeasurer)
            _measurer = measurer
        End Sub

#Region "Pages"

        Public Function LayOut(report As Report, Optional continuous As Boolean = False) As List(Of LaidOutPage)
            Dim ps = report.PageSettings
            continuous = continuous OrElse ps.ContinuousPaper
            Dim pageW, pageH As Double
            If ps.PaperSize IsNot Nothing AndAlso ps.PaperKind = Printing.PaperKind.Custom Then
                pageW = ps.PaperSize.Width.Points : pageH = ps.PaperSize.Height.Points
            Else
                Dim size = PaperSizePoints(ps.PaperKind)
                pageW = size.Width : pageH = size.Height
            End If
            If ps.Landscape AndAlso pageW < pageH Then
                Dim t = pageW : pageW = pageH : pageH = t
            End If
            Dim left = ps.Margins.Left.Points, top = ps.Margins.Top.Points
            Dim header = report.Items.OfType(Of PageHeaderSection).FirstOrDefault()
            Dim footer = report.Items.OfType(Of PageFooterSection).FirstOrDefault()
            Dim reportWidth = report.Width.Points
            Dim emptyCtx As New ExpressionContext
            Dim headerHeight = If(header Is Nothing, 0, LayOutSection(header, emptyCtx, reportWidth).Sum(Function(b) b.Height))
            Dim footerHeight = If(footer Is Nothing, 0, LayOutSection(footer, emptyCtx, reportWidth).Sum(Function(b) b.Height))
            ' Any paper kind other than Letter, Legal, A3 and A5 gets A4 dimensions, as do Custom
            ' pages without a PaperSize. Telerik lays the page out at the size of the chosen paper
            ' kind.
            Dim bodyHeight = Math.Max(20, pageH - top - ps.Margins.Bottom.Points - headerHeight - footerHeight)

            ' Cut the bands into pages.
            Dim bands = LayOutBody(report, reportWidth)
            If continuous Then
                bodyHeight = bands.Sum(Function(b) b.Height)
                pageH = top + headerHeight + bodyHeight + footerHeight + ps.Margins.Bottom.Points
            End If
            Dim pages As New List(Of List(Of Tuple(Of Band, Double)))
            Dim current As New List(Of Tuple(Of Band, Double))
            Dim y As Double = 0
            Dim breakPending = False
            For Each band In bands
                ' Only the fit of each band and explicit page breaks decide where pages start;
                ' KeepTogether settings, which Telerik honors for sections and groups, play no
                ' part here.
                If current.Count > 0 AndAlso Not continuous AndAlso (breakPending OrElse band.PageBreakBefore OrElse y + band.Height > bodyHeight + 0.01) Then
                    pages.Add(current)
                    current = New List(Of Tuple(Of Band, Double))
                    y = 0
                    For Each repeated In band.RepeatHeaders
                        current.Add(Tuple.Create(repeated, y))
                        y += repeated.Height
                    Next
                End If
                current.Add(Tuple.Create(band, y))
                y += band.Height
                breakPending = band.PageBreakAfter
            Next
            pages.Add(current)

            Dim result As New List(Of LaidOutPage)
            For i = 0 To pages.Count - 1
                Dim page As New LaidOutPage With {.Width = pageW, .Height = pageH}
                Dim ctx As New ExpressionContext With {.PageNumber = i + 1, .PageCount = pages.Count}
                If header IsNot Nothing Then
                    Dim hy = top
                    For Each b In LayOutSection(header, ctx, reportWidth)
                        page.Prims.AddRange(b.Prims.Select(Function(p) p.Moved(left, hy)))
                        hy += b.Height
                    Next
                End If
                For Each placed In pages(i)
                    page.Prims.AddRange(placed.Item1.Prims.Select(Function(p) p.Moved(left, top + headerHeight + placed.Item2)))
                Next
                If footer IsNot Nothing Then
                    Dim fy = pageH - ps.Margins.Bottom.Points - footerHeight
                    For Each b In LayOutSection(footer, ctx, reportWidth)
                        page.Prims.AddRange(b.Prims.Select(Function(p) p.Moved(left, fy)))
                        fy += b.Height
                    Next
                End If
                result.Add(page)
            Next
            Return result
        End Function

        Private Shared Function PaperSizePoints(kind As Printing.PaperKind) As SizeF
            Select Case kind
                Case Printing.PaperKind.Letter : Return New SizeF(612, 792)
                Case Printing.PaperKind.Legal : Return New SizeF(612, 1008)
                Case Printing.PaperKind.A3 : Return New SizeF(842, 1191)
                Case Printing.PaperKind.A5 : Return New SizeF(420, 595)
                Case Else : Return New SizeF(595.3F, 841.9F)
            End Select
        End Function

#End Region

#Region "Bands"

        Private Shared Function DataRows(report As Report) As List(Of DataRow)
            Dim source = report.DataSource
            If TypeOf source Is ObjectDataSource Then source = CType(source, ObjectDataSource).DataSource
            If TypeOf source Is DataView Then source = CType(source, DataView).ToTable()
            If TypeOf source Is DataTable Then
                Dim rows = CType(source, DataTable).Rows.Cast(Of DataRow).ToList()
                Return SortRows(rows, report.Sortings)
            End If
            ' Only a DataTable or DataView, given directly or through an ObjectDataSource, yields
            ' rows here; any other source, such as a list of business objects that Telerik binds
            ' to, gives Nothing, and each detail section is then laid out once with no row.
            Return Nothing
        End Function

        Private Shared Function SortRows(rows As List(Of DataRow), sortings As List(Of Sorting)) As List(Of DataRow)
            If sortings.Count = 0 Then Return rows
            Dim ordered As IOrderedEnumerable(Of DataRow) = Nothing
            For Each s In sortings
                Dim expr = s.Expression
                Dim key As Func(Of DataRow, Object) = Function(r) ExpressionEvaluator.Resolve(If(expr.StartsWith("="), expr, "=" & expr), New ExpressionContext With {.Row = r})
                Dim cmp = Comparer(Of Object).Create(Function(a, b) If(ExpressionEvaluator.Compare(a, b, "="), 0, If(ExpressionEvaluator.Compare(a, b, "<"), -1, 1)))
                If ordered Is Nothing Then
                    ordered = If(s.Direction = SortDirection.Asc, rows.OrderBy(key, cmp), rows.OrderByDescending(key, cmp))
                Else
                    ordered = If(s.Direction = SortDirection.Asc, ordered.ThenBy(key, cmp), ordered.ThenByDescending(key, cmp))
                End If
            Next
            Return ordered.ToList()
        End Function

        ''' <summary>The report's body (groups and detail sections), as bands.</summary>
        Private Function LayOutBody(report As Report, width As Double) As List(Of Band)
            Dim rows = DataRows(report)
            Dim details = report.Items.OfType(Of DetailSection).ToList()
            Return LayOutGroups(report, 0, rows, details, width)
        End Function

        Private Function LayOutGroups(report As Report, level As Integer, rows As List(Of DataRow), details As List(Of DetailSection), width As Double) As List(Of Band)
            Dim bands As New List(Of Band)
            If level >= report.Groups.Count Then
                If rows Is Nothing Then
                    For Each d In details
                        bands.AddRange(LayOutSection(d, New ExpressionContext, width))
                    Next
                Else
                    For i = 0 To rows.Count - 1
                        Dim ctx As New ExpressionContext With {.Row = rows(i), .Rows = rows, .RowNumber = i + 1}
                        For Each d In details
                            bands.AddRange(LayOutSection(d, ctx, width))
                        Next
                    Next
                End If
                Return bands
            End If

            Dim group = report.Groups(level)
            Dim partitions As New List(Of List(Of DataRow))
            If rows Is Nothing OrElse group.Groupings.Count = 0 Then
                partitions.Add(rows)
            Else
                Dim byKey As New Dictionary(Of String, List(Of DataRow))
                For Each r In rows
                    Dim ctx As New ExpressionContext With {.Row = r}
                    Dim key = String.Join(ChrW(1), group.Groupings.Select(Function(g) ExpressionEvaluator.ToText(ExpressionEvaluator.Resolve(If(g.Expression.StartsWith("="), g.Expression, "=" & g.Expression), ctx))))
                    If Not byKey.ContainsKey(key) Then
                        byKey(key) = New List(Of DataRow)
                        partitions.Add(byKey(key))
                    End If
                    byKey(key).Add(r)
                Next
            End If

            For Each part In partitions
                If part IsNot Nothing AndAlso part.Count = 0 Then Continue For
                Dim ctx As New ExpressionContext With {.Row = part?.FirstOrDefault(), .Rows = If(part, New List(Of DataRow)), .RowNumber = 1}
                Dim headerBands = If(group.GroupHeader Is Nothing, New List(Of Band), LayOutSection(group.GroupHeader, ctx, width))
                Dim inner = LayOutGroups(report, level + 1, part, details, width)
                If group.GroupHeader IsNot Nothing AndAlso group.GroupHeader.PrintOnEveryPage Then
                    For Each b In inner
                        b.RepeatHeaders.InsertRange(0, headerBands)
                    Next
                End If
                bands.AddRange(headerBands)
                bands.AddRange(inner)
                If group.GroupFooter IsNot Nothing Then
                    Dim footerCtx As New ExpressionContext With {.Row = part?.LastOrDefault(), .Rows = If(part, New List(Of DataRow)), .RowNumber = If(part Is Nothing, 0, part.Count)}
                    bands.AddRange(LayOutSection(group.GroupFooter, footerCtx, width))
                End If
            Next
            Return bands
        End Function

        ''' <summary>
        ''' A section as bands: its own items make one band; each sub-report in it is laid out
        ''' inline after that, so its rows can run over several pages.
        ''' </summary>
        Private Function LayOutSection(section As ReportSectionBase, ctx As ExpressionContext, width As Double) As List(Of Band)
            Dim bands As New List(Of Band)
            If Not IsVisible(section, ctx) Then Return bands
            Dim style = Effective(section, ctx)

            Dim own = section.Items.Where(Function(i) Not TypeOf i Is SubReport).ToList()
            Dim subReports = section.Items.OfType(Of SubReport).OrderBy(Function(s) s.Location.Y.Points).ToList()
            If own.Count > 0 OrElse subReports.Count = 0 Then
                Dim band As New Band
                Dim body As New List(Of Prim)
                Dim bottom = LayOutItems(own, ctx, body)
                band.Height = Math.Max(section.Height.Points, bottom)
                If style.Visible Then
                    AddBox(band.Prims, 0, 0, width, band.Height, style)
                    band.Prims.AddRange(body)
                End If
                bands.Add(band)
            End If
            For Each s In subReports
                For Each b In LayOutSubReport(s)
                    Dim moved As New Band With {.Height = b.Height, .PageBreakBefore = b.PageBreakBefore, .PageBreakAfter = b.PageBreakAfter, .RepeatHeaders = b.RepeatHeaders}
                    moved.Prims.AddRange(b.Prims.Select(Function(p) p.Moved(s.Location.X.Points, 0)))
                    bands.Add(moved)
                Next
            Next
            If bands.Count > 0 Then
                If section.PageBreak.HasFlag(PageBreak.Before) Then bands.First().PageBreakBefore = True
                If section.PageBreak.HasFlag(PageBreak.After) Then bands.Last().PageBreakAfter = True
            End If
            Return bands
        End Function

        Private Function LayOutSubReport(s As SubReport) As List(Of Band)
            Dim source = TryCast(s.ReportSource, InstanceReportSource)
            Dim inner = TryCast(source?.ReportDocument, Report)
            If inner Is Nothing Then Return New List(Of Band)
            Return LayOutBody(inner, inner.Width.Points)
        End Function

        Private Shared Function IsVisible(item As ReportItemBase, ctx As ExpressionContext) As Boolean
            For Each b In item.Bindings
                If String.Equals(b.Path, "Visible", StringComparison.OrdinalIgnoreCase) Then
                    If Not ExpressionEvaluator.ToBool(ExpressionEvaluator.Resolve(b.Expression, ctx)) Then Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>The item's style with every conditional formatting rule that holds applied.</summary>
        Private Shared Function Effective(item As ReportItemBase, ctx As ExpressionContext) As Style
            Dim style = item.Style.Clone()
            For Each rule In item.ConditionalFormatting
                If rule.Filters.All(Function(f) Holds(f, ctx)) Then style.Apply(rule.Style)
            Next
            Return style
        End Function

        Private Shared Function Holds(f As Filter, ctx As ExpressionContext) As Boolean
            Dim left = ExpressionEvaluator.Evaluate(f.Expression.TrimStart("="c), ctx)
            Dim right = ExpressionEvaluator.Resolve(f.Value, ctx)
            ' The operator is picked by its numeric value from six comparisons only; Telerik's
            ' filter operators also include Like, In and Top N, which this stub does not handle.
            Dim op = {"=", "<>", ">", ">=", "<", "<="}(CInt(f.Operator))
            Return ExpressionEvaluator.Compare(left, right, op)
        End Function

#End Region

#Region "Items"

        ''' <summary>
        ''' Lays items out in top order; an item that grows moves the items starting below its
        ''' original bottom down by its growth. Returns the lowest bottom.
        ''' </summary>
        Private Function LayOutItems(items As IEnumerable(Of ReportItemBase), ctx As ExpressionContext, prims As List(Of Prim)) As Double
            Dim placed As New List(Of Tuple(Of Double, Double)) ' original bottom, growth
            Dim lowest As Double = 0
            For Each item In items.OrderBy(Function(i) i.Location.Y.Points)
                Dim x = item.Location.X.Points, y0 = item.Location.Y.Points
                Dim shift = placed.Where(Function(p) p.Item1 <= y0 + 0.01).Select(Function(p) p.Item2).DefaultIfEmpty(0).Max()
                Dim y = y0 + shift
                Dim h = LayOutItem(item, ctx, x, y, prims)
                placed.Add(Tuple.Create(y0 + item.Height.Points, Math.Max(0, shift + h - item.Height.Points)))
                lowest = Math.Max(lowest, y + h)
            Next
            Return lowest
        End Function

        ''' <summary>Draws one item at (x, y) and returns its laid-out height.</summary>
        Private Function LayOutItem(item As ReportItemBase, ctx As ExpressionContext, x As Double, y As Double, prims As List(Of Prim)) As Double
            Dim w = item.Width.Points, h = item.Height.Points
            If Not IsVisible(item, ctx) Then Return h
            Dim style = Effective(item, ctx)
            If Not style.Visible Then Return h

            If TypeOf item Is TextBox OrElse TypeOf item Is HtmlTextBox Then
                Dim text As String
                Dim canGrow As Boolean
                Dim value As Object = Nothing
                If TypeOf item Is TextBox Then
                    Dim tb = CType(item, TextBox)
                    value = ExpressionEvaluator.Resolve(tb.Value, ctx)
                    text = FormatValue(value, tb.Format)
                    canGrow = tb.CanGrow
                Else
                    Dim hb = CType(item, HtmlTextBox)
                    text = HtmlToText(ExpressionEvaluator.ToText(ExpressionEvaluator.Resolve(hb.Value, ctx)))
                    canGrow = hb.CanGrow
                End If
                Dim font = FontOf(style)
                Dim padL = style.Padding.Left.Points, padR = style.Padding.Right.Points
                Dim padT = style.Padding.Top.Points, padB = style.Padding.Bottom.Points
                ' A box draws nothing outside its width: a zero-width box shows no text.
                Dim lines = If(w - padL - padR > 0, Wrap(text, font, w - padL - padR), New List(Of String))
                Dim lineH = _measurer.LineHeight(font)
                Dim needed = lines.Count * lineH + padT + padB
                If canGrow AndAlso needed > h Then h = needed
                AddBox(prims, x, y, w, h, style)
                If lines.Count > 0 AndAlso text.Trim() <> "" Then
                    prims.Add(New Prim With {.Kind = PrimKind.Cell, .X = x, .Y = y, .W = w, .H = h, .Text = text, .Font = font,
                              .Value = value, .Format = TryCast(item, TextBox)?.Format})
                End If
                Dim textTop = y + padT
                Dim free = h - padT - padB - lines.Count * lineH
                If free > 0 AndAlso style.VerticalAlign = VerticalAlign.Middle Then textTop += free / 2
                If free > 0 AndAlso style.VerticalAlign = VerticalAlign.Bottom Then textTop += free
                For Each line In lines
                    If line <> "" Then
                        prims.Add(New Prim With {.Kind = PrimKind.Text, .X = x + padL, .Y = textTop, .W = Math.Max(1, w - padL - padR), .H = lineH,
                                  .Text = line, .Font = font, .Color = style.Color, .Align = style.TextAlign})
                    End If
                    textTop += lineH
                Next
                Return h
            End If

            If TypeOf item Is PictureBox Then
                AddBox(prims, x, y, w, h, style)
                Dim img = ImageOf(CType(item, PictureBox).Value, ctx)
                If img IsNot Nothing AndAlso w > 0 AndAlso h > 0 Then
                    Dim iw = w, ih = h
                    ' Every sizing mode other than ScaleProportional stretches the image over the
                    ' whole box here, while Telerik's Normal and Center modes keep the image at
                    ' its own size.
                    If CType(item, PictureBox).Sizing = ImageSizeMode.ScaleProportional Then
                        Dim scale = Math.Min(w / img.Width, h / img.Height)
                        iw = img.Width * scale : ih = img.Height * scale
                    End If
                    prims.Add(New Prim With {.Kind = PrimKind.Image, .X = x, .Y = y, .W = iw, .H = ih, .Image = img})
                End If
                Return h
            End If

            If TypeOf item Is Graph Then
                AddBox(prims, x, y, w, h, style)
                prims.AddRange(ChartLayout.Draw(CType(item, Graph), Me).Select(Function(p) p.Moved(x, y)))
                Return h
            End If

            If TypeOf item Is SubReport Then
                Dim dy As Double = 0
                For Each b In LayOutSubReport(CType(item, SubReport))
                    prims.AddRange(b.Prims.Select(Function(p) p.Moved(x, y + dy)))
                    dy += b.Height
                Next
                Return Math.Max(h, dy)
            End If

            ' Panels and any other container: children relative to the item.
            Dim children As New List(Of Prim)
            Dim bottom = LayOutItems(item.Items, ctx, children)
            h = Math.Max(h, bottom)
            w = Math.Max(w, item.Items.Select(Function(i) i.Location.X.Points + i.Width.Points).DefaultIfEmpty(0).Max())
            AddBox(prims, x, y, w, h, style, fillOnly:=True)
            prims.AddRange(children.Select(Function(p) p.Moved(x, y)))
            AddBox(prims, x, y, w, h, style, bordersOnly:=True)
            Return h
        End Function

        Friend Shared Function FormatValue(value As Object, format As String) As String
            If ExpressionEvaluator.IsNothingValue(value) Then Return ""
            If Not String.IsNullOrEmpty(format) Then
                Try
                    Return String.Format(CultureInfo.CurrentCulture, format, value)
                Catch ex As FormatException
                    Return ExpressionEvaluator.ToText(value)
                End Try
            End If
            Return ExpressionEvaluator.ToText(value)
        End Function

        Private Shared Function HtmlToText(html As String) As String
            ' Markup is only stripped to plain text with line breaks, so bold, colors and other
            ' formatting that Telerik's HtmlTextBox renders are lost in this stub.
            Dim s = Regex.Replace(html, "<br\s*/?>|</p>|</div>", vbLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<[^>]+>", "")
            Return Net.WebUtility.HtmlDecode(s)
        End Function

        Private Shared Function ImageOf(value As Object, ctx As ExpressionContext) As Image
            ' A string value counts only as an expression here; plain text, such as a file path or
            ' URL that a Telerik PictureBox can load, gives no image.
            If TypeOf value Is String Then value = ExpressionEvaluator.Resolve(CStr(value), ctx)
            If TypeOf value Is Image Then Return CType(value, Image)
            If TypeOf value Is Byte() Then
                Try
                    Return Image.FromStream(New IO.MemoryStream(CType(value, Byte())))
                Catch ex As ArgumentException
                    Return Nothing
                End Try
            End If
            Return Nothing
        End Function

        Friend Shared Function FontOf(style As Style) As FontSpec
            Return New FontSpec With {.Name = style.Font.Name, .Size = Math.Max(1, style.Font.Size.Points),
                                      .Bold = style.Font.Bold, .Italic = style.Font.Italic, .Underline = style.Font.Underline}
        End Function

        ''' <summary>Background fill and the four borders of a box.</summary>
        Private Shared Sub AddBox(prims As List(Of Prim), x As Double, y As Double, w As Double, h As Double, style As Style, Optional fillOnly As Boolean = False, Optional bordersOnly As Boolean = False)
            If Not bordersOnly AndAlso style.BackgroundColor.A > 0 AndAlso w > 0 AndAlso h > 0 Then
                prims.Add(New Prim With {.Kind = PrimKind.Fill, .X = x, .Y = y, .W = w, .H = h, .Color = style.BackgroundColor})
            End If
            If fillOnly Then Return
            Dim sides = {
                Tuple.Create(style.BorderStyle.Top, style.BorderColor.Top, style.BorderWidth.Top, x, y, x + w, y),
                Tuple.Create(style.BorderStyle.Bottom, style.BorderColor.Bottom, style.BorderWidth.Bottom, x, y + h, x + w, y + h),
                Tuple.Create(style.BorderStyle.Left, style.BorderColor.Left, style.BorderWidth.Left, x, y, x, y + h),
                Tuple.Create(style.BorderStyle.Right, style.BorderColor.Right, style.BorderWidth.Right, x + w, y, x + w, y + h)}
            For Each s In sides
                If s.Item1 <> BorderType.None Then
                    prims.Add(New Prim With {.Kind = PrimKind.Line, .X = s.Item4, .Y = s.Item5, .X2 = s.Item6, .Y2 = s.Item7,
                              .Color = s.Item2, .LineWidth = Math.Max(0.25, s.Item3.Points), .Dashed = s.Item1 <> BorderType.Solid})
                End If
            Next
        End Sub

        ''' <summary>Breaks text into lines that fit width, at spaces where it can.</summary>
        Friend Function Wrap(text As String, font As FontSpec, width As Double) As List(Of String)
            Dim lines As New List(Of String)
            If String.IsNullOrEmpty(text) Then Return lines
            For Each paragraph In text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ChrW(10))
                Dim line = ""
                For Each word In paragraph.Split(" "c)
                    Dim candidate = If(line = "", word, line & " " & word)
                    If line <> "" AndAlso _measurer.MeasureWidth(candidate, font) > width Then
                        lines.Add(line)
                        line = word
                    Else
                        line = candidate
                    End If
                Next
                lines.Add(line)
            Next
            Return lines
        End Function

        Friend ReadOnly Property Measurer As ITextMeasurer
            Get
                Return _measurer
            End Get
        End Property

#End Region

    End Class

End Namespace
