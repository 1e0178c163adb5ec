' Builds the page header section from HeaderProperties: a title, a subtitle, optional left and
' right side texts, an optional scaled logo, an optional background colour, and a separator line
' or blank strip at the bottom. The constructor copies the settings into read-only fields and
' fills the logo scale factor from the module-wide ImageScale when it is unset. Render lays out
' the boxes for a given page width. When no header height was given, Render computes one and
' stores it in HeaderHeight, which later renders then reuse.
Imports System.Drawing.Drawing2D
Imports Telerik.Reporting
Imports RalnoRo.Reporting.Constants
Imports System.ComponentModel
Imports System.Drawing
Imports RalnoRo.Reporting.Models

Namespace Rendering

    Public Class StandardHeader

        ''' <summary>
        ''' The title row is 30 high, side texts take 60 below it, and a subtitle takes 30 more. The
        ''' separator adds 3 plus 10 padding under the content.
        ''' </summary>
        Private Const SEPERATOR_HEIGHT As Integer = 3
        Private Const LOWER_PADDING As Integer = 10
        Private Const TITLE_HEIGHT As Integer = 30
        Private Const SUBTITLE_HEIGHT As Integer = 30
        Private Const MULTILINE_SUBTITLE_HEIGHT As Integer = 60
        
        Private ReadOnly _titleTextItem As TextItem = Nothing
        Private ReadOnly _subTitleTextItem As TextItem = Nothing
        Private ReadOnly _reportHeaderBackgroundColor As Color?
        Private ReadOnly _leftTextItem As TextItem = Nothing
        Private ReadOnly _leftColumnWidth As Integer? = 250
        Private ReadOnly _rightColumnWidth As Integer? = Nothing
        Private ReadOnly _rightTextItem As TextItem = Nothing
        Private ReadOnly _logo As Bitmap = Nothing
        Private ReadOnly _logoAlignment As ContentAlignment = ContentAlignment.MiddleRight
        Private ReadOnly _logoScaleFactor As Decimal
        Private ReadOnly _hideSeparatorLine As Boolean
        Private ReadOnly _reportHelper As New Helpers.InternalReportHelper


        ''' <summary>
        ''' When this is set, Render binds the section's Visible property so the header shows on the
        ''' first page only.
        ''' </summary>
        Friend ReadOnly Property IsFirstPageOnly As Boolean

        Private _HeaderHeight As Integer? = Nothing
        Friend ReadOnly Property HeaderHeight As Integer?
            Get
                Return _HeaderHeight
            End Get
        End Property

        Friend Sub New(headerProperties As HeaderProperties)
            With headerProperties
                ' The default is written into the caller's HeaderProperties before the copy below,
                ' so a missing LogoScaleFactor becomes ImageScale (1.0 unless changed) in both
                ' places.
                If .LogoScaleFactor Is Nothing Then
                    .LogoScaleFactor = ImageScale
                End If

                ' The title is bold and top-aligned at TitleFontSize. The subtitle item below is
                ' created in every case, even when SubTitleText is Nothing, so the height
                ' calculation tests its Text rather than the item.
                _titleTextItem = New TextItem() With {.Text = headerProperties.TitleText,
                                                .Presentation = New PresentationItem() With {
                                                    .Bold = True,
                                                    .AlignmentV = AlignmentV.Top,
                                                    .FontSize = headerProperties.TitleFontSize
                                                 }}

                _subTitleTextItem = New TextItem() With {.Text = headerProperties.SubTitleText,
                                                .Presentation = New PresentationItem() With {
                                                    .AlignmentV = AlignmentV.Top,
                                                .FontSize = headerProperties.SubTitleFontSize,
                                                .Bold = headerProperties.IsSubTitleBold
                                                 }}

                ' Side text items exist only when their text does, and Render uses their presence
                ' to choose the taller layout.
                If headerProperties.LeftText IsNot Nothing Then _leftTextItem = New TextItem With {.Text = headerProperties.LeftText, .Presentation = New PresentationItem() With {
                                                    .AlignmentV = AlignmentV.Top,
                                                                           .FontSize = headerProperties.LeftFontSize}}
                If headerProperties.RightText IsNot Nothing Then _rightTextItem = New TextItem With {.Text = headerProperties.RightText, .Presentation = New PresentationItem() With {
                                                    .AlignmentV = AlignmentV.Top,
                                                                            .FontSize = headerProperties.RightFontSize}}
                _logo = .Logo
                _leftColumnWidth = .LeftColumnWidth
                ' An unset right column width falls back to the left column width.
                _rightColumnWidth = If(.RightColumnWidth, .LeftColumnWidth)
                _reportHeaderBackgroundColor = .ReportHeaderBackgroundColor
                _logoAlignment = .LogoAlignment
                _logoScaleFactor = .LogoScaleFactor
                _HeaderHeight = .HeaderHeight
                _hideSeparatorLine = .HideSeparatorLine
                _IsFirstPageOnly = .IsFirstPageOnly
            End With
          
        End Sub

        Friend Function Render(width As Integer) As PageHeaderSection


            Dim returnSection As New PageHeaderSection
            Dim newPictureBox As New PictureBox

            ' Visible is bound to a report expression that is true only while PageNumber is below
            ' 2, which hides the header after the first page.
            If _IsFirstPageOnly Then returnSection.Bindings.Add(New Binding() With {.Expression = "=IIf(PageNumber < 2, True, False)", .Path = "Visible"})

            Dim logoWidth As Integer
            Dim logoHeight As Integer

            ' The logo size scales with the factor, and CInt rounds a Decimal to the nearest
            ' integer with halves going to even: a 200 x 101 logo at 0.5 gives 100 x 50. Without a
            ' logo both sizes are 0, so the title gets the full width.
            If _logo IsNot Nothing Then
                logoWidth = CInt(_logo.Width * _logoScaleFactor)
                logoHeight = CInt(_logo.Height * _logoScaleFactor)
            Else
                logoWidth = 0
                logoHeight = 0
            End If
            Dim heightToUse As Integer
            ' Automatic height is title 30 plus subtitle 30, or 60 with side texts plus 30 for a
            ' subtitle text below them, raised to the logo height if that is taller; a logo 120
            ' high gives 120.
            If _HeaderHeight Is Nothing Then
                Dim totalheight As Integer = TITLE_HEIGHT
                If _leftTextItem IsNot Nothing Or _rightTextItem IsNot Nothing Then
                    totalheight = totalheight + MULTILINE_SUBTITLE_HEIGHT
                    If _subTitleTextItem.Text IsNot Nothing Then totalheight = totalheight + SUBTITLE_HEIGHT
                Else
                    totalheight = totalheight + SUBTITLE_HEIGHT
                End If

                If logoHeight > totalheight Then
                    totalheight = logoHeight
                End If

                _HeaderHeight = totalheight
                heightToUse = totalheight
            Else
                heightToUse = CInt(_HeaderHeight)

            End If

            ' The section height adds the line and its padding (3 + 10), or a fixed 20 for the
            ' blank strip when the line is hidden, so an automatic 60 becomes 73 or 80.
            ' _HeaderHeight keeps the value without this extra.
            If Not _hideSeparatorLine Then
                heightToUse = heightToUse + SEPERATOR_HEIGHT + LOWER_PADDING
            Else
                heightToUse = heightToUse + 20

            End If

            'This is the height defined in the Designer. Interestingly, the SectionHeader doesn't accept points.
            returnSection.Height = New Telerik.Reporting.Drawing.Unit(heightToUse)
            Dim titleTextBox As TextBox

            ' With no colour set, the section keeps its default background.
            If _reportHeaderBackgroundColor IsNot Nothing Then
                returnSection.Style.BackgroundColor = CType(_reportHeaderBackgroundColor, Color)
            End If

            ' New Bitmap copies the logo, so the section holds its own image rather than _logo
            ' itself.
            If _logo IsNot Nothing Then newPictureBox.Value = New Bitmap(_logo)

            Dim currentVerticalPosition As Integer
            ' With the logo on the right, it sits at width - logoWidth and the texts start at 0.
            ' Any other alignment puts the logo at 0 and shifts the texts right by logoWidth
            ' through currentVerticalPosition. In both cases the title is width - logoWidth wide,
            ' so for width 700 and a 100-wide logo the title takes 600 beside the logo.
            If _logoAlignment = ContentAlignment.MiddleRight Then
                newPictureBox.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Pixel(width - logoWidth), Telerik.Reporting.Drawing.Unit.Pixel(0))
                currentVerticalPosition = 0
            Else
                newPictureBox.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Pixel(0), Telerik.Reporting.Drawing.Unit.Pixel(0))
                currentVerticalPosition = logoWidth
            End If

            newPictureBox.MimeType = "image/jpeg"
            newPictureBox.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Pixel(logoWidth), Telerik.Reporting.Drawing.Unit.Pixel(logoHeight))
            newPictureBox.Sizing = Telerik.Reporting.Drawing.ImageSizeMode.Stretch

            ' The picture box is added even without a logo, in which case it has size 0 x 0.
            returnSection.Items.AddRange({newPictureBox})

            ' The title sits at the top of the section in a row TITLE_HEIGHT (30) high.
            titleTextBox = _reportHelper.CreateTextBox(_titleTextItem.Text, width - logoWidth, _titleTextItem.Presentation, Nothing, Nothing, currentVerticalPosition, True, 0, False, TITLE_HEIGHT, False, False, False, False, False, False, False, False)
            returnSection.Items.Add(titleTextBox)

            ' In the side-text layout, the left and right boxes go under the title at top 30 and
            ' are 60 high, with their own column widths. The subtitle then spans the full width at
            ' top 90, which matches the automatic height of 30 + 60 + 30 = 120.
            If _leftTextItem IsNot Nothing OrElse _rightTextItem IsNot Nothing Then

                If _leftTextItem IsNot Nothing Then
                    Dim leftTextBox = _reportHelper.CreateTextBox(_leftTextItem.Text, _leftColumnWidth, _leftTextItem.Presentation, Nothing, Nothing, currentVerticalPosition, False, TITLE_HEIGHT, False, MULTILINE_SUBTITLE_HEIGHT, False, False, False, False, False, False, False, False)
                    returnSection.Items.Add(leftTextBox)
                End If

                If _rightTextItem IsNot Nothing Then
                    Dim rightTextBox = _reportHelper.CreateTextBox(_rightTextItem.Text, _rightColumnWidth, _rightTextItem.Presentation, Nothing, Nothing, currentVerticalPosition, False, TITLE_HEIGHT, False, MULTILINE_SUBTITLE_HEIGHT, False, False, False, False, False, False, False, False)
                    returnSection.Items.Add(rightTextBox)
                End If

                If _subTitleTextItem IsNot Nothing Then
                    currentVerticalPosition = 0
                    Dim subTitleTextBox = _reportHelper.CreateTextBox(_subTitleTextItem.Text, width, _subTitleTextItem.Presentation, Nothing, Nothing, currentVerticalPosition, False, (TITLE_HEIGHT + MULTILINE_SUBTITLE_HEIGHT), False, SUBTITLE_HEIGHT, False, False, False, False, False, False, False, False)
                    returnSection.Items.Add(subTitleTextBox)
                End If

            Else
                ' Without side texts, the subtitle is built by CreateHTMLTextBox beside the logo
                ' at top 30, 30 high, which gives the automatic total of 60.
                If _subTitleTextItem IsNot Nothing Then
                    Dim subTitleTextBox = _reportHelper.CreateHTMLTextBox(_subTitleTextItem.Text, width - logoWidth, _subTitleTextItem.Presentation, Nothing, currentVerticalPosition, TITLE_HEIGHT, SUBTITLE_HEIGHT, Nothing, False)
                    returnSection.Items.Add(subTitleTextBox)
                End If
            End If

            If Not _hideSeparatorLine Then
                ' The line is one wider than the section and its top is heightToUse - 13, directly
                ' under the content. With 73, it starts at 60 and leaves 10 below it.
                Dim separatorTextBox As TextBox = _reportHelper.CreateLineSeperator(width + 1, SEPERATOR_HEIGHT, 0, heightToUse - SEPERATOR_HEIGHT - LOWER_PADDING)
                returnSection.Items.AddRange({separatorTextBox})
            Else
                ' With the line hidden, a blank white box 20 high is drawn at the bottom of the
                ' section instead.
                Dim separatorTextBox As TextBox = _reportHelper.CreateTextBox("", width + 2, New PresentationItem() With {.BackColor = Color.White, .FontColor = Color.White}, Nothing, Nothing, 0, False, heightToUse - 20, False, 20, False, False, False, False, False, False, False, False)
                returnSection.Items.Add(separatorTextBox)
            End If
            Return returnSection
        End Function

    End Class

End Namespace
