' Builds the page footer section for a report from FooterProperties. The constructor copies the
' text, height, column width and run date into read-only fields, and Render lays out text boxes
' for a given page width. Every layout gets a page number box and a thin separator line, and
' footer text or a run date adds one full-width text box. When no height is given, Render picks
' one and stores it, so Height reports the chosen value afterward and later renders reuse it.
Imports Telerik.Reporting
Imports RalnoRo.Reporting.Constants
Imports System.ComponentModel
Imports RalnoRo.Reporting.Models

Namespace Rendering

    Public Class StandardFooter

        ''' <summary>
        ''' Render adds UPPER_PADDING and SEPARATOR_HEIGHT on top of the text height, and
        ''' GetSeparator passes both of them to CreateLineSeperator, so these values must stay in
        ''' step with the section height.
        ''' </summary>
        Private Const SEPARATOR_HEIGHT As Integer = 1
        Private Const UPPER_PADDING As Integer = 10
        Private Const STANDARD_FOOTER_TEXT_HEIGHT As Integer = 20
        Private Const COLUMNED_FOOTER_TEXT_HEIGHT As Integer = 65
        Private Const COLUMNED_FOOTER_TEXT_HEIGHT_COMPRESSED As Integer = 50
        Private Const COLUMN_WIDTH As Integer = 200


        Private ReadOnly _footerText As String
        Private ReadOnly _reportHelper As New Helpers.InternalReportHelper
        Private ReadOnly _leftColumnInfo As TextItem = Nothing
        Private ReadOnly _rightColumnInfo As TextItem = Nothing
        Private ReadOnly _centerColumnInfo As TextItem = Nothing
        Private ReadOnly _columnWidth As Integer? = Nothing
        Private ReadOnly _runDateTime As DateTime?

        Private _Height As Integer?
        Public ReadOnly Property Height As Integer?
            Get
                Return _Height
            End Get
        End Property

        ''' <summary>
        ''' Besides copying the settings, the If blocks can set ColumnWidth to COLUMN_WIDTH on the
        ''' caller's FooterProperties, so the object that is passed in may be changed.
        ''' </summary>
        Friend Sub New(footerProperties As FooterProperties)
            With footerProperties
                _Height = .Height
                _footerText = .FooterText
                _columnWidth = .ColumnWidth
                _runDateTime = .RunDateTime

                If .ColumnWidth Is Nothing Then
                    .ColumnWidth = COLUMN_WIDTH
                End If

                If Not .Height.HasValue Then
                    .ColumnWidth = COLUMN_WIDTH
                End If
            End With
        End Sub

        ''' <summary>
        ''' Builds the footer for a page of the given width. The boxes depend on which column items,
        ''' footer text and run date are present, checked in that order, so a left column wins over
        ''' a center column, which in turn wins over plain footer text.
        ''' </summary>
        Friend Function Render(width As Integer) As PageFooterSection
            Dim returnSection As New PageFooterSection

            Dim totalheight As Integer

            ' With no height set, 20 is used when there is footer text or no column item at all,
            ' 50 with a center column, and 65 otherwise. The choice is saved in _Height, so Height
            ' returns it and the next Render takes the Else branch.
            If _Height Is Nothing Then
                If _footerText IsNot Nothing OrElse (_footerText Is Nothing And _leftColumnInfo Is Nothing And _rightColumnInfo Is Nothing And _centerColumnInfo Is Nothing) Then
                    totalheight = STANDARD_FOOTER_TEXT_HEIGHT
                Else
                    If _centerColumnInfo IsNot Nothing Then
                        totalheight = COLUMNED_FOOTER_TEXT_HEIGHT_COMPRESSED
                    Else
                        totalheight = COLUMNED_FOOTER_TEXT_HEIGHT
                    End If
                End If
                _Height = totalheight
            Else
                totalheight = CInt(_Height)
            End If

            ' Padding and the separator sit on top of the chosen height, so 20 becomes 20 + 10 + 1
            ' = 31 for the section.
            totalheight += UPPER_PADDING + SEPARATOR_HEIGHT


            'This is the height defined in the Designer. Interestingly, the SectionHeader doesn't accept points.
            returnSection.Height = New Telerik.Reporting.Drawing.Unit(totalheight)

            Dim txtBoxes() As ReportItemBase


            If _leftColumnInfo IsNot Nothing Then
                txtBoxes = {GetLeftColumnTextBox(), GetRightColumnTextBox(), GetPageNumbering(width), GetSeparator(width)}
            ElseIf _centerColumnInfo IsNot Nothing Then
                txtBoxes = {GetPageNumbering(width), GetCenterColumnTextBox(width), GetSeparator(width)}
            Else
                ' Footer text and run date share one box. GetStandardFooterTextbox shows the
                ' footer text when it is set and falls back to the run date otherwise.
                If _runDateTime IsNot Nothing OrElse _footerText IsNot Nothing Then
                    txtBoxes = {GetStandardFooterTextbox(width), GetPageNumbering(width), GetSeparator(width)}

                Else
                    ' With neither footer text nor run date, only the page number and the line
                    ' remain.
                    txtBoxes = {GetPageNumbering(width), GetSeparator(width)}
                End If
            End If

            returnSection.Items.AddRange(txtBoxes)
            Return returnSection
        End Function

        ''' <summary>
        ''' Right-aligned page number in font size 7, 100 wide and passed footerWidth - 100 as its
        ''' offset so it ends at the right edge; an 800-wide footer puts it at 700. The "Page" text
        ''' goes through GetDataExpression with ExpressionType.PageNumbering instead of being shown
        ''' as literal text.
        ''' </summary>
        Private Function GetPageNumbering(footerWidth As Integer) As TextBox
            Dim txt As New TextItem With {
                .Text = "Page",
                .Presentation = New PresentationItem With {
                    .AlignmentH = AlignmentH.MiddleRight,
                    .FontSize = 7
                }
            }

            Return _reportHelper.CreateTextBox(_reportHelper.GetDataExpression(txt.Text, GetType(String), ExpressionType.PageNumbering, Nothing, Nothing, ""), 100, txt.Presentation, Nothing, Nothing, footerWidth - 100, False, 11, False, STANDARD_FOOTER_TEXT_HEIGHT, False, False, False, False, False, False, False, False)
        End Function

        ''' <summary>
        ''' Full-width box at offset 0 in font size 7. Footer text takes priority, and the run date
        ''' branch runs only when footer text is Nothing, which Render allows only when a run date
        ''' is set.
        ''' </summary>
        Private Function GetStandardFooterTextbox(footerWidth As Integer) As TextBox
            If _footerText IsNot Nothing Then
                Dim FooterTextItem As New TextItem With {
                    .Text = _footerText,
                    .Presentation = New PresentationItem With {
                        .FontSize = 7
                    }
                }
                Return _reportHelper.CreateTextBox(FooterTextItem.Text, footerWidth, FooterTextItem.Presentation, Nothing, Nothing, 0, False, 11, False, STANDARD_FOOTER_TEXT_HEIGHT, False, False, False, False, False, False, False, False)
            Else
                ' The run date is shown as day/month/year with 24-hour hours and minutes, after
                ' the label.
                Dim runDateString As String = String.Format("Run date: {0:dd/MM/yyyy HH:mm}", _runDateTime)
                Dim runDateTextItem As New TextItem With {
                    .Text = runDateString,
                    .Presentation = New PresentationItem With {
                        .FontSize = 7
                    }
                }
                Return _reportHelper.CreateTextBox(runDateString, footerWidth, runDateTextItem.Presentation, Nothing, Nothing, 0, False, 11, False, STANDARD_FOOTER_TEXT_HEIGHT, False, False, False, False, False, False, False, False)
            End If

        End Function
        ''' <summary>
        ''' The left column starts at offset 0 and is _columnWidth wide and 65 high.
        ''' GetRightColumnTextBox starts at _columnWidth, so the two sit side by side: with 200, the
        ''' right box spans 200 to 400.
        ''' </summary>
        Private Function GetLeftColumnTextBox() As TextBox
            Return _reportHelper.CreateTextBox(_leftColumnInfo.Text, _columnWidth, _leftColumnInfo.Presentation, Nothing, Nothing, 0, False, 11, False, COLUMNED_FOOTER_TEXT_HEIGHT, False, False, False, False, False, False, False, False)
        End Function

        ''' <summary>
        ''' The center column spans the whole footer width and is 50 high, matching the compressed
        ''' height that Render picks for it.
        ''' </summary>
        Private Function GetCenterColumnTextBox(width As Integer) As TextBox
            Return _reportHelper.CreateTextBox(_centerColumnInfo.Text, width, _centerColumnInfo.Presentation, Nothing, Nothing, 0, False, 11, False, COLUMNED_FOOTER_TEXT_HEIGHT_COMPRESSED, False, False, False, False, False, False, False, False)
        End Function

        Private Function GetRightColumnTextBox() As TextBox
            ' This requires _columnWidth to hold a value, because .Value throws
            ' InvalidOperationException when the nullable is empty.
            Return _reportHelper.CreateTextBox(_rightColumnInfo.Text, _columnWidth, _rightColumnInfo.Presentation, Nothing, Nothing, _columnWidth.Value, False, 11, False, COLUMNED_FOOTER_TEXT_HEIGHT, False, False, False, False, False, False, False, False)
        End Function

        ''' <summary>
        ''' The separator is a 1-high line across the full width, passed UPPER_PADDING (10) as its
        ''' last argument. Render reserves that padding plus the line in the section height.
        ''' </summary>
        Private Function GetSeparator(width As Integer) As TextBox
            Return _reportHelper.CreateLineSeperator(width, SEPARATOR_HEIGHT, 0, UPPER_PADDING)
        End Function
    End Class


End Namespace
