' Lays out text, number and image items as rows across the report width and renders them as a
' Telerik sub-report split into pages. Callers add items with AddItem or AddDecimalItem. An item
' without an explicit width fills the rest of the row and closes it. Render then works in order:
' it measures item and row heights, stretches rows under multi-row items, and sums keep-together
' groups. It then inserts filler rows at page breaks, places every item at an absolute position,
' and puts each page's items into its own panel. Render rewrites the row list, the page count and
' the collected items, so it works on the state that the AddItem calls built up.
Imports System.Drawing
Imports System.IO
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports Telerik.Reporting

Namespace Sections
	Public Class FlowTextSection
        Implements IReportSection

		Private ReadOnly _report As BaseReport
        Private ReadOnly _pageType As PageType
		''' <summary>
		''' Starts with one empty row. Render replaces it with the paginated list, which includes
		''' filler page-break rows and repeated header rows.
		''' </summary>
		Private _flowTextRows As List(Of FlowTextRow) = New List(Of FlowTextRow)
		Private ReadOnly _fixedHeight As Integer? = Nothing
		Private ReadOnly _hideOutlineBorder As Boolean
		Private ReadOnly _fontSize As Double
		Private ReadOnly _leftPadding As Integer
        Private ReadOnly _internalReportHelper As InternalReportHelper = New InternalReportHelper()
		''' <summary>
		''' Running width of the row being filled: left padding plus explicit item widths. It is
		''' reset to 0 when a fill item closes the row.
		''' </summary>
		Private _currentRowWidth As Integer = 0
		''' <summary>
		''' Index of the row that receives new items. Each item records it as its RowIndex.
		''' </summary>
		Private _currentRowIndex As Integer = 0
		''' <summary>
		''' Every rendered report item tagged with the page it belongs to. Render groups these into
		''' one panel per page.
		''' </summary>
		Private ReadOnly _items As List(Of PageItem) = New List(Of PageItem)
		''' <summary>
		''' One-based page number used to tag items. It grows by one for each page-break row met
		''' during layout.
		''' </summary>
		Private _pageCount As Integer = 1

        Public Property HeaderHeight() As Integer

        Public Property IsHeaderFirstPageOnly() As Boolean

        Public Property FooterHeight() As Integer

        ''' <summary>
        ''' True between an item flagged as keep-together start and one flagged as keep-together
        ''' end. While it is set, rows receive _groupSectionNo.
        ''' </summary>
        Private _isInGroupedSection As Boolean = False
		''' <summary>
		''' Number of the current keep-together group. It goes up after each group ends, so rows in
		''' different groups never share a number.
		''' </summary>
		Private _groupSectionNo As Integer = 1

        ''' <summary>
        ''' Font size defaults to 8 when none is given. The first row is created here so that
        ''' AddItem can always index _flowTextRows(_currentRowIndex).
        ''' </summary>
        Public Sub New(pageType As PageType, Optional fontSize As Double? = Nothing, Optional fixedHeight As Integer? = Nothing, Optional leftPadding As Integer = 0, Optional hideOutlineBorder As Boolean = False)
			If fontSize Is Nothing Then
				fontSize = 8D
			End If
            _report = New BaseReport(pageType, Nothing, "Report")
            _pageType = pageType
			_fixedHeight = fixedHeight
			_hideOutlineBorder = hideOutlineBorder
			_leftPadding = leftPadding
			_fontSize = fontSize.Value
			_flowTextRows.Add(New FlowTextRow())
		End Sub

		''' <summary>
		''' Formats the value with String.Format when a format is given, otherwise with ToString. A
		''' Nothing value therefore becomes an empty string. The result goes to AddItem with no
		''' image.
		''' </summary>
		Public Sub AddDecimalItem(Optional value As Decimal? = Nothing, Optional format As String = Nothing, Optional rowSpan As Integer = 1, Optional width As Integer? = Nothing, Optional alignment As Constants.AlignmentH = Constants.AlignmentH.MiddleLeft, Optional height As Integer? = Nothing, Optional verticalAlignment As Constants.AlignmentV = Constants.AlignmentV.Middle, Optional isBold As Boolean = False, Optional fontSize As Integer? = Nothing, Optional fontColour As Color? = Nothing, Optional backColour As Color? = Nothing, Optional leftPadding As Integer = 0, Optional hasVerticalBorders As Boolean = False, Optional hasHorizontalBorders As Boolean = False, Optional hasTopBorder As Boolean = False, Optional hasBottomBorder As Boolean = False, Optional isKeepTogetherStart As Boolean = False, Optional isKeepTogetherEnd As Boolean = False, Optional isKeepTogetherHeaderStart As Boolean = False, Optional isKeepTogetherHeaderEnd As Boolean = False)
			Dim formattedValue As String
			If format IsNot Nothing Then
				formattedValue = String.Format(format, value)
			Else
				formattedValue = value.ToString()
			End If
			AddItem(formattedValue, rowSpan, Nothing, Nothing, width, alignment, height, verticalAlignment, isBold, fontSize, fontColour, backColour, leftPadding, hasVerticalBorders, hasHorizontalBorders, hasTopBorder, hasBottomBorder, isKeepTogetherStart, isKeepTogetherEnd, isKeepTogetherHeaderStart, isKeepTogetherHeaderEnd)
		End Sub

        ''' <summary>
        ''' Adds an item to the current row. If no width is given, the item takes the remaining
        ''' report width and the next call starts a new row.
        ''' </summary>
        Public Sub AddItem(Optional text As String = "", Optional rowSpan As Integer = 1, Optional image As Byte() = Nothing, Optional imageStream As MemoryStream = Nothing, Optional width As Integer? = Nothing, Optional alignment As Constants.AlignmentH = Constants.AlignmentH.MiddleLeft, Optional height As Integer? = Nothing, Optional verticalAlignment As Constants.AlignmentV = Constants.AlignmentV.Middle, Optional isBold As Boolean = False, Optional fontSize As Integer? = Nothing, Optional fontColour As Color? = Nothing, Optional backColour As Color? = Nothing, Optional leftPadding As Integer = 0, Optional hasVerticalBorders As Boolean = False, Optional hasHorizontalBorders As Boolean = False, Optional hasTopBorder As Boolean = False, Optional hasBottomBorder As Boolean = False, Optional isKeepTogetherStart As Boolean = False, Optional isKeepTogetherEnd As Boolean = False, Optional isKeepTogetherHeaderStart As Boolean = False, Optional isKeepTogetherHeaderEnd As Boolean = False)
			If backColour Is Nothing Then
				backColour = Color.White
			End If
			If fontSize Is Nothing Then
				' A missing item font size falls back to the section font size, converted with
				' CInt.
				fontSize = CInt(_fontSize)
			End If
			Dim endRow As Boolean = False
			' Raw image bytes are wrapped in a stream only when no stream was passed, so a given
			' stream takes precedence.
			If image IsNot Nothing AndAlso imageStream Is Nothing Then
				imageStream = New MemoryStream(image)
			End If
            Dim flowTextItem As FlowTextItem = New FlowTextItem() With {.Text = text, .ImageStream = imageStream, .Height = height, .RowSpan = rowSpan, .RowIndex = _currentRowIndex, .LeftPadding = leftPadding, .HasHorizontalBorders = hasHorizontalBorders, .HasVerticalBorders = hasVerticalBorders, .HasTopBorder = hasTopBorder, .HasBottomBorder = hasBottomBorder}

            flowTextItem.Presentation = New PresentationItem() With {.FontSize = fontSize, .AlignmentH = alignment, .AlignmentV = verticalAlignment}

            With flowTextItem
                If fontColour IsNot Nothing Then
                    .Presentation.FontColor = fontColour.Value
                End If

                If backColour IsNot Nothing Then
                    .Presentation.BackColor = backColour.Value
                End If

                ' The group start is marked on the row, not the item. Render uses it to sum the
                ' group's height and keep the group on one page.
                If isKeepTogetherStart Then
                    _flowTextRows(_currentRowIndex).IsKeepTogetherStart = True
                    _isInGroupedSection = True
                End If

                ' Runs after the start check, so the starting row itself gets the group number.
                If _isInGroupedSection Then
                    _flowTextRows(_currentRowIndex).GroupSectionNo = _groupSectionNo
                End If

                If isBold Then
                    .Presentation.Bold = True
                End If

                ' The first item of a row reserves the left indent: its own padding if positive,
                ' otherwise the section padding.
                If _currentRowWidth = 0 Then
                    If .LeftPadding > 0 Then
                        _currentRowWidth += .LeftPadding
                    Else
                        _currentRowWidth += _leftPadding
                    End If
                End If
                ' An explicit width only adds to the running width. The row stays open for more
                ' items.
                If width IsNot Nothing Then
                    .Width = width
                    _currentRowWidth += .Width
                Else
                    ' A fill item must also leave room for multi-row items from earlier rows that
                    ' sit at the left of this row. Their widths are added before the remainder is
                    ' taken.
                    For Each row As FlowTextRow In _flowTextRows
                        If row.TextItems.Count = 0 Then
                            Continue For
                        End If
                        If _currentRowIndex <> row.TextItems(0).RowIndex Then
                            For Each item As FlowTextItem In row.TextItems
                                ' Items whose span still covers the current row are always
                                ' counted. Items whose span has ended count only if they span
                                ' several rows and belong to the same open keep-together group as
                                ' this row.
                                If flowTextItem.RowIndex >= item.RowIndex + item.RowSpan Then
                                    If item.RowSpan <= 1 OrElse _isInGroupedSection = False OrElse row.GroupSectionNo Is Nothing OrElse CInt(row.GroupSectionNo) <> _groupSectionNo Then
                                        Continue For
                                    End If
                                End If
                                _currentRowWidth += item.Width
                            Next
                        End If
                    Next
                    ' Worked example: report width 700, section padding 10 and one earlier
                    ' 200-wide item give a fill width of 700 - 210 = 490.
                    .Width = _report.Width - _currentRowWidth
                    _currentRowWidth = 0
                    endRow = True
                End If
                _flowTextRows(_currentRowIndex).AddItem(flowTextItem)

                ' Ending a group closes grouped mode and advances the group number for the next
                ' group.
                If isKeepTogetherEnd Then
                    _flowTextRows(_currentRowIndex).IsKeepTogetherEnd = True
                    _isInGroupedSection = False
                    _groupSectionNo += 1
                End If

                If isKeepTogetherHeaderStart Then
                    _flowTextRows(_currentRowIndex).IsKeepTogetherHeaderStart = True
                End If

                If isKeepTogetherHeaderEnd Then
                    _flowTextRows(_currentRowIndex).IsKeepTogetherHeaderEnd = True
                End If

            End With

            ' Only a fill item closes a row. The next item then goes into a fresh row at the next
            ' index.
            If endRow Then
				_currentRowIndex += 1
				_flowTextRows.Add(New FlowTextRow())
			End If
		End Sub

        ''' <summary>
        ''' Builds the sub-report in passes. Each pass depends on the heights or flags set by the
        ''' passes before it.
        ''' </summary>
        Friend Function Render() As SubReport
			Dim currentRowHeight As Integer
			Dim nextRowIndex As Integer
			Dim newRows As List(Of FlowTextRow)
			Dim rowHeight As Integer
			Dim heightOnCurrentPage As Integer
			Dim pageHeight As Integer
			Dim pageBreak As Boolean
			Dim processingGroupedSection As Boolean
			Dim maxRowHeight As Integer
			Dim panel As Panel
			Dim detailSection As DetailSection
			Dim currentTopPosition As Integer
			For Each flowTextRow As FlowTextRow In _flowTextRows
				For Each flowTextItem As FlowTextItem In flowTextRow.TextItems
					' An explicit height is kept as given. Otherwise the height is derived from
					' the image or from the measured text at the item's width.
					Dim isNewHeight As Boolean = flowTextItem.Height IsNot Nothing
					If isNewHeight = False Then
						If flowTextItem.ImageStream Is Nothing = False Then
							Using bmp As New Bitmap(flowTextItem.ImageStream)
								' Scales the image to the item width. For example, a 400×300 image
								' in a 200-wide item gives aspect 2 and height 150. OriginalHeight
								' keeps this image height for later drawing.
								Dim aspect As Decimal = Convert.ToDecimal(bmp.Width) / Convert.ToDecimal(flowTextItem.Width)
								flowTextItem.Height = Convert.ToInt32(Decimal.Divide(bmp.Height, aspect))
								flowTextItem.OriginalHeight = flowTextItem.Height
							End Using
						Else
							flowTextItem.Height = _internalReportHelper.CalculateHeight(flowTextItem.Text, flowTextItem.Presentation.FontName, flowTextItem.Presentation.FontSize.Value, flowTextItem.Width, flowTextItem.Presentation.Bold, flowTextItem.Presentation.Italics, flowTextItem.Presentation.Underline)
						End If
					ElseIf flowTextItem.ImageStream IsNot Nothing Then
						flowTextItem.OriginalHeight = flowTextItem.Height
					End If
					' Only single-row items set row heights here. Multi-row items are reconciled
					' in the next pass, once every row height is known.
					If flowTextItem.RowSpan = 1 Then
						If flowTextItem.Height > flowTextRow.Height Then
							flowTextRow.Height = CInt(flowTextItem.Height)
						End If
					End If
				Next
			Next
			' A multi-row item is compared with the total height of the rows it covers, counted
			' from its row's first-item index.
			For Each flowTextRow As FlowTextRow In _flowTextRows
				For Each flowTextItem As FlowTextItem In flowTextRow.TextItems
					If flowTextItem.RowSpan > 1 Then
						currentRowHeight = 0
						For spannedRowIndex As Integer = flowTextRow.TextItems(0).RowIndex To flowTextRow.TextItems(0).RowIndex + (flowTextItem.RowSpan - 1)
							currentRowHeight += _flowTextRows(spannedRowIndex).Height
						Next
						If flowTextItem.Height < currentRowHeight Then
							flowTextItem.Height = currentRowHeight
						ElseIf flowTextItem.Height > currentRowHeight Then
							' A tall spanning item makes its last covered row taller. For example,
							' rows 20 and 30 under an 80-high item: the second row grows by 30 to
							' 60.
							_flowTextRows(flowTextRow.TextItems(0).RowIndex + (flowTextItem.RowSpan - 1)).Height += CInt(flowTextItem.Height) - currentRowHeight
						End If
					End If
				Next
			Next
			' RequiredHeight is the height used for page fitting. Grouped rows override it next.
			For Each flowTextRow As FlowTextRow In _flowTextRows
				flowTextRow.RequiredHeight = flowTextRow.Height
			Next
			' For each group start, sums the heights of all rows through the row marked as
			' keep-together end. The start row gets the total and the other rows in the group get
			' 0. A matching end row must follow, since the loop stops only there.
			For Each flowTextRow As FlowTextRow In _flowTextRows
				If flowTextRow.IsKeepTogetherStart Then
					rowHeight = 0
					Dim endRow As Boolean = True
					' nextRowIndex follows the loop position, so the summing starts at the group's
					' start row.
					Dim keepTogetherRowIndex As Integer = nextRowIndex
					While endRow
						Dim r As FlowTextRow = _flowTextRows(keepTogetherRowIndex)
						rowHeight += r.Height
						r.RequiredHeight = 0
						keepTogetherRowIndex += 1
						If r.IsKeepTogetherEnd Then
							endRow = False
						End If
					End While
                    flowTextRow.RequiredHeight = rowHeight
                End If
                nextRowIndex += 1
			Next
			newRows = New List(Of FlowTextRow)()
			nextRowIndex = 0
            ' Usable page height is the page type height minus a fixed 71 pixels.
            pageHeight = _pageType.Height - 71
            pageBreak = False
			processingGroupedSection = False
            For Each flowTextRow As FlowTextRow In _flowTextRows
                ' The header height is left out only once a break has happened and the header is
                ' shown on the first page only. The footer is always subtracted.
                maxRowHeight = pageHeight - If(Me.IsHeaderFirstPageOnly AndAlso pageBreak, 0, Me.HeaderHeight) - Me.FooterHeight
                Dim remainingHeightOnCurrentPage As Integer = maxRowHeight - heightOnCurrentPage
                rowHeight = flowTextRow.RequiredHeight
                ' A group taller than a whole page cannot be kept together. Its rows are then
                ' fitted one by one until the group's end row.
                If rowHeight > maxRowHeight AndAlso flowTextRow.IsKeepTogetherStart Then
                    processingGroupedSection = True
                End If
                Dim heightAdded As Integer = If(processingGroupedSection, flowTextRow.Height, rowHeight)
                ' Breaks before a row that does not fit the remaining space. No break is made
                ' before the first row or right after a header-end row, so a header stays with
                ' what follows it.
                If (nextRowIndex > 0) AndAlso (_flowTextRows(nextRowIndex - 1).IsKeepTogetherHeaderEnd = False) AndAlso heightAdded > remainingHeightOnCurrentPage Then
                    pageBreak = True
                    ' The filler row takes up the rest of the current page. During layout it
                    ' resets the top position and starts the next page.
                    newRows.Add(New FlowTextRow With {.IsPageBreak = True, .Height = remainingHeightOnCurrentPage, .TextItems = New List(Of FlowTextItem) From {New FlowTextItem With {.Text = " ", .Width = _pageType.Width() - 120, .Presentation = New PresentationItem}}})
                    heightOnCurrentPage = 0
                    If flowTextRow.IsKeepTogetherStart Then
                        ' Before a group that starts a new page, searches back for the nearest
                        ' header-start row. The header block up to its end row is added again
                        ' after the break. A header-start row must exist before such a group.
                        Dim searchIndex As Integer = nextRowIndex
                        Dim headerStartIndex As Integer?
                        Dim headerEndIndex As Integer?
                        While headerStartIndex Is Nothing
                            searchIndex -= 1
                            If _flowTextRows(searchIndex).IsKeepTogetherHeaderEnd Then
                                headerEndIndex = searchIndex
                            End If
                            If _flowTextRows(searchIndex).IsKeepTogetherHeaderStart Then
                                headerStartIndex = searchIndex
                            End If
                        End While

                        For i As Integer? = headerStartIndex To headerEndIndex
                            newRows.Add(_flowTextRows(i.Value))
                            heightAdded += _flowTextRows(i.Value).Height
                        Next
                    End If
                End If
                ' Heights of a page or more are reduced modulo the page height. Only the overflow
                ' onto the last page then counts as used space.
                If heightAdded >= pageHeight Then
                    heightAdded = heightAdded Mod pageHeight
                End If
                newRows.Add(flowTextRow)
                If flowTextRow.IsKeepTogetherEnd Then
                    processingGroupedSection = False
                End If
                heightOnCurrentPage += heightAdded
                nextRowIndex += 1
            Next
			_flowTextRows = newRows
            currentTopPosition = 0
            For Each currentRow In _flowTextRows
                ' Each row starts at its first item's padding or the section padding. It then
                ' moves right past the multi-row items of earlier rows that occupy this row's left
                ' side, using the same rule as in AddItem.
                Dim leftIndex As Integer = If(currentRow.TextItems.Count > 0 AndAlso currentRow.TextItems(0).LeftPadding > 0, currentRow.TextItems(0).LeftPadding, _leftPadding)
                For Each otherRow In _flowTextRows
                    If (otherRow.TextItems.Count <> 0) AndAlso (currentRow.TextItems.Count <> 0) AndAlso (currentRow.TextItems(0).RowIndex > otherRow.TextItems(0).RowIndex) Then
                        For Each otherItem In otherRow.TextItems
                            If otherItem.RowSpan <= 1 OrElse ((currentRow.TextItems(0).RowIndex >= otherItem.RowIndex + otherItem.RowSpan) AndAlso (currentRow.GroupSectionNo Is Nothing OrElse otherRow.GroupSectionNo Is Nothing OrElse CInt(currentRow.GroupSectionNo) <> CInt(otherRow.GroupSectionNo))) Then
                                Continue For
                            End If
                            leftIndex += otherItem.Width
                        Next
                    End If
                Next
                For Each flowTextItem In currentRow.TextItems
                    If flowTextItem.ImageStream IsNot Nothing Then
                        Dim imageHeight As Integer
                        ' A spanning image is drawn at its own scaled height, and a single-row
                        ' image at the row height. An empty box under the image fills any
                        ' stretched height.
                        imageHeight = If(flowTextItem.RowSpan > 1, CInt(flowTextItem.OriginalHeight), currentRow.Height)

                        AddPageItem(_internalReportHelper.CreatePictureBox(flowTextItem.Width, Nothing, flowTextItem.ImageStream, Nothing, leftIndex, True, currentTopPosition, True, imageHeight, flowTextItem.HasVerticalBorders, flowTextItem.HasHorizontalBorders, flowTextItem.HasTopBorder, flowTextItem.HasBottomBorder))

                        ' Nonzero only when the span pass stretched a multi-row image beyond its
                        ' scaled height.
                        Dim remainingHeight As Integer = CInt(flowTextItem.Height - flowTextItem.OriginalHeight)

                        AddPageItem(_internalReportHelper.CreateTextBox("", flowTextItem.Width, flowTextItem.Presentation, Nothing, Nothing, leftIndex, True, currentTopPosition + imageHeight, True, remainingHeight, flowTextItem.HasVerticalBorders, flowTextItem.HasHorizontalBorders, flowTextItem.HasTopBorder, flowTextItem.HasBottomBorder, False, False, False, False))
                    Else
                        Dim itemHeight As Integer
                        itemHeight = If(flowTextItem.RowSpan > 1, CInt(flowTextItem.Height), currentRow.Height)
                        Dim textBox = _internalReportHelper.CreateTextBox(flowTextItem.Text, flowTextItem.Width, flowTextItem.Presentation, Nothing, Nothing, leftIndex, True, currentTopPosition, True, itemHeight, flowTextItem.HasVerticalBorders, flowTextItem.HasHorizontalBorders, flowTextItem.HasTopBorder, flowTextItem.HasBottomBorder, False, False, False, False)
                        ' Heights are already final, so text boxes must not grow and push later
                        ' absolutely placed items.
                        textBox.CanGrow = False
                        AddPageItem(textBox)
                    End If
                    leftIndex += CInt(flowTextItem.Width)
                Next
                currentTopPosition += currentRow.Height
                ' Items placed before this reset, including the filler, keep the old page number.
                ' Later items go to the next page, starting from top 0.
                If currentRow.IsPageBreak Then
                    currentTopPosition = 0
                    _pageCount += 1
                End If
            Next
            detailSection = New DetailSection() With {.Height = Telerik.Reporting.Drawing.Unit.Pixel(0)}
            If _fixedHeight Is Nothing = False Then
                detailSection.Height = Telerik.Reporting.Drawing.Unit.Pixel(_fixedHeight.Value)
            End If
            For pageIndex As Integer = 0 To _pageCount - 1
                ' One panel per page holds that page's items. KeepTogether asks the renderer not
                ' to split the panel.
                panel = New Panel() With {.KeepTogether = True}
                panel.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Pixel(1), Telerik.Reporting.Drawing.Unit.Pixel(1))
                ' Panels are stacked one pixel apart by page index.
                panel.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Pixel(0), Telerik.Reporting.Drawing.Unit.Pixel(pageIndex))
                If _hideOutlineBorder = False Then
                    _internalReportHelper.SetBorders(panel.Style, Constants.AbstractBorderType.Outer, New List(Of Constants.AbstractBorderType)({Constants.AbstractBorderType.Outer}), New List(Of Constants.BorderType)({Constants.BorderType.All}), Nothing)
                End If
                ' Collects the items tagged with this page's one-based number.
                For Each pageItem In _items
                    If pageItem.PageNo = pageIndex + 1 Then
                        panel.Items.Add(pageItem.ReportItemBase)
                    End If
                Next
                detailSection.Items.Add(panel)
            Next
            _report.AddSection(detailSection)
            ' The detail section is added to the BaseReport, which is returned as a sub-report.
            Return _report.RenderToSubReport(False)
        End Function

        ''' <summary>
        ''' Explicit interface implementation that delegates to the Friend Render method.
        ''' </summary>
        Private Function IReportSection_Render() As SubReport Implements IReportSection.Render
            Return Render()
        End Function

        ''' <summary>
        ''' Tags each created report item with the current page count. Layout increments that count
        ''' at page-break rows.
        ''' </summary>
        Private Sub AddPageItem(reportItemBase As ReportItemBase)
			_items.Add(New PageItem() With {.ReportItemBase = reportItemBase, .PageNo = _pageCount})
		End Sub

        ''' <summary>
        ''' Pairs a Telerik report item with the one-based page it was laid out on.
        ''' </summary>
        Public Structure PageItem
            Public Property ReportItemBase() As ReportItemBase

            Public Property PageNo() As Integer
        End Structure
    End Class
End Namespace
