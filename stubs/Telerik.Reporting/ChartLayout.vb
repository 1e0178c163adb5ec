' Stand-in for Telerik Reporting (not to be had here): draws a Graph plainly from its data source:
' titles, then a pie (polar coordinate system) or bars / lines / areas over the rows (cartesian),
' each series in its palette colour, with category labels and a value axis.
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports Telerik.Reporting.Drawing

Namespace Telerik.Reporting.Processing

    Friend Class ChartLayout

        Private Shared ReadOnly DefaultColours As Color() = {Color.SteelBlue, Color.Orange, Color.ForestGreen, Color.Firebrick, Color.MediumPurple, Color.Goldenrod, Color.Teal, Color.Gray}

        ''' <summary>The column an expression such as "=Sum(Value)", "=Fields.Value" or "Value" reads.</summary>
        Private Shared Function FieldOf(expression As String, table As DataTable) As String
            If String.IsNullOrEmpty(expression) Then Return Nothing
            For Each m As Match In Regex.Matches(expression, "[A-Za-z_][A-Za-z0-9_]*")
                If table.Columns.Contains(m.Value) Then Return m.Value
            Next
            Return Nothing
        End Function

        Private Shared Function ColourOf(palette As ColorPalette, index As Integer) As Color
            If palette IsNot Nothing AndAlso palette.Colors.Count > 0 Then Return palette.Colors(index Mod palette.Colors.Count)
            Return DefaultColours(index Mod DefaultColours.Length)
        End Function

        Public Shared Function Draw(graph As Graph, layout As ReportLayout) As List(Of Prim)
            Dim prims As New List(Of Prim)
            Dim w = graph.Width.Points, h = graph.Height.Points
            Dim source = graph.DataSource
            If TypeOf source Is ObjectDataSource Then source = CType(source, ObjectDataSource).DataSource
            Dim table = TryCast(source, DataTable)
            Dim top As Double = 4
            For Each t In graph.Titles
                Dim f = ReportLayout.FontOf(t.Style)
                prims.Add(New Prim With {.Kind = PrimKind.Text, .X = 4, .Y = top, .W = w - 8, .H = layout.Measurer.LineHeight(f), .Text = t.Text, .Font = f, .Color = Color.Black})
                top += layout.Measurer.LineHeight(f) + 4
            Next
            If table Is Nothing OrElse table.Rows.Count = 0 OrElse graph.Series.Count = 0 Then Return prims
            Dim labelFont As New FontSpec With {.Size = 6}
            Dim lineH = layout.Measurer.LineHeight(labelFont)

            Dim categoryField = graph.CategoryGroups.SelectMany(Function(g) g.Groupings).Select(Function(g) FieldOf(g.Expression, table)).FirstOrDefault(Function(f) f IsNot Nothing)
            Dim sortField = graph.CategoryGroups.SelectMany(Function(g) g.Sortings).Select(Function(s) FieldOf(s.Expression, table)).FirstOrDefault(Function(f) f IsNot Nothing)
            Dim rows = table.Rows.Cast(Of DataRow).ToList()
            ' Only the first sorting whose expression names a column is used, and rows are always
            ' put in ascending order, whereas a Telerik Sorting also carries a direction.
            If sortField IsNot Nothing Then rows = rows.OrderBy(Function(r) r(sortField), Comparer(Of Object).Create(Function(a, b) If(ExpressionEvaluator.Compare(a, b, "="), 0, If(ExpressionEvaluator.Compare(a, b, "<"), -1, 1)))).ToList()

            If TypeOf graph.CoordinateSystems.FirstOrDefault() Is PolarCoordinateSystem Then
                ' Pie: one slice per row, sized by the series value.
                Dim series = graph.Series(0)
                Dim valueField = FieldOf(If(series.X, series.Y), table)
                Dim nameField = graph.SeriesGroups.SelectMany(Function(g) g.Groupings).Select(Function(g) FieldOf(g.Expression, table)).FirstOrDefault(Function(f) f IsNot Nothing)
                If valueField Is Nothing Then Return prims
                Dim total = rows.Sum(Function(r) ExpressionEvaluator.ToNumber(ExpressionEvaluator.FieldValue(r, valueField)))
                Dim radius = Math.Max(5, Math.Min(w * 0.6, h - top) / 2 - 6)
                Dim cx = radius + 8, cy = top + radius + 4
                Dim angle As Double = -Math.PI / 2
                Dim legendY = top
                For i = 0 To rows.Count - 1
                    Dim value = ExpressionEvaluator.ToNumber(ExpressionEvaluator.FieldValue(rows(i), valueField))
                    Dim sweep = If(total = 0, 0, CDbl(value / total) * 2 * Math.PI)
                    Dim pts As New List(Of PointF) From {New PointF(CSng(cx), CSng(cy))}
                    Dim steps = Math.Max(2, CInt(sweep * 20))
                    For s = 0 To steps
                        Dim a = angle + sweep * s / steps
                        pts.Add(New PointF(CSng(cx + radius * Math.Cos(a)), CSng(cy + radius * Math.Sin(a))))
                    Next
                    Dim colour = ColourOf(graph.ColorPalette, i)
                    If sweep > 0 Then prims.Add(New Prim With {.Kind = PrimKind.Polygon, .Points = pts.ToArray(), .Color = colour})
                    angle += sweep
                    Dim name = If(nameField Is Nothing, "", ExpressionEvaluator.ToText(ExpressionEvaluator.FieldValue(rows(i), nameField)))
                    prims.Add(New Prim With {.Kind = PrimKind.Fill, .X = cx + radius + 12, .Y = legendY + 1, .W = lineH - 2, .H = lineH - 2, .Color = colour})
                    prims.Add(New Prim With {.Kind = PrimKind.Text, .X = cx + radius + 12 + lineH, .Y = legendY, .W = w - cx - radius - 12 - lineH, .H = lineH,
                              .Text = name & ": " & ExpressionEvaluator.ToText(value), .Font = labelFont, .Color = Color.Black})
                    legendY += lineH
                Next
                Return prims
            End If

            ' Cartesian: categories along the bottom, values up the left.
            Dim seriesFields = graph.Series.Select(Function(s) FieldOf(s.Y, table)).ToList()
            Dim maxValue As Decimal = 0
            For Each r In rows
                Dim stackTotal As Decimal = 0
                For Each f In seriesFields.Where(Function(x) x IsNot Nothing)
                    Dim v = ExpressionEvaluator.ToNumber(ExpressionEvaluator.FieldValue(r, f))
                    stackTotal += v
                    maxValue = Math.Max(maxValue, v)
                Next
                If graph.Series.Any(Function(s) s.ArrangeMode <> GraphSeriesArrangeMode.None) Then maxValue = Math.Max(maxValue, stackTotal)
            Next
            If maxValue <= 0 Then maxValue = 1
            Dim left = 30.0, bottom = h - lineH - 6, plotTop = top + 4
            Dim plotW = Math.Max(1, w - left - 10), plotH = Math.Max(1, bottom - plotTop)
            prims.Add(New Prim With {.Kind = PrimKind.Line, .X = left, .Y = plotTop, .X2 = left, .Y2 = bottom, .Color = Color.Black})
            prims.Add(New Prim With {.Kind = PrimKind.Line, .X = left, .Y = bottom, .X2 = left + plotW, .Y2 = bottom, .Color = Color.Black})
            For Each mark In {0D, maxValue / 2, maxValue}
                Dim my = bottom - CDbl(mark / maxValue) * plotH
                prims.Add(New Prim With {.Kind = PrimKind.Text, .X = 0, .Y = my - lineH / 2, .W = left - 3, .H = lineH, .Text = mark.ToString("0.##"), .Font = labelFont, .Color = Color.Black, .Align = HorizontalAlign.Right})
            Next
            Dim slot = plotW / rows.Count
            Dim stackBase(rows.Count - 1) As Decimal
            For si = 0 To graph.Series.Count - 1
                Dim series = graph.Series(si)
                Dim field = seriesFields(si)
                If field Is Nothing Then Continue For
                Dim colour = ColourOf(If(series.ColorPalette, graph.ColorPalette), si)
                Dim stacked = series.ArrangeMode <> GraphSeriesArrangeMode.None AndAlso TypeOf series Is BarSeries
                Dim previous As PointF? = Nothing
                For i = 0 To rows.Count - 1
                    Dim v = ExpressionEvaluator.ToNumber(ExpressionEvaluator.FieldValue(rows(i), field))
                    Dim baseValue = If(stacked, stackBase(i), 0D)
                    Dim yTop = bottom - CDbl((baseValue + v) / maxValue) * plotH
                    Dim yBase = bottom - CDbl(baseValue / maxValue) * plotH
                    Dim cx = left + slot * (i + 0.5)
                    If TypeOf series Is BarSeries Then
                        Dim barColour = If(series.ColorPalette IsNot Nothing AndAlso series.ColorPalette.Colors.Count > i, series.ColorPalette.Colors(i), colour)
                        prims.Add(New Prim With {.Kind = PrimKind.Fill, .X = cx - slot * 0.35, .Y = yTop, .W = slot * 0.7, .H = Math.Max(0, yBase - yTop), .Color = barColour})
                        If stacked Then stackBase(i) += v
                    Else
                        Dim pt As New PointF(CSng(cx), CSng(yTop))
                        If previous.HasValue Then
                            If TypeOf series Is AreaSeries Then
                                prims.Add(New Prim With {.Kind = PrimKind.Polygon, .Color = Color.FromArgb(128, colour), .Points = {previous.Value, pt, New PointF(pt.X, CSng(bottom)), New PointF(previous.Value.X, CSng(bottom))}})
                            End If
                            prims.Add(New Prim With {.Kind = PrimKind.Line, .X = previous.Value.X, .Y = previous.Value.Y, .X2 = pt.X, .Y2 = pt.Y, .Color = colour, .LineWidth = 1.5})
                        End If
                        previous = pt
                    End If
                Next
            Next
            If categoryField IsNot Nothing Then
                For i = 0 To rows.Count - 1
                    Dim label = ReportLayout.FormatValue(ExpressionEvaluator.FieldValue(rows(i), categoryField), Nothing)
                    prims.Add(New Prim With {.Kind = PrimKind.Text, .X = left + slot * i, .Y = bottom + 2, .W = slot, .H = lineH, .Text = label, .Font = labelFont, .Color = Color.Black, .Align = HorizontalAlign.Center})
                Next
            End If
            Return prims
        End Function

    End Class

End Namespace
