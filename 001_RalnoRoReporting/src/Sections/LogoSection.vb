' Builds a report section that shows one bitmap, with an optional border, an optional thin
' separator line under it and optional page breaks around it. The constructor settles the image
' scale and stores every option. Render then sizes and places a picture box on a detail section,
' adds it to the report created for the page type and returns that report as a sub-report. Each
' Render call adds another detail section to that same report.
Imports System.Drawing
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models

Namespace Sections
    Friend Class LogoSection : Implements IReportSection

        ''' <summary>
        ''' Height of the separator line; together with LOWER_PADDING it adds 11 to the section
        ''' height whenever the separator is drawn.
        ''' </summary>
        Private Const SEPERATOR_HEIGHT = 1
        Private Const LOWER_PADDING = 10
        Private _report As Rendering.BaseReport
        Private _backColour As Color? = Nothing
        Private _logo As Bitmap = Nothing
        Private _alignment As AlignmentH = AlignmentH.MiddleCenter
        ''' <summary>
        ''' Multiplier applied to the bitmap's own pixel size when Render is not given both a width
        ''' and a height.
        ''' </summary>
        Private _logoScaleFactor As Decimal
        Private _width As Integer?
        Private _height As Integer?
        Private _leftPadding As Integer
        Private _hideSeparatorLine As Boolean
        Private ReadOnly _internalReportHelper As New Helpers.InternalReportHelper()
        Private _pageBreakBefore As Boolean = False
        Private _pageBreakAfter As Boolean = False
        Private _hasBorder As Boolean
        Private _borderWidth As Double?
        Private _borderColor As Color?


        Friend Sub New(pageType As PageType, logo As Bitmap, Optional backColour As Color = Nothing, Optional alignment As AlignmentH = AlignmentH.MiddleCenter, Optional logoScaleFactor As Decimal = 1D, Optional width As Integer? = Nothing, Optional height As Integer? = Nothing, Optional ByRef leftPadding As Integer = 0, Optional hideSeparatorLine As Boolean = False, Optional pageBreakBefore As Boolean = False, Optional pageBreakAfter As Boolean = False, Optional hasBorder As Boolean = False, Optional borderWidth As Double? = Nothing, Optional borderColor As Color? = Nothing)

            ' With only a width, the scale becomes width divided by the bitmap width. For example,
            ' a 400-pixel-wide logo and width 200 give ratio 2 and scale 0.5, and the height
            ' follows at that same scale.
            If width.HasValue And height.HasValue = False Then
                Dim ratio = (CType(logo, Image).Size.Width) / width
                logoScaleFactor = Convert.ToDecimal(1.0 / ratio)

            End If

            ' The same rule applies with only a height: a 300-pixel-high logo and height 150 give
            ' scale 0.5. When both or neither are given, the caller's logoScaleFactor is kept.
            If height.HasValue And width.HasValue = False Then
                Dim ratio = (CType(logo, Image).Size.Height) / height
                logoScaleFactor = Convert.ToDecimal(1.0 / ratio)
            End If

            _report = New Rendering.BaseReport(pageType)
            _backColour = backColour
            ' A new Bitmap is made from the argument, so the section holds its own image rather
            ' than the caller's instance.
            _logo = New Bitmap(logo)
            _alignment = alignment
            _logoScaleFactor = logoScaleFactor
            _width = width
            _height = height
            _leftPadding = leftPadding
            _hideSeparatorLine = hideSeparatorLine
            _pageBreakBefore = pageBreakBefore
            _pageBreakAfter = pageBreakAfter
            _hasBorder = hasBorder
            _borderWidth = borderWidth
            _borderColor = borderColor


        End Sub

        Friend Function Render() As SubReport Implements IReportSection.Render
            Dim logosd As New DetailSection
            Dim logopb As New PictureBox
            Dim w, h, hbox As Integer
            ' With both dimensions the box takes exactly that size and the image is scaled
            ' proportionally inside it. Otherwise the box is the bitmap size times one scale
            ' factor, so stretching keeps the bitmap's proportions.
            If _width IsNot Nothing AndAlso _height IsNot Nothing Then
                w = _width
                h = _height
                logopb.Sizing = ImageSizeMode.ScaleProportional
            Else
                w = (_logo.Width * _logoScaleFactor)
                h = (_logo.Height * _logoScaleFactor)
                logopb.Sizing = ImageSizeMode.Stretch
            End If

            hbox = h

            ' The section grows by 10 of padding plus the 1-high line, so h = 50 gives hbox = 61.
            If Not _hideSeparatorLine Then
                hbox += LOWER_PADDING + SEPERATOR_HEIGHT
            End If

            logosd.Height = New Unit(hbox)

            logosd.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.None
            logosd.Style.BorderStyle.Left = Telerik.Reporting.Drawing.BorderType.None
            logosd.Style.BorderStyle.Right = Telerik.Reporting.Drawing.BorderType.None

            logosd.Style.BorderColor.Bottom = Color.White
            logosd.Style.BorderColor.Left = Color.White
            logosd.Style.BorderColor.Right = Color.White

            If _backColour.HasValue Then
                logosd.Style.BackgroundColor = _backColour.Value
            End If

            ' MiddleRight puts the image's right edge at the report width, and MiddleCenter
            ' centres it (report width 700 and w 200 give 250). Every other alignment uses the
            ' left padding.
            Dim left = _leftPadding
            If (_alignment = AlignmentH.MiddleRight) Then
                left = _report.Width - w
            ElseIf _alignment = AlignmentH.MiddleCenter Then
                left = (_report.Width / 2) - (w / 2)
            End If

            logopb.Location = New PointU(Unit.Pixel(left), Unit.Pixel(0))
            logopb.Value = _logo
            logopb.MimeType = "image/jpeg"

            logopb.Size = New SizeU(Unit.Pixel(w), Unit.Pixel(h))

            'Add a border if needed 
            If _hasBorder Then
                logopb.Style.BorderStyle.Top = Telerik.Reporting.Drawing.BorderType.Solid
                logopb.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.Solid
                logopb.Style.BorderStyle.Left = Telerik.Reporting.Drawing.BorderType.Solid
                logopb.Style.BorderStyle.Right = Telerik.Reporting.Drawing.BorderType.Solid

                ' Border colour and width are only set when supplied; otherwise the solid border
                ' keeps whatever the style already has.
                If _borderColor.HasValue Then
                    logopb.Style.BorderColor.Top = _borderColor.Value
                    logopb.Style.BorderColor.Bottom = _borderColor.Value
                    logopb.Style.BorderColor.Left = _borderColor.Value
                    logopb.Style.BorderColor.Right = _borderColor.Value
                End If

                If _borderWidth.HasValue Then
                    logopb.Style.BorderWidth.Top = New Unit(_borderWidth.Value)
                    logopb.Style.BorderWidth.Bottom = New Unit(_borderWidth.Value)
                    logopb.Style.BorderWidth.Left = New Unit(_borderWidth.Value)

                    logopb.Style.BorderWidth.Right = New Unit(_borderWidth.Value)
                End If
            End If

            logosd.Items.AddRange(New ReportItemBase() {logopb})
            If Not _hideSeparatorLine Then
                ' The line spans the image width from the image's x position and sits at hbox -
                ' 11, which equals h, so it runs directly under the image with the 10 of padding
                ' below it.
                Dim separator = _internalReportHelper.CreateLineSeperator(w, SEPERATOR_HEIGHT, logopb.Location.X.Value, hbox - SEPERATOR_HEIGHT - LOWER_PADDING)
                logosd.Items.AddRange(New ReportItemBase() {separator})
            End If
            Dim pageBreak As PageBreak
            ' When both flags are set, the PageBreak flags are combined with Or so the section
            ' breaks on both sides.
            If _pageBreakBefore AndAlso _pageBreakAfter Then
                pageBreak = PageBreak.Before Or PageBreak.After
            ElseIf _pageBreakBefore Then
                pageBreak = PageBreak.Before
            ElseIf _pageBreakAfter Then
                pageBreak = PageBreak.After
            Else
                pageBreak = PageBreak.None
            End If
            logosd.PageBreak = pageBreak

            _report.AddSection(logosd)

            Return _report.RenderToSubReport()
        End Function

    End Class
End Namespace
