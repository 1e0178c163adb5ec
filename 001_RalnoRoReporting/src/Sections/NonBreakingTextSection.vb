' Collects paragraphs of text and renders them as one text item, turning each paragraph's format,
' bold flag and colour into inline HTML markup. It then hands the item to a TextSection, which
' produces the sub-report. AddParagraph calls must come before Render, since Render reads the list
' once. Section-wide settings from the constructor become the text item's presentation, and any
' paragraph-level bold or colour switches the item to HTML rendering.
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Interfaces
Imports System.Drawing


Namespace Sections
    Public Class NonBreakingTextSection : Implements IReportSection

        Private _pageType As PageType
        ''' <summary>
        ''' Filled by AddParagraph in call order; Render joins the paragraphs in that same order.
        ''' </summary>
        Private _paragraphs As New List(Of Paragraph)
        Private _alignment As AlignmentH
        Private _borders As AbstractBorderType
        Private _isBold As Boolean
        Private _isUnderline As Boolean
        Private _fontColour As Color?
        Private _backColour As Color?
        Private _isHtml As Boolean
        Private _pageBreakBefore As Boolean
        Private _pageBreakAfter As Boolean
        Private _leftPadding As Integer?
        Private _fontType As FontType?
        Private _fontSize As Double?

        Public Sub New(pageType As PageType, Optional alignment As AlignmentH = AlignmentH.MiddleLeft, Optional borders As AbstractBorderType = AbstractBorderType.None, Optional isBold As Boolean = False, Optional isUnderline As Boolean = False, Optional fontSize As Double? = Nothing, Optional fontColour As Color? = Nothing, Optional backColour As Color? = Nothing, Optional isHtml As Boolean = False, Optional pageBreakBefore As Boolean = False, Optional pageBreakAfter As Boolean = False, Optional leftPadding As Integer? = 0, Optional fontType As FontType? = Nothing)
            _pageType = pageType
            _alignment = alignment
            _borders = borders
            _isBold = isBold
            _isUnderline = isUnderline
            _fontColour = fontcolour
            _backColour = backColour
            _isHtml = isHtml
            _pageBreakBefore = pageBreakBefore
            _pageBreakAfter = pageBreakAfter
            _leftPadding = leftPadding
            _fontType = fontType
            _fontSize = fontSize
        End Sub

        Public Sub AddParagraph(text As String, Optional isBold As Boolean = False, Optional fontColour As Color? = Nothing, Optional format As String = Nothing, Optional isNumber As Boolean = False, Optional isDate As Boolean = False)
            _paragraphs.Add(New Paragraph(text, isBold, fontColour, format, isNumber, isDate))
        End Sub
        
        Friend Function Render() As Telerik.Reporting.SubReport Implements IReportSection.Render
            
            Dim textItem As New TextItem
            ' Starts from the constructor's flag and is switched on when any paragraph needs
            ' markup.
            Dim isHtml As Boolean = _isHtml
            For Each paragr As Paragraph In _paragraphs
                ' Formats use String.Format under the current culture. IsNumber parses the text as
                ' Decimal first, so under an English culture format "{0:N2}" turns "1234.5" into
                ' "1,234.50". IsDate parses the text as a DateTime, and otherwise the text is
                ' inserted as is. Text that cannot be parsed makes Convert throw.
                If paragr.Format IsNot Nothing AndAlso paragr.IsNumber Then
                    paragr.Text = String.Format(paragr.Format, Convert.ToDecimal(paragr.Text))
                ElseIf paragr.Format IsNot Nothing AndAlso paragr.IsDate Then
                    paragr.Text = String.Format(paragr.Format, Convert.ToDateTime(paragr.Text))
                ElseIf paragr.Format IsNot Nothing Then
                    paragr.Text = String.Format(paragr.Format, paragr.Text)
                End If

                If (paragr.FontColour.HasValue) Then
                    ' A paragraph colour is written as an HTML colour span. The section-wide font
                    ' colour is then cleared, so it no longer applies to the text item on this or
                    ' any later Render.
                    textItem.Text &= String.Format("<span style=""color:{0};"">", ColorTranslator.ToHtml(paragr.FontColour.Value))
                    _fontColour = Nothing
                End If

                If (paragr.IsBold) Then
                    textItem.Text &= "<b>"
                End If

                ' Each paragraph ends with a newline placed inside its bold and span tags.
                textItem.Text &= paragr.Text
                textItem.Text &= ControlChars.NewLine

                If (paragr.IsBold) Then
                    textItem.Text &= "</b>"
                End If

                If (paragr.FontColour.HasValue) Then
                    textItem.Text &= "</span>"
                End If

                ' The b and span tags only take effect when the text is treated as HTML, so either
                ' flag forces isHtml.
                If (paragr.IsBold OrElse paragr.FontColour.HasValue) Then
                    isHtml = True
                End If

            Next

            ' Without a size the font defaults to 8, and the field keeps that value afterwards.
            If Not _fontSize.HasValue Then
                _fontSize = 8
            End If

            textItem.Presentation = New PresentationItem() With _
                    {
                        .FontSize = _fontSize,
                        .AlignmentH = _alignment
                    }

            If _fontType.HasValue Then
                ' The font name is the FontType member's name as text.
                textItem.Presentation.FontName = _fontType.ToString()
            End If


            If _fontColour.HasValue Then
                textItem.Presentation.FontColor = _fontColour.Value

            End If

            If _backColour.HasValue Then
                textItem.Presentation.BackColor = _backColour.Value
            End If

            If _isBold Then
                textItem.Presentation.Bold = True
            End If

            If _isUnderline Then
                textItem.Presentation.Underline = True
            End If

            ' leftPadding must hold a value here because .Value is read; its default is 0.
            Dim sec As New TextSection(_pageType, textItem, _leftPadding.Value, Nothing, _borders, Nothing, isHtml, _pageBreakBefore, _pageBreakAfter)

            Return sec.Render
        End Function

        ''' <summary>
        ''' This is a value type, so Render's loop works on copies and its formatted text is not
        ''' written back into the list. Each Render therefore formats from the text as it was added.
        ''' </summary>
        Public Structure Paragraph
            Public Text As String
            Public IsBold As Boolean
            Public FontColour As Color?
            Public Format As String
            Public IsNumber As Boolean
            Public IsDate As Boolean

            Public Sub New(text As String, isBold As Boolean, fontColour As Color?, format As String, isNumber As Boolean, isDate As Boolean)
                Me.Text = text
                Me.IsBold = isBold
                Me.FontColour = fontColour
                Me.Format = format
                Me.IsNumber = isNumber
                Me.IsDate = isDate
            End Sub

        End Structure

    End Class
End Namespace
