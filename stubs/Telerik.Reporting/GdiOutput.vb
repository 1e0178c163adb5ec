' Stand-in for Telerik Reporting (not to be had here): draws laid-out pages with System.Drawing,
' for the report viewer's page images and for printing.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Telerik.Reporting.Processing

    Friend Class GdiOutput

        ''' <summary>Draws one page; scale is device units per point.</summary>
        Public Shared Sub Draw(g As Graphics, page As LaidOutPage, scale As Single)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.TextRenderingHint = Text.TextRenderingHint.AntiAlias
            For Each p In page.Prims
                Dim rect As New RectangleF(CSng(p.X) * scale, CSng(p.Y) * scale, CSng(p.W) * scale, CSng(p.H) * scale)
                Select Case p.Kind
                    Case PrimKind.Fill
                        Using b As New SolidBrush(p.Color)
                            g.FillRectangle(b, rect)
                        End Using
                    Case PrimKind.Line
                        Using pen As New Pen(p.Color, Math.Max(1, CSng(p.LineWidth) * scale))
                            If p.Dashed Then pen.DashStyle = DashStyle.Dash
                            g.DrawLine(pen, CSng(p.X) * scale, CSng(p.Y) * scale, CSng(p.X2) * scale, CSng(p.Y2) * scale)
                        End Using
                    Case PrimKind.Polygon
                        Using b As New SolidBrush(p.Color)
                            g.FillPolygon(b, p.Points.Select(Function(pt) New PointF(pt.X * scale, pt.Y * scale)).ToArray())
                        End Using
                    Case PrimKind.Image
                        g.DrawImage(p.Image, rect)
                    Case PrimKind.Text
                        Dim style = FontStyle.Regular
                        If p.Font.Bold Then style = style Or FontStyle.Bold
                        If p.Font.Italic Then style = style Or FontStyle.Italic
                        If p.Font.Underline Then style = style Or FontStyle.Underline
                        Using f As New Font(p.Font.Name, CSng(p.Font.Size) * scale, style, GraphicsUnit.Pixel),
                              b As New SolidBrush(p.Color),
                              sf As New StringFormat(StringFormatFlags.NoWrap)
                            sf.Alignment = If(p.Align = Drawing.HorizontalAlign.Center, StringAlignment.Center, If(p.Align = Drawing.HorizontalAlign.Right, StringAlignment.Far, StringAlignment.Near))
                            g.DrawString(p.Text, f, b, New RectangleF(rect.X, rect.Y, rect.Width, rect.Height * 1.5F), sf)
                        End Using
                End Select
            Next
        End Sub

        Public Shared Function ToBitmap(page As LaidOutPage, scale As Single) As Bitmap
            Dim bmp As New Bitmap(Math.Max(1, CInt(page.Width * scale)), Math.Max(1, CInt(page.Height * scale)))
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                Draw(g, page, scale)
            End Using
            Return bmp
        End Function
    End Class

End Namespace
