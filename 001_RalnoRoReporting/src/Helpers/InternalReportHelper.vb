' Builds Telerik Reporting items (text boxes, HTML text boxes, picture boxes and line separators),
' along with the expression strings, format strings, borders and conditional formatting rules they
' use, all sized and placed in pixels. The Create methods take leftPosition and topPosition ByRef
' and advance them past the new item, so a caller can pass the same variables to successive calls
' and lay items out one after another. Each text item's style is filled from a PresentationItem
' through ApplyPresentation. GetDataExpression serves both bound cells and conditional formatting
' filters. CalculateHeight measures text with GDI+ so a caller can choose a height before creating
' a box.
Imports System.Drawing
Imports System.IO
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports Telerik.Reporting

Namespace Helpers
    Friend Class InternalReportHelper

        ''' <summary>
        ''' Creates a text box sized width by height at (leftPosition, topPosition), then moves the
        ''' caller's positions past it unless the matching suppress flag is set. width must have a
        ''' value, because width.Value is read without a check. Border flags are applied after the
        ''' presentation style, so they add sides to it but never remove sides it already set.
        ''' </summary>
        Friend Function CreateTextBox(value As String, width As Integer?, presentationItem As PresentationItem, Optional id As String = Nothing, Optional format As String = Nothing, Optional ByRef leftPosition As Integer = 0, Optional ByRef suppressIncrementingLeft As Boolean = False, Optional ByRef topPosition As Integer = 0, Optional ByRef suppressIncrementingTop As Boolean = False, Optional height As Integer = 20, Optional hasVerticalBorders As Boolean = False, Optional hasHorizontalBorders As Boolean = False, Optional hasTopBorder As Boolean = False, Optional hasBottomBorder As Boolean = False, Optional anchoring As Boolean = False, Optional isCheckbox As Boolean = False, Optional hasIndent As Boolean = False, Optional hasMultilinePadding As Boolean = False) As TextBox
            Dim textBox As New TextBox

            If id IsNot Nothing Then
                textBox.Name = id
            End If

            ' Horizontal borders are shorthand for both top and bottom borders. These flags are
            ' ByVal, so the caller's values stay unchanged.
            If hasHorizontalBorders = True Then
                hasTopBorder = True
                hasBottomBorder = True
            End If

            textBox.Value = value
            textBox.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Pixel(width.Value), Telerik.Reporting.Drawing.Unit.Pixel(height))
            textBox.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Pixel(leftPosition), Telerik.Reporting.Drawing.Unit.Pixel(topPosition))
            ' Example: leftPosition 0 and width 100 place the box at x 0 and leave leftPosition at
            ' 100 for the next item. topPosition also advances by the height unless
            ' suppressIncrementingTop is True, so a row of cells needs that flag.
            If suppressIncrementingLeft = False Then leftPosition += CInt(textBox.Size.Width.Value)
            If suppressIncrementingTop = False Then topPosition += CInt(textBox.Size.Height.Value)
            textBox.Format = format

            ApplyPresentation(textBox.Style, presentationItem)

            ' Horizontal padding is applied only when the box is wide enough. With an indent,
            ' width 100 gets 15 px left and 5 px right, while width 18 gets only the 15 px left.
            ' Without an indent, width 8 gets only 5 px left.
            If hasIndent Then
                If width > 15 Then textBox.Style.Padding.Left = Telerik.Reporting.Drawing.Unit.Pixel(15)
                If width > 20 Then textBox.Style.Padding.Right = Telerik.Reporting.Drawing.Unit.Pixel(5)
            Else
                If width > 5 Then textBox.Style.Padding.Left = Telerik.Reporting.Drawing.Unit.Pixel(5)
                If width > 10 Then textBox.Style.Padding.Right = Telerik.Reporting.Drawing.Unit.Pixel(5)
            End If
            ' Boxes 10 px high or less keep the style's own vertical padding unless multiline
            ' padding is requested.
            If hasMultilinePadding = True Then
                textBox.Style.Padding.Top = Telerik.Reporting.Drawing.Unit.Pixel(6)
                textBox.Style.Padding.Bottom = Telerik.Reporting.Drawing.Unit.Pixel(15)
            ElseIf height > 10 Then
                textBox.Style.Padding.Top = Telerik.Reporting.Drawing.Unit.Pixel(3)
                textBox.Style.Padding.Bottom = Telerik.Reporting.Drawing.Unit.Pixel(3)
            End If

            Dim textangle As Double = CDbl(presentationItem.Angle)
            textBox.Angle = textangle

            ' Checkbox boxes are shrunk to a square and centred in the cell. leftPosition has
            ' already been advanced at this point, so subtracting width returns to the cell's
            ' start. Example: start 0, width 40 and FontSize 10 give leftPosition 40, x = 40 - 40
            ' - 5 + 20 = 15, y moved down 4 px, and a side of 20 - 10 = 10 px.
            If isCheckbox = True Then
                textBox.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(CDbl(leftPosition - width - CInt(presentationItem.FontSize / 2) + CInt(width / 2))), textBox.Location.Y + Telerik.Reporting.Drawing.Unit.Pixel(4))
                textBox.Size = New Telerik.Reporting.Drawing.SizeU(textBox.Height - Telerik.Reporting.Drawing.Unit.Pixel(CInt(presentationItem.FontSize)), textBox.Height - Telerik.Reporting.Drawing.Unit.Pixel(CInt(presentationItem.FontSize)))
                anchoring = False
                textBox.Style.BorderStyle.Left = Telerik.Reporting.Drawing.BorderType.Solid
                textBox.Style.BorderStyle.Right = Telerik.Reporting.Drawing.BorderType.Solid
                textBox.Style.BorderStyle.Top = Telerik.Reporting.Drawing.BorderType.Solid
                textBox.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.Solid
            End If


            If hasVerticalBorders Then
                textBox.Style.BorderStyle.Left = Telerik.Reporting.Drawing.BorderType.Solid
                textBox.Style.BorderStyle.Right = Telerik.Reporting.Drawing.BorderType.Solid
            End If

            If hasTopBorder Then
                textBox.Style.BorderStyle.Top = Telerik.Reporting.Drawing.BorderType.Solid
            End If

            If hasBottomBorder Then
                textBox.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.Solid
            End If
            ' Adding the two AnchoringStyles values combines the flags, anchoring the box to both
            ' left and top.
            If anchoring Then
                textBox.Anchoring = Telerik.Reporting.AnchoringStyles.Left + Telerik.Reporting.AnchoringStyles.Top
            End If

            ' The border color is set last and as the default, so every solid side set above is
            ' drawn in black, whether it came from the presentation, the checkbox or the flags.
            textBox.Style.BorderColor.Default = Color.Black

            Return textBox
        End Function

        ''' <summary>
        ''' Creates an HTML text box at (leftPosition, topPosition) and always advances both
        ''' positions by its size, since there are no suppress flags here. A missing
        ''' PresentationItem is replaced by a default one, and anchoring is set only when a value is
        ''' given.
        ''' </summary>
        Friend Function CreateHTMLTextBox(value As String, width As Integer?, Optional presentationItem As PresentationItem = Nothing, Optional id As String = Nothing, Optional ByRef leftPosition As Integer = 0, Optional ByRef topPosition As Integer = 0, Optional height As Integer = 20, Optional anchoring As Telerik.Reporting.AnchoringStyles? = Nothing, Optional hasMultilinePadding As Boolean = False) As HtmlTextBox
            Dim htmlTextBox As New HtmlTextBox

            If id IsNot Nothing Then
                htmlTextBox.Name = id
            End If

            If presentationItem Is Nothing Then presentationItem = New PresentationItem

            ' A value containing "=Fields." is treated as a report expression. Every "=" is
            ' removed and the field is wrapped in Replace calls, so the report escapes & and turns
            ' line breaks into <br> when it renders. Example: "=Fields.Notes" becomes
            ' =Replace(Replace(Fields.Notes,"&","&amp;"),"…","<br>"), with an actual carriage
            ' return and line feed between the quotes.
            If value?.Contains("=Fields.") Then
                value = value.Replace("=", "")
                value = String.Format("=Replace(Replace({0},""&"",""&amp;""),""{1}"",""<br>"")", value, vbCrLf)
            Else
                ' & is escaped first, so the &#60; entities added afterwards are not escaped
                ' again.
                value = value?.Replace("&", "&amp;")
                value = value?.Replace("<", "&#60;")
                value = value?.Replace(vbCrLf, "<br>")
            End If
            htmlTextBox.Value = value
            htmlTextBox.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Pixel(width.Value), Telerik.Reporting.Drawing.Unit.Pixel(height))
            htmlTextBox.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Pixel(leftPosition), Telerik.Reporting.Drawing.Unit.Pixel(topPosition))
            leftPosition += CInt(htmlTextBox.Size.Width.Value)
            topPosition += CInt(htmlTextBox.Size.Height.Value)
            ApplyPresentation(htmlTextBox.Style, presentationItem)

            ' Horizontal padding is a fixed 5 px on each side, unlike CreateTextBox, which scales
            ' it to the width.
            htmlTextBox.Style.Padding.Left = Telerik.Reporting.Drawing.Unit.Pixel(5)
            htmlTextBox.Style.Padding.Right = Telerik.Reporting.Drawing.Unit.Pixel(5)
            If hasMultilinePadding = True Then
                htmlTextBox.Style.Padding.Top = Telerik.Reporting.Drawing.Unit.Pixel(6)
                htmlTextBox.Style.Padding.Bottom = Telerik.Reporting.Drawing.Unit.Pixel(15)
            Else
                htmlTextBox.Style.Padding.Top = Telerik.Reporting.Drawing.Unit.Pixel(3)
                htmlTextBox.Style.Padding.Bottom = Telerik.Reporting.Drawing.Unit.Pixel(3)
            End If
            If anchoring.HasValue Then htmlTextBox.Anchoring = anchoring.Value

            Return htmlTextBox
        End Function

        ''' <summary>
        ''' Creates a picture box that shows either a data field or an image from a stream, using
        ''' the same ByRef position and border flag rules as CreateTextBox. When field is Nothing,
        ''' imageStream must hold a readable image, because it is decoded into a Bitmap straight
        ''' away.
        ''' </summary>
        Friend Function CreatePictureBox(width As Integer?, Optional field As String = Nothing, Optional imageStream As MemoryStream = Nothing, Optional id As String = Nothing, Optional ByRef leftPosition As Integer = 0, Optional ByRef suppressIncrementingLeft As Boolean = False, Optional ByRef topPosition As Integer = 0, Optional ByRef suppressIncrementingTop As Boolean = False, Optional height As Integer = 20, Optional hasVerticalBorders As Boolean = False, Optional hasHorizontalBorders As Boolean = False, Optional hasTopBorder As Boolean = False, Optional hasBottomBorder As Boolean = False) As PictureBox
            Dim pictureBox As New PictureBox

            If id IsNot Nothing Then
                pictureBox.Name = id
            End If
            If hasHorizontalBorders = True Then
                hasTopBorder = True
                hasBottomBorder = True
            End If

            ' If evaluates the Bitmap branch only when field is Nothing, so the stream is not read
            ' when a field expression is given.
            pictureBox.Value = If(field, New Bitmap(imageStream))
            pictureBox.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Pixel(width.Value), Telerik.Reporting.Drawing.Unit.Pixel(height))
            pictureBox.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Pixel(leftPosition), Telerik.Reporting.Drawing.Unit.Pixel(topPosition))
            ' ScaleProportional fits the image in the box while keeping its aspect ratio.
            pictureBox.Sizing = Telerik.Reporting.Drawing.ImageSizeMode.ScaleProportional
            If suppressIncrementingLeft = False Then leftPosition += CInt(pictureBox.Size.Width.Value)
            If suppressIncrementingTop = False Then topPosition += CInt(pictureBox.Size.Height.Value)

            pictureBox.Style.BorderColor.Default = Color.Black

            If hasVerticalBorders Then
                pictureBox.Style.BorderStyle.Left = Telerik.Reporting.Drawing.BorderType.Solid
                pictureBox.Style.BorderStyle.Right = Telerik.Reporting.Drawing.BorderType.Solid
            End If

            If hasTopBorder Then
                pictureBox.Style.BorderStyle.Top = Telerik.Reporting.Drawing.BorderType.Solid
            End If

            If hasBottomBorder Then
                pictureBox.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.Solid
            End If

            Return pictureBox
        End Function

        ''' <summary>
        ''' Draws a line as a filled black text box with no text. leftPosition and topPosition are
        ''' ByVal here, so the caller's positions do not move even though CreateTextBox advances its
        ''' own copies. Example: width 200 and lineHeight 1 give a 201 by 1 px box.
        ''' </summary>
        Friend Function CreateLineSeperator(width As Integer, lineHeight As Integer, Optional leftPosition As Integer = 0, Optional topPosition As Integer = 0) As TextBox
            Dim lineWidth As Integer? = width + 1
            Dim lineItem = New PresentationItem With {.BackColor = Color.Black, .FontColor = Color.Black}
            Dim lineBox = CreateTextBox(Nothing, lineWidth, lineItem, , , leftPosition, False, topPosition, False, lineHeight)

            ' Vertical padding is forced to zero, because a separator taller than 10 px would
            ' otherwise get 3 px top and bottom from CreateTextBox.
            lineBox.Style.Padding.Bottom = Telerik.Reporting.Drawing.Unit.Pixel(0)
            lineBox.Style.Padding.Top = Telerik.Reporting.Drawing.Unit.Pixel(0)
            Return lineBox
        End Function

        ''' <summary>
        ''' Applies every border in setList, each in the same color, only when borders shares at
        ''' least one flag with checkList. An empty checkList, or no shared flag, leaves the style
        ''' untouched.
        ''' </summary>
        Friend Sub SetBorders(style As Telerik.Reporting.Drawing.Style, borders As AbstractBorderType, checkList As List(Of AbstractBorderType), setList As List(Of BorderType), Optional borderColor As Color? = Nothing)
            Dim proceed As Boolean = False

            For Each border As AbstractBorderType In checkList
                If borders.HasFlag(border) Then
                    proceed = True
                    Exit For
                End If
            Next

            If proceed Then
                For Each border As BorderType In setList
                    SetBorders(style, border, borderColor)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sets a 1 px border in StyleDefaults.BORDERTYPE, using the given color or
        ''' StyleDefaults.BORDERCOLOR when none is given. All sets the style's defaults for every
        ''' side at once. Any other value is read as flags, and only the sides it contains are set,
        ''' so a combination of two sides sets just those two.
        ''' </summary>
        Friend Sub SetBorders(style As Telerik.Reporting.Drawing.Style, borderType As BorderType, Optional borderColor As Color? = Nothing)
            Dim useBorderType As Telerik.Reporting.Drawing.BorderType = StyleDefaults.BORDERTYPE

            If Not borderColor.HasValue Then borderColor = StyleDefaults.BORDERCOLOR
            style.BorderWidth.Default = Telerik.Reporting.Drawing.Unit.Pixel(1)

            If borderType = RalnoRo.Reporting.Constants.BorderType.All Then
                style.BorderStyle.Default = useBorderType
                style.BorderColor.Default = borderColor.Value
            Else
                If borderType.HasFlag(RalnoRo.Reporting.Constants.BorderType.Left) Then
                    style.BorderStyle.Left = useBorderType
                    style.BorderColor.Left = borderColor.Value
                End If
                If borderType.HasFlag(RalnoRo.Reporting.Constants.BorderType.Right) Then
                    style.BorderStyle.Right = useBorderType
                    style.BorderColor.Right = borderColor.Value
                End If
                If borderType.HasFlag(RalnoRo.Reporting.Constants.BorderType.Top) Then
                    style.BorderStyle.Top = useBorderType
                    style.BorderColor.Top = borderColor.Value
                End If
                If borderType.HasFlag(RalnoRo.Reporting.Constants.BorderType.Bottom) Then
                    style.BorderStyle.Bottom = useBorderType
                    style.BorderColor.Bottom = borderColor.Value
                End If
            End If
        End Sub

        ''' <summary>
        ''' Picks the display format for a data item. A missing item or a Boolean gets none, and a
        ''' String gets the item's own Format. Any other type gets a default by type, which a
        ''' non-empty Format on the item replaces.
        ''' </summary>
        Friend Function GetFormatString(dataItem As IDataItem) As String
            If dataItem Is Nothing Then Return Nothing

            'Boolean check box require no formatting
            If dataItem.Type Is GetType(Boolean) Then Return Nothing

            'String format already contains formatting information
            If dataItem.Type Is GetType(String) Then Return dataItem.Format

            Dim returnFormat As String = Nothing

            ' Type defaults: a Date item gets the date-time format and TimeSpan the time format.
            ' Integer gets thousands separators with no decimals, so 1234 shows as 1,234. Decimal
            ' gets separators and up to three decimals.
            If dataItem.Type Is GetType(Date) Then returnFormat = DateFormats.Default_Report_Date
            If dataItem.Type Is GetType(Date) Then returnFormat = DateFormats.Default_Report_DateTime
            If dataItem.Type Is GetType(TimeSpan) Then returnFormat = DateFormats.Default_Report_Time
            If dataItem.Type Is GetType(Integer) Then returnFormat = "{0:n0}"
            If dataItem.Type Is GetType(Decimal) Then returnFormat = "{0:###,0.###}"
            ' Types with no default and no Format return Nothing.
            If Not String.IsNullOrEmpty(dataItem.Format) Then returnFormat = dataItem.Format

            Return returnFormat
        End Function

        ''' <summary>
        ''' Overload that unpacks a DataBoundItem's field, type, format and prefix.
        ''' </summary>
        Friend Function GetDataExpression(dataBoundItem As DataBoundItem, expressionType As ExpressionType, Optional columnType As ColumnType? = Nothing) As String
            Return GetDataExpression(dataBoundItem.Field, dataBoundItem.Type, expressionType, dataBoundItem.Format, columnType, dataBoundItem.Prefix)
        End Function

        ''' <summary>
        ''' Builds a Telerik expression string for a field. For BoundData the result is "=" followed
        ''' by an optional quoted prefix, an optional Format call, and the field or a Boolean IIF.
        ''' Example: field Amount, Decimal, prefix "$" and format "{0:n2}" give
        ''' ='$'+Format('{0:n2}', Fields.Amount). Without a prefix the format is not used here.
        ''' </summary>
        Friend Function GetDataExpression([field] As String, type As Type, expressionType As ExpressionType, Optional format As String = Nothing, Optional columnType As ColumnType? = Nothing, Optional prefix As String = "") As String
            'DateTimeEpoch should show the date, while date, datetime and time show the properly formatted time
            If columnType = RalnoRo.Reporting.Constants.ColumnType.TimeColumn Then [field] += "_ASDATETIME"

            Select Case expressionType
                Case RalnoRo.Reporting.Constants.ExpressionType.BoundData
                    Dim expr As String = "="
                    'Normal Data expression
                    If prefix <> "" Then
                        expr += "'" & prefix & "'+"
                        If format IsNot Nothing AndAlso Not type Is GetType(Boolean) Then expr += String.Format("Format('{0}', ", format)
                    End If
                    ' Boolean fields become text. No format gives Yes/No, and YesNull, PassNull
                    ' and FailNull show their word for true and an empty string otherwise. Any
                    ' other Boolean format falls through to the raw field.
                    If type Is GetType(Boolean) AndAlso format Is Nothing Then
                        expr += "IIF(Fields." & [field] & " = true, 'Yes', 'No')"
                    ElseIf type Is GetType(Boolean) AndAlso format = "YesNull" Then
                        expr += "IIF(Fields." & [field] & " = true, 'Yes', '')"
                    ElseIf type Is GetType(Boolean) AndAlso format = "PassNull" Then
                        expr += "IIF(Fields." & [field] & " = true, 'Pass', '')"
                    ElseIf type Is GetType(Boolean) AndAlso format = "FailNull" Then
                        expr += "IIF(Fields." & [field] & " = true, 'Fail', '')"
                    Else
                        expr += "Fields." & [field]
                    End If

                    ' Closes the Format call opened above under the same conditions, so the
                    ' parentheses stay balanced.
                    If prefix <> "" AndAlso format IsNot Nothing AndAlso Not type Is GetType(Boolean) Then expr += ")"

                    Return expr
                Case RalnoRo.Reporting.Constants.ExpressionType.AggregatedSum
                    Return "=Sum(Fields." & [field] & ")"
                Case RalnoRo.Reporting.Constants.ExpressionType.AggregatedAverage
                    Return "=Avg(Fields." & [field] & ")"
                Case RalnoRo.Reporting.Constants.ExpressionType.AggregatedCount
                    Return "='Rows: ' + Count(Fields." & [field] & ")"
                ' Counts non-null values. For a Boolean it counts only rows where the field is
                ' true, so false rows are left out as well.
                Case RalnoRo.Reporting.Constants.ExpressionType.AggregatedCountExclNull
                    If type Is GetType(Boolean) Then
                        Return "=Sum(IIF(Fields." & [field] & " = true, 1, 0))"
                    Else
                        Return "=Sum(IIF(Fields." & [field] & ".GetType() Is GetType(DBNull), 0, 1))"
                    End If
                Case RalnoRo.Reporting.Constants.ExpressionType.AlternateSpacing
                    ' Unlike the other cases, this expression has no leading "=" and yields 0 or
                    ' 1, alternating by row.
                    Return "RowNumber()%2"
                Case RalnoRo.Reporting.Constants.ExpressionType.PageNumbering
                    ' Example: field "Page" gives ='Page ' + PageNumber + ' of ' + PageCount,
                    ' which renders like "Page 2 of 5".
                    Return "='" & [field] & " ' + PageNumber + ' of ' + PageCount"
                Case RalnoRo.Reporting.Constants.ExpressionType.DateTimeNow
                    ' The {0:…} wrapper is stripped from the default date-time format so it can be
                    ' passed to ToString inside the expression.
                    Return "='" & [field] & "' + NOW().ToString('" & StripFormattingDirectives(DateFormats.Default_Report_DateTime) & "')"
                ' Expression types not listed give an empty string.
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Adds one Telerik formatting rule per entry in the list. A Nothing list adds none.
        ''' </summary>
        Friend Sub ApplyConditionalFormatting(conditionalFormattingCollection As Telerik.Reporting.Drawing.ConditionalFormatting, conditionalFormatingList As List(Of ConditionalFormattingRule), expressionType As ExpressionType)
            If conditionalFormatingList Is Nothing Then Return

            For Each rule As ConditionalFormattingRule In conditionalFormatingList
                conditionalFormattingCollection.Add(GetFormattingRule(rule, expressionType))
            Next

        End Sub

        ''' <summary>
        ''' Turns one rule into a Telerik FormattingRule with a single filter: the field's
        ''' expression, the mapped operator, and the condition prefixed with "=" so it is read as an
        ''' expression. Example: field Total, GreaterThan and condition 100 under BoundData give
        ''' "=Fields.Total" GreaterThan "=100".
        ''' </summary>
        Friend Function GetFormattingRule(cf As ConditionalFormattingRule, expressionType As ExpressionType) As Telerik.Reporting.Drawing.FormattingRule
            Dim formattingRule As New Telerik.Reporting.Drawing.FormattingRule

            Dim ruleOperator As Telerik.Reporting.FilterOperator
            Select Case cf.FilterOperator
                Case FormattingRuleOperator.Equal
                    ruleOperator = Telerik.Reporting.FilterOperator.Equal
                Case FormattingRuleOperator.GreaterThan
                    ruleOperator = Telerik.Reporting.FilterOperator.GreaterThan
                Case FormattingRuleOperator.GreaterOrEqual
                    ruleOperator = Telerik.Reporting.FilterOperator.GreaterOrEqual
                Case FormattingRuleOperator.LessThan
                    ruleOperator = Telerik.Reporting.FilterOperator.LessThan
                Case FormattingRuleOperator.LessOrEqual
                    ruleOperator = Telerik.Reporting.FilterOperator.LessOrEqual
            End Select

            ' The field is passed as String, so BoundData yields a plain =Fields.x with no Boolean
            ' IIF, and the empty default prefix adds no Format wrapper.
            formattingRule.Filters.Add(New Telerik.Reporting.Filter(GetDataExpression(cf.Field, GetType(String), expressionType), ruleOperator, "=" & cf.Condition))
            ' The rule's style receives the whole presentation, so font, colors and alignment all
            ' switch when the filter matches.
            ApplyPresentation(formattingRule.Style, cf.Presentation)

            Return formattingRule
        End Function

        ''' <summary>
        ''' Copies a PresentationItem onto a style. Alignments other than the listed values leave
        ''' the style's alignment as it was. Font size is in points, while box sizes elsewhere are
        ''' in pixels. Of the border types, only All is acted on here, setting all four sides solid.
        ''' </summary>
        Private Sub ApplyPresentation(style As Telerik.Reporting.Drawing.Style, presentation As PresentationItem)
            Select Case presentation.AlignmentH
                Case AlignmentH.MiddleLeft
                    style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Left
                Case AlignmentH.MiddleCenter
                    style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Center
                Case AlignmentH.MiddleRight
                    style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Right
            End Select

            Select Case presentation.AlignmentV
                Case AlignmentV.Top
                    style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Top
                Case AlignmentV.Middle
                    style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
                Case AlignmentV.Bottom
                    style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Bottom
            End Select

            style.Font.Size = Telerik.Reporting.Drawing.Unit.Point(Convert.ToDouble(presentation.FontSize))
            style.Font.Name = presentation.FontName
            style.Font.Bold = presentation.Bold
            style.Color = presentation.FontColor
            style.BackgroundColor = presentation.BackColor
            style.Font.Italic = presentation.Italics
            style.Font.Underline = presentation.Underline

            Select Case presentation.BorderType
                Case BorderType.All
                    style.BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.Solid
                    style.BorderStyle.Top = Telerik.Reporting.Drawing.BorderType.Solid
                    style.BorderStyle.Left = Telerik.Reporting.Drawing.BorderType.Solid
                    style.BorderStyle.Right = Telerik.Reporting.Drawing.BorderType.Solid
            End Select
        End Sub

        ''' <summary>
        ''' Removes every "{0:" and every "}", so "{0:dd/MM/yyyy HH:mm}" becomes "dd/MM/yyyy HH:mm".
        ''' Nothing is returned as Nothing.
        ''' </summary>
        Friend Function StripFormattingDirectives(format As String) As String
            If format IsNot Nothing Then
                Return format.Replace("{0:", "").Replace("}", "")
            Else
                Return format
            End If
        End Function

        ''' <summary>
        ''' Estimates the pixel height a text needs at a given font and width by measuring it with
        ''' GDI+ against the screen's graphics. Empty or Nothing text gives 0. With no width, or
        ''' text narrower than the width, the result is the measured height plus 6 px. Otherwise
        ''' lines are counted by a word wrap and multiplied by the height of one line.
        ''' </summary>
        Friend Function CalculateHeight(text As String, fontName As String, fontSize As Double, Optional width As Integer? = Nothing, Optional isBold As Boolean = False, Optional isItalic As Boolean = False, Optional isUnderline As Boolean = False) As Integer
            Dim textStyle As FontStyle
            If isBold = True Then
                textStyle = textStyle Or System.Drawing.FontStyle.Bold
            End If
            If isItalic = True Then
                textStyle = textStyle Or System.Drawing.FontStyle.Italic
            End If
            If isUnderline = True Then
                textStyle = textStyle Or System.Drawing.FontStyle.Underline
            End If
            If String.IsNullOrEmpty(text) Then Return 0

            Dim textFont = New Font(fontName, CSng(fontSize), textStyle)

            Dim measureGraphics = Graphics.FromHwnd(IntPtr.Zero)

            ' One line's height is taken from the first character alone and stands for every line
            ' in this font.
            Dim oneLineSize = measureGraphics.MeasureString(text.Substring(0, 1), textFont)
            Dim textSize = measureGraphics.MeasureString(text, textFont)
            Dim totalHeight As Integer = textSize.Height
            ' Example: width 200 and text measuring 150 px wide return the measured height plus 6,
            ' with no wrapping.
            If width Is Nothing OrElse width >= textSize.Width Then
                textFont.Dispose()
                measureGraphics.Dispose()
                Return totalHeight + 6
            End If

            'Fix for height of text if it has linebreaks
            'Only calculate when needed
            Dim maxWidth As Integer = width - 10
            Dim totalLines As Integer = 1
            Dim currentStringLength As Integer = 0              'Initialize the current string length
            Dim spaceWidth As Integer = measureGraphics.MeasureString(" ", textFont).Width
            ' Each explicit line break starts a new line and adds one to the count, even when the
            ' text before it is short.
            Dim lineBreaks = text.Split(vbNewLine).ToList()

            'Find the width of each word and add it to the total width
            For outerIterator As Integer = 0 To lineBreaks.Count - 1
                Dim word = lineBreaks(outerIterator).Split(" ").ToList()
                For innerIterator As Integer = 0 To word.Count - 1
                    ' Every word except the last on a line also carries the width of one space, so
                    ' no space is counted at the end of a line.
                    Dim wordWidth As Integer = measureGraphics.MeasureString(word(innerIterator), textFont).Width

                    'If the word is not the last word then add the space width
                    If innerIterator < word.Count - 1 Then
                        wordWidth += spaceWidth
                    End If

                    ' A word that no longer fits within maxWidth (the width less 10 px) starts a
                    ' new line and adds one to totalLines. Example: maxWidth 100 and two words of
                    ' 60 px each leave totalLines at 2.
                    If currentStringLength + wordWidth <= maxWidth Then
                        currentStringLength += wordWidth
                    Else
                        totalLines += 1
                        currentStringLength = wordWidth
                    End If
                Next

                'If the line is not the last line then increase the total height
                If outerIterator < lineBreaks.Count - 1 Then
                    totalLines += 1
                End If

                'After a linebreak reset the string
                currentStringLength = 0
            Next

            'Fix based on total lines added
            totalHeight = oneLineSize.Height * totalLines

            textFont.Dispose()
            measureGraphics.Dispose()
            Return totalHeight + 6
        End Function

    End Class

End Namespace
