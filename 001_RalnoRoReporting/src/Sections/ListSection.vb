' Builds a Telerik subreport that lays out caption and value pairs in side-by-side columns,
' optionally topped by a full-width header. The constructor fixes the data source and creates the
' BaseReport. Callers then add columns through NewColumn, fill them with items, and may call
' AddHeader. Render shares the leftover report width among columns with no fixed data width,
' places every text box in one panel via RenderHeader and RenderColumn, and wraps that panel in a
' detail section. The field _topPosition is the shared vertical start for header and columns, and
' Dispose releases the owned BaseReport.
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Helpers
Imports System.Drawing
Imports Unit = Telerik.Reporting.Drawing.Unit
Imports Anchoring = Telerik.Reporting.AnchoringStyles

Namespace Sections

    Public Class ListSection
        Implements IReportSection, IDisposable

#Region " Member Variables "
        ''' <summary>
        ''' Owned by this section: created in the constructor, filled and turned into a subreport by
        ''' Render, and disposed in Dispose.
        ''' </summary>
        Private ReadOnly _report As BaseReport
        Private ReadOnly _pageType As PageType
        Private ReadOnly _reportHelper As New InternalReportHelper
        ''' <summary>
        ''' Columns in the order they were added; that order sets their left-to-right placement in
        ''' Render.
        ''' </summary>
        Private ReadOnly _listSectionColumns As New List(Of ListSectionColumn)
        Private ReadOnly _hasOutlineBorder As Boolean
        ''' <summary>
        ''' Default height for items with no Height of their own; the constructor defaults it to 20.
        ''' </summary>
        Private ReadOnly _rowHeight As Integer?
        Private ReadOnly _isHtml As Boolean = False
        Private ReadOnly _fontSize As Double
        Private ReadOnly _dataSource As DataTable
        Private ReadOnly _captionBorderType As BorderType
        Private ReadOnly _borderType As BorderType
        ''' <summary>
        ''' Stored inverted from the constructor's isNotKeepTogether flag, and applied to the detail
        ''' section, the panel and each plain data text box.
        ''' </summary>
        Private ReadOnly _isKeepTogether As Boolean
        Private ReadOnly _shaded As Boolean
        Private ReadOnly _allowWordWrap As Boolean = True
        ''' <summary>
        ''' When set, Render draws a solid bottom border of this many pixels on the panel.
        ''' </summary>
        Private ReadOnly _borderBottomThickness As Integer?

        Private _disposedValue As Boolean ' To detect redundant calls

        Private _headerText As String
        Private _headerFontSize As Double
        Private _headerFontColour As Color?
        Private _headerBackColour As Color?
        ''' <summary>
        ''' Vertical offset where columns start inside the panel; it is 0 unless a header is
        ''' rendered above them.
        ''' </summary>
        Private _topPosition As Integer = 0
#End Region

#Region " Properties "

        ''' <summary>
        ''' Declared without a type, so it returns Object; it is True when there are no columns or
        ''' every column reports IsEmpty.
        ''' </summary>
        Public ReadOnly Property IsEmpty
            Get
                For Each _listSectionColumn As ListSectionColumn In _listSectionColumns
                    If Not _listSectionColumn.IsEmpty Then
                        Return False
                    End If
                Next
                Return True
            End Get
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' A given dataSource wins over dataRow; with neither, the report is created with no data
        ''' source. Layout settings are only stored here and are not used until Render.
        ''' </summary>
        Public Sub New(ByVal pageType As PageType, Optional ByVal dataSource As DataTable = Nothing, Optional ByVal dataRow As DataRow = Nothing, Optional ByVal rowHeight As Integer? = 20,
                       Optional ByVal hasOutlineBorder As Boolean = False, Optional ByVal isHtml As Boolean = False, Optional ByVal fontSize As Double = 8,
                       Optional ByVal captionBorderType As BorderType = BorderType.None, Optional ByVal borderType As BorderType = BorderType.None, Optional ByVal isNotKeepTogether As Boolean = False,
                       Optional ByVal shaded As Boolean = False, Optional ByVal allowWordWrap As Boolean = True, Optional ByVal BorderBottomThickness As Integer? = Nothing)
            _pageType = pageType
            _shaded = shaded
            _allowWordWrap = allowWordWrap
            _borderBottomThickness = BorderBottomThickness

            If dataSource IsNot Nothing Then
                _dataSource = dataSource
            ElseIf dataRow IsNot Nothing Then
                ' Clone copies only the schema and ImportRow copies the one row, so the report
                ' binds to a one-row table apart from the caller's table.
                _dataSource = dataRow.Table.Clone()
                _dataSource.ImportRow(dataRow)
            End If

            _report = New BaseReport(_pageType, _dataSource, "Report")
            _rowHeight = rowHeight
            _hasOutlineBorder = hasOutlineBorder
            _isHtml = isHtml
            _fontSize = fontSize
            _captionBorderType = captionBorderType
            _borderType = borderType
            _isKeepTogether = Not isNotKeepTogether
        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Gives the column the section font size when it has none, and the section data source, so
        ''' every column binds to the same table.
        ''' </summary>
        Friend Sub AddColumn(ByVal listSectionColumn As ListSectionColumn)
            If Not listSectionColumn._fontSize.HasValue Then listSectionColumn._fontSize = _fontSize
            listSectionColumn._dataSource = _dataSource
            _listSectionColumns.Add(listSectionColumn)
        End Sub

        Public Sub AddHeader(ByVal headerText As String, Optional ByVal headerFontSize As Double? = Nothing, Optional ByVal headerFontColour As Color? = Nothing,
                             Optional ByVal headerBackColour As Color? = Nothing)
            ' Missing header settings fall back to font size 8 and the report's standard fore and
            ' back colours.
            If Not headerFontSize.HasValue Then headerFontSize = 8
            If Not headerFontColour.HasValue Then headerFontColour = REPORTSV.ReportForeColour
            If Not headerBackColour.HasValue Then headerBackColour = REPORTSV.ReportBackColour

            _headerText = headerText
            _headerFontSize = headerFontSize.Value
            _headerFontColour = headerFontColour
            _headerBackColour = headerBackColour
        End Sub

        ''' <summary>
        ''' Width example: report width 700, column A with caption 100, left 0, right 30 and no data
        ''' width, column B with caption 100, left 0 and data 200. Available is 700-100-30-100-200 =
        ''' 270, so A gets 270, and the combined width is 100+270+30+100+200 = 700.
        ''' </summary>
        Friend Function Render() As Telerik.Reporting.SubReport

            Dim _detailSection As New Telerik.Reporting.DetailSection
            Dim _valuePanel As New Telerik.Reporting.Panel
            Dim _combinedColumnWidth As Integer = 0
            Dim _maxColumnHeight As Integer = 0
            Dim _horizontalPosition As Integer
            Dim _availableWidth As Integer = _report.Width
            Dim _unknownDataWidths As Integer = 0

            _detailSection.KeepTogether = _isKeepTogether
            _valuePanel.KeepTogether = _isKeepTogether

            For Each _listSectionColumn As ListSectionColumn In _listSectionColumns
                _availableWidth -= _listSectionColumn._leftPadding
                _availableWidth -= _listSectionColumn._captionWidth
                ' The last column's right padding is not subtracted, so the row ends flush with
                ' the report width.
                If _listSectionColumn IsNot _listSectionColumns(_listSectionColumns.Count - 1) Then
                    _availableWidth -= _listSectionColumn._rightPadding
                End If

                If _listSectionColumn._dataWidth IsNot Nothing Then
                    _availableWidth -= _listSectionColumn._dataWidth
                Else
                    _unknownDataWidths += 1
                End If
            Next

            For Each _listSectionColumn As ListSectionColumn In _listSectionColumns
                ' The share is rounded by CInt, so 271 split two ways gives 136 each. It is
                ' written into the column, so a later Render keeps that width. With every width
                ' fixed, no division happens.
                If _listSectionColumn._dataWidth Is Nothing Then _listSectionColumn._dataWidth = CInt((_availableWidth) / _unknownDataWidths)
            Next

            'render the header
            If _headerText IsNot Nothing Then
                ' The header spans the full report width, not only the combined column width.
                ' RenderHeader moves _topPosition below the header, so the columns start under it.
                RenderHeader(_valuePanel, _report.Width)
            End If

            For Each _listSectionColumn As ListSectionColumn In _listSectionColumns
                _combinedColumnWidth += _listSectionColumn._captionWidth
                _combinedColumnWidth += _listSectionColumn._dataWidth
                _combinedColumnWidth += _listSectionColumn._leftPadding
                If _listSectionColumn IsNot _listSectionColumns.Last Then
                    _combinedColumnWidth += _listSectionColumn._rightPadding
                End If

                ' A column's height starts at its top offset, so offset columns count as taller
                ' when sizing the panel.
                Dim _columnHeight As Integer = _listSectionColumn._topOffset
                For Each _listDataItem As ListDataItem In _listSectionColumn._dataItems
                    If _listDataItem.Height Is Nothing Then
                        ' A row without its own height uses the section row height times its span,
                        ' so a row height of 20 with RowSpan 3 takes 60. The panel is as tall as
                        ' the tallest column plus any header.
                        _columnHeight += _rowHeight * _listDataItem.RowSpan
                    Else
                        ' Explicit item heights are also multiplied by RowSpan, matching the
                        ' height RenderColumn gives the text boxes.
                        _columnHeight += _listDataItem.Height * _listDataItem.RowSpan
                    End If
                Next
                ' Only the tallest column matters, because all columns share one panel.
                _maxColumnHeight = Math.Max(_maxColumnHeight, _columnHeight)

                ' _horizontalPosition starts at 0. Each column's left padding is added before
                ' placing it, and its caption, data and right padding after.
                _horizontalPosition += _listSectionColumn._leftPadding
                RenderColumn(_valuePanel, _listSectionColumn, _horizontalPosition)
                _horizontalPosition += _listSectionColumn._captionWidth
                _horizontalPosition += _listSectionColumn._dataWidth
                _horizontalPosition += _listSectionColumn._rightPadding
            Next

            ' The panel height is the tallest column plus the space above the columns.
            _valuePanel.Height = Unit.Pixel(_maxColumnHeight + _topPosition)

            _valuePanel.Width = Unit.Pixel(_combinedColumnWidth)

            ' The outline border draws a 1-unit solid line on all four sides of the panel.
            If _hasOutlineBorder Then
                _valuePanel.Style.BorderStyle.Default = Telerik.Reporting.Drawing.BorderType.Solid
                _valuePanel.Style.BorderWidth.Top = New Unit(1)
                _valuePanel.Style.BorderWidth.Bottom = New Unit(1)
                _valuePanel.Style.BorderWidth.Right = New Unit(1)
                _valuePanel.Style.BorderWidth.Left = New Unit(1)
            End If

            ' Shaded lists take the grid shading colour; a bottom border thickness draws a solid line under the list.
            If _shaded Then _valuePanel.Style.BackgroundColor = GridDefaults.ROWALTERNATECOLOR
            ' Runs after the outline border, so this thickness replaces the outline's bottom
            ' width.
            If _borderBottomThickness.HasValue Then
                _valuePanel.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.Solid
                _valuePanel.Style.BorderWidth.Bottom = Unit.Pixel(_borderBottomThickness.Value)
            End If

            _detailSection.Items.Add(_valuePanel)

            ' The detail section matches the panel height, so no extra space is left below the
            ' list.
            _detailSection.Height = Unit.Pixel(_maxColumnHeight + _topPosition)

            _report.AddSection(_detailSection)

            Return _report.RenderToSubReport(False)

        End Function
        ''' <summary>
        ''' The interface's Render hands off to the Friend Render, so both entry points produce the
        ''' same subreport.
        ''' </summary>
        Private Function Render_IReportSection() As Telerik.Reporting.SubReport Implements IReportSection.Render
            Return Render()
        End Function

        ''' <summary>
        ''' Border types left as Nothing take the section's values. Font size stays Nothing here so
        ''' AddColumn fills in the section font. The column is returned so the caller can add items
        ''' to it.
        ''' </summary>
        Public Function NewColumn(Optional ByVal captionWidth As Integer = 100, Optional ByVal dataWidth As Integer? = Nothing, Optional ByVal leftPadding As Integer? = 0, Optional ByVal rightPadding As Integer? = 30, Optional ByVal fontSize As Double? = Nothing, Optional ByVal captionBorderType As BorderType? = Nothing, Optional ByVal borderType As BorderType? = Nothing, Optional ByVal topOffset As Integer = 0) As ListSectionColumn
            If captionBorderType Is Nothing Then captionBorderType = _captionBorderType
            If borderType Is Nothing Then borderType = _borderType

            Dim _listSectionColumn As New ListSectionColumn(captionWidth, dataWidth, leftPadding, rightPadding, fontSize, _dataSource, captionBorderType, borderType)
            _listSectionColumn._topOffset = topOffset
            AddColumn(_listSectionColumn)
            Return _listSectionColumn
        End Function

        ''' <summary>
        ''' The section itself, for adding to a report from inside a With block.
        ''' </summary>
        Public Function ToSection() As IReportSection
            Return Me
        End Function

        ''' <summary>
        ''' The header is bold and left-aligned, with outer borders on all sides. Its colours must
        ''' have been set by AddHeader, which Render ensures by only calling this when header text
        ''' exists.
        ''' </summary>
        Private Sub RenderHeader(ByVal panel As Telerik.Reporting.Panel, ByVal width As Integer)
            Dim presentationItem As New PresentationItem With
                {
                    .FontSize = _headerFontSize,
                    .BackColor = _headerBackColour.Value,
                    .FontColor = _headerFontColour.Value,
                    .Bold = True,
                    .Underline = False,
                    .AlignmentH = AlignmentH.MiddleLeft,
                    .AlignmentV = AlignmentV.Top
                }

            Dim _textBox = _reportHelper.CreateTextBox(_headerText, width, presentationItem, topPosition:=_topPosition)
            _reportHelper.SetBorders(_textBox.Style, AbstractBorderType.Outer, New List(Of AbstractBorderType) From {AbstractBorderType.Outer}, New List(Of BorderType) From {BorderType.All})
            ' CanGrow lets long header text wrap to more lines instead of being cut off.
            _textBox.CanGrow = True
            panel.Items.Add(_textBox)
        End Sub

        ''' <summary>
        ''' Each item yields a caption text box and a value text box. The local _topPosition shadows
        ''' the field and starts at the section top plus the column's top offset.
        ''' </summary>
        Private Sub RenderColumn(ByVal panel As Telerik.Reporting.Panel, ByVal listSectionColumn As ListSectionColumn, ByVal horizontalStartPosition As Integer)
            Dim _itemNumber As Integer = 1
            Dim _topPosition As Integer = Me._topPosition + listSectionColumn._topOffset
            'Render the column
            For Each _listDataItem As ListDataItem In listSectionColumn._dataItems
                'set the default height, if necessary
                If _listDataItem.Height Is Nothing Then _listDataItem.Height = _rowHeight
                If _listDataItem Is Nothing Then Continue For
                'Determine the horizontal start-position for the 2 text-boxes.
                Dim _horizontalStartPosition = horizontalStartPosition
                'Determine the expression for the textboxes
                Dim _expression As String
                'Caption of the column
                Dim _name As String
                'Presentation item for data-row
                Dim _presentationItem As PresentationItem
                'Data-format-string for data-row
                Dim _format As String = Nothing
                ' The value comes from static text, a data-bound field, or a non-bound value, in
                ' that order. If none is set, an expression yielding an empty string keeps the
                ' row's slot blank.
                If _listDataItem.StaticValue IsNot Nothing Then
                    _name = Guid.NewGuid.ToString
                    _expression = _listDataItem.StaticValue.Text
                    _presentationItem = _listDataItem.StaticValue.Presentation
                    _format = Nothing
                Else
                    ' IsAssignableFrom accepts DataBoundItem and its subclasses. Any other Data is
                    ' cast to NonDataBoundItem, so it must be one of those two kinds.
                    If _listDataItem.Data IsNot Nothing AndAlso GetType(DataBoundItem).IsAssignableFrom(_listDataItem.Data.GetType) Then
                        ' Data-bound boxes are named after their field. The other branches use a
                        ' new GUID so each name is unique.
                        _name = DirectCast(_listDataItem.Data, DataBoundItem).Field
                        _expression = _reportHelper.GetDataExpression(DirectCast(_listDataItem.Data, DataBoundItem), ExpressionType.BoundData)
                        _presentationItem = _listDataItem.Data.Presentation
                        _format = _reportHelper.GetFormatString(_listDataItem.Data)
                    ElseIf _listDataItem.Data IsNot Nothing Then
                        _name = Guid.NewGuid.ToString
                        _expression = DirectCast(_listDataItem.Data, NonDataBoundItem).Value
                        _presentationItem = _listDataItem.Data.Presentation
                        _format = _reportHelper.GetFormatString(_listDataItem.Data)
                    Else
                        _name = Guid.NewGuid.ToString
                        _expression = "="""""
                        _presentationItem = New PresentationItem
                    End If
                End If
                'Determine the font-size for the data-row
                If Not _presentationItem.FontSize.HasValue Then _presentationItem.FontSize = _fontSize
                If Not _listDataItem.Caption.Presentation.FontSize.HasValue Then _listDataItem.Caption.Presentation.FontSize = _fontSize
                'Create the textbox
                Dim _captionTextBox = _reportHelper.CreateTextBox(_listDataItem.Caption.Text, listSectionColumn._captionWidth, _listDataItem.Caption.Presentation, leftPosition:=_horizontalStartPosition, topPosition:=_topPosition, suppressIncrementingTop:=True, Height:=_listDataItem.Height * _listDataItem.RowSpan)
                _reportHelper.SetBorders(_captionTextBox.Style, _listDataItem.Caption.Presentation.BorderType)
                _captionTextBox.CanGrow = False

                ' Strips all trailing whitespace from the expression, not only carriage returns.
                _expression = RemoveTrailingCarriageReturn(_expression)

                ' An item renders as HTML when either the section or the item asks for it.
                ' Otherwise it gets a plain text box with format string, keep-together and
                ' word-wrap settings.
                If Not _isHtml AndAlso Not _listDataItem.isHtml Then
                    'Create the data-textbox
                    Dim _dataTextbox = _reportHelper.CreateTextBox(_expression, listSectionColumn._dataWidth, _presentationItem, _name, _format, leftPosition:=_horizontalStartPosition, topPosition:=_topPosition, suppressIncrementingTop:=False, Height:=_listDataItem.Height * _listDataItem.RowSpan)
                    'Set the borders
                    _dataTextbox.KeepTogether = _isKeepTogether
                    ' Without word wrap the value keeps to its row height instead of growing.
                    If Not _allowWordWrap Then _dataTextbox.CanGrow = False
                    ' Borders and conditional formatting come from the value's own presentation
                    ' and rules. The formatting rules are evaluated with the AggregatedSum
                    ' expression type.
                    _reportHelper.SetBorders(_dataTextbox.Style, _presentationItem.BorderType)
                    'Apply the conditional formatting
                    If _listDataItem.Data IsNot Nothing Then _reportHelper.ApplyConditionalFormatting(_dataTextbox.ConditionalFormatting, _listDataItem.Data.ConditionalFormattingRules, ExpressionType.AggregatedSum)
                    'add the textbox to the panel
                    panel.Items.Add(_dataTextbox)
                Else
                    'Create the data-textbox
                    Dim _dataTextbox = _reportHelper.CreateHTMLTextBox(_expression, listSectionColumn._dataWidth, _presentationItem, _name, leftPosition:=_horizontalStartPosition, topPosition:=_topPosition, Height:=_listDataItem.Height * _listDataItem.RowSpan)
                    'Set the borders
                    _reportHelper.SetBorders(_dataTextbox.Style, _presentationItem.BorderType)
                    'Apply the conditional formatting
                    If _listDataItem.Data IsNot Nothing Then _reportHelper.ApplyConditionalFormatting(_dataTextbox.ConditionalFormatting, _listDataItem.Data.ConditionalFormattingRules, ExpressionType.AggregatedSum)
                    'add the textbox to the panel
                    panel.Items.Add(_dataTextbox)
                End If

                panel.Items.Add(_captionTextBox)
                _itemNumber += 1
            Next

        End Sub

        ''' <summary>
        ''' TrimEnd removes every trailing whitespace character. Nothing is returned unchanged as
        ''' Nothing.
        ''' </summary>
        Private Function RemoveTrailingCarriageReturn(text As String) As String
            Dim _result As String = Nothing

            If text IsNot Nothing Then
                _result = text.TrimEnd()
            End If

            Return _result
        End Function

#End Region

#Region " IDisposable Support "

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The report is disposed only on an explicit Dispose. The flag is set either way, so a
            ' repeated call does nothing more.
            If Not _disposedValue Then
                If disposing Then
                    _report.Dispose()
                End If
            End If
            _disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Friend Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Finalization is skipped because the managed report has already been released.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
