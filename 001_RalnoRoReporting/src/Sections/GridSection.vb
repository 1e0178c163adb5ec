' Builds a tabular report section on Telerik Reporting. The caller configures columns through the
' Add methods, and Render then turns them into a BaseReport that it returns as a sub-report. Main
' columns become header, detail and footer cells laid out left to right. Detail columns add a
' labelled line of values inside each row. Group-by and title-group columns become report groups
' whose bands show the grouped values. Render runs in a fixed order: widths are resolved first,
' CreateTableHeader creates the groups and records their indexes, CreateTableRows attaches
' groupings at those indexes, and CreateTableFooter attaches totals to the last group.
Imports System.Drawing
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Rendering
Imports ConSts = RalnoRo.Reporting.Constants

Namespace Sections
    ''' <summary>
    ''' Columns must be added before Render. Render resolves missing widths on the column models and
    ''' adds groups and sections to the wrapped report each time it runs.
    ''' </summary>
    Public Class GridSection
        Implements IReportSection
        Implements IDisposable

        ''' <summary>
        ''' Default caption for the first footer cell; the footer appends a colon, giving "Total:".
        ''' </summary>
        Private Const AGGREGATE_TEXT As String = "Total"
        ''' <summary>
        ''' Data column whose value is compared with each traffic light's ID to pick row background
        ''' colours and cell font colours.
        ''' </summary>
        Private Const TRAFFICLIGHTIDFIELD As String = "TrafficLightID"

        ''' <summary>
        ''' Receives every group, section and item built here. Its DataSource is the possibly
        ''' trimmed table, and IsEmpty checks that table.
        ''' </summary>
        Private ReadOnly _report As BaseReport
        Private ReadOnly _pageType As PageType
        ''' <summary>
        ''' Main columns in left-to-right order. The first one supplies the header and footer
        ''' background colours and holds the total caption cell.
        ''' </summary>
        Private ReadOnly _columns As List(Of GridColumnModel)
        ''' <summary>
        ''' Columns shown as "Caption: value" text inside each detail row, positioned by their own
        ''' running left offset that starts at 0.
        ''' </summary>
        Private ReadOnly _detailColumns As List(Of GridColumnModel)
        ''' <summary>
        ''' Columns whose combined values group the rows; their band is repeated on every page.
        ''' </summary>
        Private ReadOnly _groupByColumns As List(Of GridColumnModel)
        ''' <summary>
        ''' Columns for the title group. That group is added before the group-by group, so it
        ''' encloses it.
        ''' </summary>
        Private ReadOnly _titleGroupColumns As List(Of GridColumnModel)
        Private ReadOnly _internalReportHelper As New InternalReportHelper
        Private ReadOnly _hideHeader As Boolean
        Private ReadOnly _showAlternateLineShading As Boolean = False
        ''' <summary>
        ''' Tested by every SetBorders call. The constructor's default of All replaces this initial
        ''' None.
        ''' </summary>
        Private ReadOnly _borders As AbstractBorderType = AbstractBorderType.None
        Private ReadOnly _conditionalFormattingRules As List(Of ConditionalFormattingRule)
        ''' <summary>
        ''' Pixel height of rows, group bands and the footer; 20 unless the constructor receives a
        ''' value.
        ''' </summary>
        Private ReadOnly _rowHeight As Integer = 20
        Private ReadOnly _hasNoDetailsColumnSeperator As Boolean
        ''' <summary>
        ''' Text of the first footer cell. hideTotalCaption empties it and sets
        ''' _suppressAggregateTextColon, so no lone colon is left behind.
        ''' </summary>
        Private ReadOnly _aggregateLeftHandSideText As String
        Private ReadOnly _suppressAggregateTextColon As Boolean = False
        Private ReadOnly _fontSize As Double

        ''' <summary>
        ''' Grid-wide header defaults, resolved in the constructor so that every column added later
        ''' can inherit them.
        ''' </summary>
        Private ReadOnly _headerFontSize As Double?
        Private ReadOnly _headerFontColour As Color?
        Private ReadOnly _headerBackColour As Color?

        ''' <summary>
        ''' When set, row background colours and cell font colours come from traffic-light rules
        ''' instead of per-column colours.
        ''' </summary>
        Private ReadOnly _hasTrafficLightID As Boolean
        ''' <summary>
        ''' Message rendered in place of the grid when there are no rows; Nothing renders the bare
        ''' report instead.
        ''' </summary>
        Private ReadOnly _emptyGridMessage As String

        Private _disposedValue As Boolean
        ''' <summary>
        ''' Turned on by the constructor, by AddColumn with showTotal, or in CreateTableFooter when
        ''' any column has a summary type.
        ''' </summary>
        Private _hasFooter As Boolean
        ''' <summary>
        ''' _titleGroupIndex and _groupByIndex are positions in _report.Groups. CreateTableHeader
        ''' sets them, and CreateTableRows and CreateTableFooter read them. They stay Nothing when
        ''' there are no such columns.
        ''' </summary>
        Private _titleGroupIndex As Integer?
        Private _groupByIndex As Integer?
        ''' <summary>
        ''' Passed to RenderToSubReport for the grid report, but not for the empty-message report.
        ''' </summary>
        Private ReadOnly _keepTogether As Boolean
        Private ReadOnly _borderWhenGrouped As Boolean = True
        ''' <summary>
        ''' Controls PrintOnEveryPage for the column header band only; title and group-by bands
        ''' always repeat.
        ''' </summary>
        Private ReadOnly _repeatHeaderRowEachPage As Boolean = True
        Private ReadOnly _groupByTotals As Boolean
        ''' <summary>
        ''' When off, group bands keep the section's default background, while their text boxes
        ''' still carry their own colours.
        ''' </summary>
        Private ReadOnly _useGroupBackColours As Boolean = True
        Private ReadOnly _applyBorderToBlankCell As Boolean = True

        ''' <summary>
        ''' True when the table is missing or has no rows. This includes a table emptied by an
        ''' itemLimit of zero or less.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return _report.DataSource Is Nothing OrElse _report.DataSource.Rows.Count <= 0
            End Get
        End Property

        ''' <summary>
        ''' Copies the options into read-only fields. Header font size, header colours and row
        ''' height fall back to grid or REPORTSV defaults when omitted. The table is trimmed before
        ''' the BaseReport is created, so the report only ever sees the limited rows.
        ''' </summary>
        Public Sub New(pageType As PageType,
                       dataSource As DataTable,
                       Optional borders As AbstractBorderType = AbstractBorderType.All,
                       Optional hideHeader As Boolean = False,
                       Optional fontSize As Integer = 8,
                       Optional showAlternateLineShading As Boolean = False,
                       Optional rowHeight As Integer? = Nothing,
                       Optional hasNoDetailsColumnSeperator As Boolean = False,
                       Optional hideTotalCaption As Boolean = False,
                       Optional aggregateLeftHandSideText As String = AGGREGATE_TEXT,
                       Optional headerFontSize As Integer? = Nothing,
                       Optional headerFontColour As Color? = Nothing,
                       Optional headerBackColour As Color? = Nothing,
                       Optional hasTrafficLightID As Boolean = False,
                       Optional emptyGridMessage As String = Nothing,
                       Optional hasFooter As Boolean = False,
                       Optional keepTogether As Boolean = False,
                       Optional borderWhenGrouped As Boolean = True,
                       Optional repeatHeaderRowEachPage As Boolean = True,
                       Optional itemLimit As Integer? = Nothing,
                       Optional groupByTotals As Boolean = False,
                       Optional useGroupBackColours As Boolean = True,
                       Optional applyBorderToBlankCell As Boolean = True)

            _pageType = pageType
            ' An item limit keeps only the first rows of the data, e.g. 10 of 25.
            If itemLimit.HasValue AndAlso dataSource IsNot Nothing AndAlso dataSource.Rows.Count > itemLimit.Value Then
                ' A positive limit copies the first rows. Zero or less clones the schema alone,
                ' because CopyToDataTable throws on an empty sequence. Either way the result is a
                ' new table, so the caller's table keeps all of its rows.
                dataSource = If(itemLimit.Value > 0, dataSource.AsEnumerable.Take(itemLimit.Value).CopyToDataTable, dataSource.Clone)
            End If
            ' From here on, all code works on _report.DataSource rather than the parameter.
            ' TimeColumn handling adds columns to that table.
            _report = New BaseReport(_pageType, dataSource, "Report")
            _columns = New List(Of GridColumnModel)()
            _detailColumns = New List(Of GridColumnModel)()
            _groupByColumns = New List(Of GridColumnModel)()
            _titleGroupColumns = New List(Of GridColumnModel)()
            _borders = borders
            _hideHeader = hideHeader
            _fontSize = fontSize
            _showAlternateLineShading = showAlternateLineShading
            _conditionalFormattingRules = Nothing
            _hasTrafficLightID = hasTrafficLightID

            If rowHeight.HasValue Then
                _rowHeight = rowHeight
            End If

            _hasNoDetailsColumnSeperator = hasNoDetailsColumnSeperator

            _aggregateLeftHandSideText = aggregateLeftHandSideText
            ' Example: the default caption yields "Total:" in the first footer cell, while
            ' hideTotalCaption yields an empty cell with no colon.
            If hideTotalCaption Then
                _aggregateLeftHandSideText = ""
                _suppressAggregateTextColon = True
            End If

            If headerFontSize.HasValue Then
                _headerFontSize = headerFontSize
            Else
                ' The header size follows the grid font size, for example 8 when neither value is
                ' given.
                _headerFontSize = _fontSize
            End If

            ' Header colours fall back to the report-wide REPORTSV colours, which group columns
            ' also use as their defaults.
            If headerFontColour.HasValue Then
                _headerFontColour = headerFontColour
            Else
                _headerFontColour = REPORTSV.ReportForeColour
            End If

            If headerBackColour.HasValue Then
                _headerBackColour = headerBackColour
            Else
                _headerBackColour = REPORTSV.ReportBackColour
            End If

            _emptyGridMessage = emptyGridMessage

            _hasFooter = hasFooter

            _keepTogether = keepTogether
            _borderWhenGrouped = borderWhenGrouped
            _repeatHeaderRowEachPage = repeatHeaderRowEachPage
            _groupByTotals = groupByTotals
            _useGroupBackColours = useGroupBackColours
            _applyBorderToBlankCell = applyBorderToBlankCell

        End Sub

        ''' <summary>
        ''' Wraps a single DataRow in a one-row table with the same schema and forwards to the main
        ''' constructor. Traffic lights, keepTogether, item limit and the grouping options are not
        ''' offered here and keep the main constructor's defaults.
        ''' </summary>
        Public Sub New(pageType As PageType,
                       dataRow As DataRow,
                       Optional borders As AbstractBorderType = AbstractBorderType.All,
                       Optional hideHeader As Boolean = False,
                       Optional fontSize As Integer = 8,
                       Optional showAlternateLineShading As Boolean = False,
                       Optional rowHeight As Integer? = Nothing,
                       Optional hasNoDetailsColumnSeperator As Boolean = False,
                       Optional hideTotalCaption As Boolean = False,
                       Optional aggregateLeftHandSideText As String = AGGREGATE_TEXT,
                       Optional headerFontSize As Integer? = Nothing,
                       Optional headerFontColor As Color? = Nothing,
                       Optional headerBackColor As Color? = Nothing,
                       Optional emptyGridMessage As String = Nothing,
                       Optional hasFooter As Boolean = False)

            ' Arguments up to headerBackColor map by position. emptyGridMessage and hasFooter are
            ' passed by name because hasTrafficLightID sits before them in the main signature.
            Me.New(pageType, DataRowToDataTable(dataRow), borders, hideHeader, fontSize, showAlternateLineShading, rowHeight,
                   hasNoDetailsColumnSeperator, hideTotalCaption, aggregateLeftHandSideText, headerFontSize, headerFontColor,
                   headerBackColor, emptyGridMessage:=emptyGridMessage, hasFooter:=hasFooter)

        End Sub

        ''' <summary>
        ''' Adds one main column, resolving each omitted setting from the column type or from the
        ''' grid defaults. A Nothing field makes a static-text cell, which the blank, separator and
        ''' static-text helpers rely on; any other field binds the cell to data. The order of calls
        ''' is the left-to-right order on the page.
        ''' </summary>
        Public Sub AddColumn(field As String,
                             Optional columnType As ColumnType = ColumnType.TextColumn,
                             Optional columnSummaryType As ColumnSummaryType = ColumnSummaryType.None,
                             Optional alignment As AlignmentH? = Nothing,
                             Optional caption As String = "",
                             Optional staticText As String = "",
                             Optional securityGroup As String = Nothing,
                             Optional width As Integer? = Nothing,
                             Optional fontColour As Color? = Nothing,
                             Optional backColour As Color? = Nothing,
                             Optional format As String = Nothing,
                             Optional isBold As Boolean = False,
                             Optional isHeaderNotBold As Boolean = False,
                             Optional isHTML As Boolean = False,
                             Optional fontSize As Integer? = Nothing,
                             Optional headerFontSize As Integer? = Nothing,
                             Optional headerFontColour As Color? = Nothing,
                             Optional headerBackColour As Color? = Nothing,
                             Optional headerAlignment As AlignmentH? = Nothing,
                             Optional isCheckBox As Boolean = False,
                             Optional hasIndent As Boolean = False,
                             Optional hasMultilinePadding As Boolean = False,
                             Optional showTotal As Boolean = False)

            ' showTotal turns the grid's total row (footer) on.
            If showTotal Then _hasFooter = True

            Dim column = New GridColumnModel()

            ' Default alignment rules: date, date-time, time and checkbox columns centre. Masked
            ' columns, or any column given a format, align right; for example, a text column with
            ' format "N2" aligns right. Everything else aligns left.
            If alignment Is Nothing Then
                Select Case columnType
                    Case ConSts.ColumnType.DateColumn, ConSts.ColumnType.DateTimeColumn, ConSts.ColumnType.TimeColumn, ConSts.ColumnType.CheckboxColumn
                        alignment = AlignmentH.MiddleCenter
                    Case Else
                        If columnType = ConSts.ColumnType.MaskedColumn OrElse format IsNot Nothing Then
                            alignment = AlignmentH.MiddleRight
                        Else
                            alignment = AlignmentH.MiddleLeft
                        End If
                End Select
            End If

            If headerAlignment Is Nothing Then
                ' The header follows the cell alignment unless a header alignment is given.
                headerAlignment = alignment
            End If

            If (Not fontSize.HasValue) Then
                fontSize = _fontSize
            End If

            ' Cells default to black on white, unlike group columns, which default to the REPORTSV
            ' colours.
            If (Not fontColour.HasValue) Then
                fontColour = Color.Black
            End If

            If (Not backColour.HasValue) Then
                backColour = Color.White
            End If

            If (headerFontSize Is Nothing) Then
                headerFontSize = _headerFontSize
            End If

            If (Not headerFontColour.HasValue) Then
                headerFontColour = _headerFontColour
            End If

            If (Not headerBackColour.HasValue) Then
                headerBackColour = _headerBackColour
            End If

            With column
                ' A bound column stores its settings in Data and a static one in Text. Later code
                ' checks which of the two is set to choose between a field expression and fixed
                ' text.
                If field IsNot Nothing Then
                    .Data = New DataBoundItem With {
                        .Field = field,
                        .Format = format,
                        .Presentation = New PresentationItem With {
                            .FontSize = fontSize,
                            .AlignmentV = AlignmentV.Top,
                            .AlignmentH = alignment,
                            .Bold = isBold
                        }
                    }

                    ' prevent conditional formatting from trampling traffic lights
                    If Not _hasTrafficLightID Then
                        .Data.Presentation.FontColor = fontColour
                        .Data.Presentation.BackColor = backColour
                    End If

                    .ColumnSummaryType = columnSummaryType
                    .ColumnType = columnType
                    .IsHTML = isHTML
                    If (columnType = ConSts.ColumnType.CheckboxColumn) Then
                        .Data.Type = GetType(Boolean)
                    End If

                    ' For Time columns, tweak the field so we can display it correctly.
                    If (columnType = ConSts.ColumnType.TimeColumn) Then
                        ' Adds a DateTime copy of the TimeSpan field to the shared table. A second
                        ' TimeColumn on the same field would raise a duplicate-column error.
                        ' DataTable column names match without regard to case, so the SetField
                        ' call below reaches this column.
                        _report.DataSource.Columns.Add(New System.Data.DataColumn(field & "_ASDATETIME", GetType(DateTime)))
                        For Each row As DataRow In _report.DataSource.Rows
                            ' Rows with a null time leave the new column as DBNull.
                            If (row.Field(Of TimeSpan?)(field)) IsNot Nothing Then
                                Dim timeEx As New DateTime(2000, 1, 1)
                                ' Example: a time of 13:45 becomes 1 January 2000 13:45, a
                                ' date-time that carries the same time of day.
                                timeEx = timeEx.AddTicks(row.Field(Of TimeSpan)(field).Ticks)
                                row.SetField(Of DateTime)(field & "_AsDateTime", timeEx)
                            End If
                        Next

                    End If
                Else
                    ' Static cells always take explicit colours, even when traffic lights are on,
                    ' because the traffic-light check above only guards bound cells.
                    .Text = New NonDataBoundItem With {
                        .Value = staticText,
                        .Presentation = New PresentationItem With {
                            .FontSize = fontSize,
                            .AlignmentV = AlignmentV.Top,
                            .AlignmentH = alignment,
                            .FontColor = fontColour,
                            .BackColor = backColour,
                            .Bold = isBold
                        }
                    }
                End If

                ' Captions are bold unless isHeaderNotBold is set, and use the header size and
                ' colours resolved above.
                .Header = New TextItem With {
                    .Text = caption,
                    .Presentation = New PresentationItem With {
                        .Bold = Not isHeaderNotBold,
                        .FontSize = headerFontSize,
                        .BackColor = headerBackColour,
                        .FontColor = headerFontColour,
                        .AlignmentH = headerAlignment
                    }
                }

                ' Read by CreateTableRows: IsCheckBox adds an overlay box, and the other two flags
                ' are passed through to the text box.
                .IsCheckBox = isCheckBox
                .HasIndent = hasIndent
                .HasMultilinePadding = hasMultilinePadding

                If width IsNot Nothing Then
                    ' Without a width the column is stretchy, and SetStretchyWidths gives it a
                    ' share of the remaining page width at render time.
                    .Width = width
                End If

            End With

            _columns.Add(column)

        End Sub

        ''' <summary>
        ''' Creates a static column whose text is empty; its cells lose their borders when
        ''' applyBorderToBlankCell is off.
        ''' </summary>
        Public Sub AddBlankColumn(width As Integer, Optional caption As String = "", Optional headerBackColor As Color? = Nothing, Optional backColour As Color? = Nothing)
            AddColumn(Nothing, ConSts.ColumnType.SeparatorColumn, caption:=caption, width:=width, headerBackColour:=headerBackColor, backColour:=backColour)
        End Sub

        Public Sub AddSeparatorColumn()
            ' Creates a 2-pixel gray strip between columns, with an empty static cell.
            AddColumn(Nothing, ConSts.ColumnType.SeparatorColumn, width:=2, backColour:=Color.Gray)
        End Sub

        Public Sub AddBlankCheckboxColumn(width As Integer, Optional caption As String = "", Optional headerBackColor As Color? = Nothing)
            ' Creates a centred, empty static cell flagged IsCheckBox, so CreateTableRows overlays
            ' a checkbox box on it. The overlay reads col.Text, which exists only because the
            ' field is Nothing.
            AddColumn(Nothing, ConSts.ColumnType.SeparatorColumn, caption:=caption, width:=width, headerBackColour:=headerBackColor, alignment:=AlignmentH.MiddleCenter, isCheckBox:=True)
        End Sub

        Public Sub AddStaticTextColumn(Optional width As Integer? = Nothing, Optional staticText As String = "", Optional caption As String = "",
                                       Optional headerBackColor As Color? = Nothing, Optional isBold As Boolean = False, Optional alignment As AlignmentH? = Nothing)

            ' The static text is printed unchanged on every row.
            AddColumn(Nothing, ConSts.ColumnType.SeparatorColumn, caption:=caption, staticText:=staticText, width:=width, headerBackColour:=headerBackColor, isBold:=isBold, alignment:=alignment)

        End Sub

        ''' <summary>
        ''' Adds a cell to the detail line. Unlike AddColumn, it sets no colours, keeps the caption
        ''' only as a label prefix, and aligns right for masked columns but not for formatted ones.
        ''' </summary>
        Public Sub AddDetailColumn(Optional columnType As ColumnType = ColumnType.TextColumn,
                             Optional field As String = Nothing,
                             Optional alignment As AlignmentH? = Nothing,
                             Optional caption As String = Nothing,
                             Optional width As Integer? = Nothing,
                             Optional format As String = Nothing,
                             Optional isBold As Boolean = False,
                             Optional isItalics As Boolean = False,
                             Optional fontSize As Integer? = Nothing)

            Dim column = New GridColumnModel()


            ' Time columns centre here as in AddColumn, but a format alone does not switch the
            ' alignment to right.
            If (alignment Is Nothing) Then
                Select Case columnType
                    Case ConSts.ColumnType.DateTimeColumn, ConSts.ColumnType.DateColumn, ConSts.ColumnType.TimeColumn, ConSts.ColumnType.CheckboxColumn
                        alignment = AlignmentH.MiddleCenter
                    Case Else
                        If (columnType = ConSts.ColumnType.MaskedColumn) Then
                            alignment = AlignmentH.MiddleRight
                        Else
                            alignment = AlignmentH.MiddleLeft
                        End If

                End Select
            End If

            If (Not fontSize.HasValue) Then
                fontSize = _fontSize
            End If

            With column
                .Data = New DataBoundItem With {
                        .Field = field,
                        .Format = format,
                        .Presentation = New PresentationItem With {
                            .FontSize = fontSize,
                            .AlignmentH = alignment,
                            .Bold = isBold,
                            .Italics = isItalics
                        }
                    }

                ' The caption is never drawn as a header. CreateTableRows reads it to build the
                ' "Caption: " prefix.
                .Header = New TextItem With {.Text = caption}

                If width IsNot Nothing Then
                    .Width = width
                End If
            End With

            _detailColumns.Add(column)

        End Sub

        Public Sub AddDetailBlankColumn(width As Integer)
            ' With no field and no caption, the cell shows nothing and leaves a gap of the given
            ' width in the detail line.
            AddDetailColumn(ConSts.ColumnType.SeparatorColumn, width:=width)
        End Sub

        ''' <summary>
        ''' Adds a field that groups the rows; its value is shown in the group band. Text is bold
        ''' and uses the REPORTSV colours by default. A caption becomes a prefix, so caption
        ''' "Region" shows as "Region: " followed by the value.
        ''' </summary>
        Public Sub AddGroupColumn(field As String,
                                  Optional columnType As ColumnType = ColumnType.TextColumn,
                             Optional alignment As AlignmentH? = Nothing,
                             Optional caption As String = "",
                             Optional width As Integer? = Nothing,
                             Optional backColour As Color? = Nothing,
                             Optional foreColour As Color? = Nothing,
                             Optional format As String = Nothing,
                             Optional isNotBold As Boolean = False,
                             Optional fontSize As Integer? = Nothing)

            If (Not fontSize.HasValue) Then
                fontSize = _fontSize
            End If

            If (Not backColour.HasValue) Then
                backColour = REPORTSV.ReportBackColour
            End If

            If (Not foreColour.HasValue) Then
                foreColour = REPORTSV.ReportForeColour
            End If

            Dim column = New GridColumnModel()

            If (alignment Is Nothing) Then
                ' Time columns are not centred here, unlike in AddColumn and AddDetailColumn.
                If (columnType = ConSts.ColumnType.CheckboxColumn) Or (columnType = ConSts.ColumnType.DateColumn) Or (columnType = ConSts.ColumnType.DateTimeColumn) Then
                    alignment = AlignmentH.MiddleCenter
                ElseIf (columnType = ConSts.ColumnType.MaskedColumn) Then
                    alignment = AlignmentH.MiddleRight
                Else
                    alignment = AlignmentH.MiddleLeft
                End If
            End If

            With column
                .Data = New DataBoundItem With {
                        .Field = field,
                        .Format = format,
                        .Presentation = New PresentationItem With {
                            .FontSize = fontSize,
                            .AlignmentH = alignment,
                            .BackColor = backColour,
                            .FontColor = foreColour,
                            .Bold = Not isNotBold
                        }
                    }

                If width IsNot Nothing Then
                    .Width = width
                End If

                If Not String.IsNullOrEmpty(caption) Then
                    .Data.Prefix = caption & ": "
                End If

            End With

            _groupByColumns.Add(column)

        End Sub

        ''' <summary>
        ''' Works like AddGroupColumn but feeds the title group, whose band sits above the group-by
        ''' band.
        ''' </summary>
        Public Sub AddTitleGroupColumn(field As String,
                                  Optional columnType As ColumnType = ColumnType.TextColumn,
                             Optional alignment As AlignmentH? = Nothing,
                             Optional caption As String = "",
                             Optional width As Integer? = Nothing,
                             Optional backColour As Color? = Nothing,
                             Optional foreColour As Color? = Nothing,
                             Optional format As String = Nothing,
                             Optional isNotBold As Boolean = False,
                             Optional fontSize As Integer? = Nothing)

            If (Not fontSize.HasValue) Then
                fontSize = _fontSize
            End If

            If (Not backColour.HasValue) Then
                backColour = REPORTSV.ReportBackColour
            End If

            If (Not foreColour.HasValue) Then
                foreColour = REPORTSV.ReportForeColour
            End If

            Dim column = New GridColumnModel()

            If (alignment Is Nothing) Then
                If (columnType = ConSts.ColumnType.CheckboxColumn) Or (columnType = ConSts.ColumnType.DateColumn) Or (columnType = ConSts.ColumnType.DateTimeColumn) Then
                    alignment = AlignmentH.MiddleCenter
                ElseIf (columnType = ConSts.ColumnType.MaskedColumn) Then
                    alignment = AlignmentH.MiddleRight
                Else
                    alignment = AlignmentH.MiddleLeft
                End If
            End If

            With column
                .Data = New DataBoundItem With {
                        .Field = field,
                        .Format = format,
                        .Presentation = New PresentationItem With {
                            .FontSize = fontSize,
                            .AlignmentH = alignment,
                            .BackColor = backColour,
                            .FontColor = foreColour,
                            .Bold = Not isNotBold
                        }
                    }

                If width IsNot Nothing Then
                    .Width = width
                End If

                If Not String.IsNullOrEmpty(caption) Then
                    .Data.Prefix = caption & ": "
                End If

            End With

            _titleGroupColumns.Add(column)

        End Sub

        ''' <summary>
        ''' Returns the grid as a sub-report. When there are rows, widths are settled first because
        ''' every text box is created with its column width. The header step must come before the
        ''' rows whenever group columns exist, since it creates the groups whose indexes the rows
        ''' use. When there are no rows, a message report is returned if a message was given;
        ''' otherwise the report is rendered without sections.
        ''' </summary>
        Friend Function Render() As SubReport Implements IReportSection.Render

            If Not IsEmpty Then

                SetStretchyWidths(_columns)
                SetStretchyWidths(_detailColumns)
                SetStretchyWidths(_groupByColumns)
                SetStretchyWidths(_titleGroupColumns)

                ' Group bands are built inside CreateTableHeader, so it runs whenever grouping is
                ' used, even if the column header is hidden.
                If Not _hideHeader Or _groupByColumns.Count > 0 Or _titleGroupColumns.Count > 0 Then
                    CreateTableHeader()
                End If

                CreateTableRows()

                CreateTableFooter()

            ElseIf _emptyGridMessage IsNot Nothing Then

                ' A separate report without data holds one bold 40-pixel message line, sized to
                ' _report's width and using the header font size.
                Dim emptyGridMessageReport As New BaseReport(_pageType, Nothing, "Report")
                Dim emptyGridMessageSection As New Telerik.Reporting.DetailSection() With {.Height = Telerik.Reporting.Drawing.Unit.Pixel(40)}
                emptyGridMessageSection.Items.Add(_internalReportHelper.CreateTextBox(_emptyGridMessage, _report.Width, New PresentationItem With {.FontSize = _headerFontSize, .Bold = True}, Nothing, Nothing, 0, False, 0, False, 20, False, False, False, False, False, False, False, False))
                emptyGridMessageReport.AddSection(emptyGridMessageSection)
                Return emptyGridMessageReport.RenderToSubReport(False)

            End If

            Return _report.RenderToSubReport(_keepTogether)

        End Function

        ''' <summary>
        ''' The section itself, for adding to a report from inside a With block.
        ''' </summary>
        Public Function ToSection() As IReportSection
            Return Me
        End Function

        ''' <summary>
        ''' Adds up to three groups in this order: the title group, the group-by group, then the
        ''' column header. Groups added earlier enclose those added later, so the column header
        ''' repeats inside each group value. Each band takes its background from its first column.
        ''' </summary>
        Private Sub CreateTableHeader()

            ' counter is the running left offset passed to each CreateTextBox, so cells sit side
            ' by side starting at 0.
            Dim counter As Integer
            Dim gridColumn As GridColumnModel
            Dim headerSection As GroupHeaderSection

            If _titleGroupColumns.Any Then

                counter = 0

                Dim firstColumn = _titleGroupColumns.FirstOrDefault

                headerSection = New GroupHeaderSection With {.Height = Telerik.Reporting.Drawing.Unit.Pixel(_rowHeight)}
                ' The band background comes from the first title column only; the other columns
                ' colour only their own boxes.
                If _useGroupBackColours Then headerSection.Style.BackgroundColor = firstColumn.Data.Presentation.BackColor
                ' Band borders are drawn only for the Outer, All and OuterAndHorizontal styles,
                ' and only when _borderWhenGrouped is set.
                If _borderWhenGrouped Then _internalReportHelper.SetBorders(headerSection.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.Outer, AbstractBorderType.All, AbstractBorderType.OuterAndHorizontal}), New List(Of ConSts.BorderType)({ConSts.BorderType.All}), Nothing)

                For Each gridColumn In _titleGroupColumns

                    ' A fresh PresentationItem copies the column's settings for the band cell, so
                    ' the column's own presentation object is not shared with it.
                    Dim headerTextBox As TextBox = _internalReportHelper.CreateTextBox(
                        _internalReportHelper.GetDataExpression(gridColumn.Data, ExpressionType.BoundData, Nothing),
                        gridColumn.Width,
                        New PresentationItem With {
                            .Bold = gridColumn.Data.Presentation.Bold,
                            .FontSize = gridColumn.Data.Presentation.FontSize,
                            .BackColor = gridColumn.Data.Presentation.BackColor,
                            .FontColor = gridColumn.Data.Presentation.FontColor,
                            .AlignmentH = gridColumn.Data.Presentation.AlignmentH
                        },
                        gridColumn.Data.Field,
                        _internalReportHelper.GetFormatString(gridColumn.Data),
                        counter, False, 0, False, 20, False, False, False, False, True, False, False, False)

                    headerSection.Items.Add(headerTextBox)

                Next

                ' The new group has no groupings yet; CreateTableRows adds them at the index
                ' recorded below.
                _report.Groups.Add(New Telerik.Reporting.Group)
                _report.Groups.Last.GroupHeader = headerSection
                CType(_report.Groups.Last.GroupHeader, Telerik.Reporting.GroupSection).PrintOnEveryPage = True
                _titleGroupIndex = _report.Groups.Count - 1
            End If


            ' The same band construction as above, applied to the group-by columns and placed
            ' inside the title group.
            If _groupByColumns.Count > 0 Then
                counter = 0

                Dim firstColumn = _groupByColumns.FirstOrDefault

                headerSection = New GroupHeaderSection With {.Height = Telerik.Reporting.Drawing.Unit.Pixel(_rowHeight)}
                If _useGroupBackColours Then headerSection.Style.BackgroundColor = firstColumn.Data.Presentation.BackColor
                If _borderWhenGrouped Then _internalReportHelper.SetBorders(headerSection.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.Outer, AbstractBorderType.All, AbstractBorderType.OuterAndHorizontal}), New List(Of ConSts.BorderType)({ConSts.BorderType.All}), Nothing)

                For Each gridColumn In _groupByColumns

                    Dim groupTextBox As TextBox

                    If gridColumn.Text IsNot Nothing Then
                        groupTextBox = _internalReportHelper.CreateTextBox(
                            gridColumn.Text.Value,
                            gridColumn.Width,
                            gridColumn.Text.Presentation,
                            gridColumn.Text.Value,
                            _internalReportHelper.GetFormatString(gridColumn.Text),
                            counter,
                            False,
                            0,
                            False,
                            _rowHeight, False, False, False, False, True, False, False, False)

                    Else

                        groupTextBox = _internalReportHelper.CreateTextBox(
                            _internalReportHelper.GetDataExpression(gridColumn.Data, ExpressionType.BoundData, Nothing),
                            gridColumn.Width,
                            gridColumn.Data.Presentation,
                            gridColumn.Data.Field,
                            _internalReportHelper.GetFormatString(gridColumn.Data),
                            counter,
                            False,
                            0,
                            False,
                            _rowHeight, False, False, False, False, True, False, False, False)
                    End If

                    headerSection.Items.Add(groupTextBox)

                Next

                _report.Groups.Add(New Telerik.Reporting.Group)
                _report.Groups.Last.GroupHeader = headerSection
                CType(_report.Groups.Last.GroupHeader, Telerik.Reporting.GroupSection).PrintOnEveryPage = True
                _groupByIndex = _report.Groups.Count - 1
            End If

            ' Added last, the column header is the innermost group. Having no groupings, it spans
            ' all the rows of its parent group.
            If Not _hideHeader Then

                counter = 0

                ' The band height stays at 20, while each caption box uses the row height, or 90
                ' for rotated captions.
                headerSection = New GroupHeaderSection With {.Height = Telerik.Reporting.Drawing.Unit.Pixel(20)}
                Dim firstColumn = _columns.FirstOrDefault

                headerSection.Style.BackgroundColor = firstColumn.Header.Presentation.BackColor
                _internalReportHelper.SetBorders(headerSection.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.Outer, AbstractBorderType.All, AbstractBorderType.OuterAndHorizontal}), New List(Of ConSts.BorderType)({ConSts.BorderType.All}), Nothing)

                For Each gridColumn In _columns

                    Dim headerTextBox As TextBox

                    Dim height = _rowHeight

                    If gridColumn.Header.Presentation.Angle > 0 Then
                        ' A rotated caption (angle above 0) needs vertical room for its text.
                        height = 90
                    End If

                    headerTextBox = _internalReportHelper.CreateTextBox(
                        gridColumn.Header.Text,
                        gridColumn.Width,
                        gridColumn.Header.Presentation,
                        Nothing,
                        Nothing,
                        counter,
                        False,
                        0,
                        False,
                        height, False, False, False, False, True, False, False, False)

                    headerSection.Items.Add(headerTextBox)

                Next

                ' CreateTableFooter attaches the footer to the last group, which is this one
                ' whenever the header is shown.
                _report.Groups.Add(New Telerik.Reporting.Group)
                _report.Groups.Last.GroupHeader = headerSection
                CType(_report.Groups.Last.GroupHeader, Telerik.Reporting.GroupSection).PrintOnEveryPage = _repeatHeaderRowEachPage
            End If


        End Sub

        ''' <summary>
        ''' Builds the single detail section. It adds the groupings for the group bands, then the
        ''' section borders and row colouring, then one cell per main column, then the detail-line
        ''' cells. Main cells are laid out by a running left offset in column order.
        ''' </summary>
        Private Sub CreateTableRows()

            Dim detailSection As New DetailSection
            Dim currentHeight = _rowHeight

            detailSection.Height = Telerik.Reporting.Drawing.Unit.Pixel(currentHeight)

            For Each col In _titleGroupColumns
                ' Each title column adds a grouping on its field, for example Fields.Region;
                ' several columns group by their combined values.
                CType(_report.Groups(_titleGroupIndex), GroupBase).Groupings.Add(New Grouping("Fields." & col.Data.Field))
            Next

            For Each col In _groupByColumns
                CType(_report.Groups(_groupByIndex), GroupBase).Groupings.Add(New Grouping("Fields." & col.Data.Field))
            Next

            ' The two calls pair border styles with sides: Outer-type styles draw left and right,
            ' horizontal styles draw top and bottom, so All draws all four.
            _internalReportHelper.SetBorders(detailSection.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.Outer, AbstractBorderType.All, AbstractBorderType.OuterAndHorizontal}), New List(Of ConSts.BorderType)({ConSts.BorderType.Left, ConSts.BorderType.Right}), Nothing)
            _internalReportHelper.SetBorders(detailSection.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.HorizontalLines, AbstractBorderType.All, AbstractBorderType.OuterAndHorizontal}), New List(Of ConSts.BorderType)({ConSts.BorderType.Bottom, ConSts.BorderType.Top}), Nothing)

            ' Traffic lights take precedence, so alternate shading is ignored whenever they are
            ' on.
            If _hasTrafficLightID Then
                For Each trafficLight In REPORTSV.TrafficLightList.Invoke
                    ' Adds one rule per traffic light; it matches TrafficLightID against the
                    ' light's ID and sets the row background.
                    detailSection.ConditionalFormatting.Add(_internalReportHelper.GetFormattingRule(New ConditionalFormattingRule With {
                        .FilterOperator = ConSts.FormattingRuleOperator.Equal,
                        .Field = TRAFFICLIGHTIDFIELD,
                        .Condition = trafficLight.TrafficLightID.ToString,
                                    .Presentation = New PresentationItem With {
                                            .BackColor = trafficLight.BackColour
                                        }
                        },
                        ExpressionType.BoundData))
                Next
            ElseIf _showAlternateLineShading Then
                detailSection.ConditionalFormatting.Add(_internalReportHelper.GetFormattingRule(New ConditionalFormattingRule With {
                    .FilterOperator = ConSts.FormattingRuleOperator.Equal,
                    .Field = "irrelevant",
                    .Condition = "0",
                    .Presentation = New PresentationItem With {
                        .BackColor = ConSts.GridDefaults.ROWALTERNATECOLOR
                    }
                }, ExpressionType.AlternateSpacing))
            End If

            Dim counter = 0
            For Each col In _columns

                ' A column whose type is missing is treated as not being an image.
                Dim columnTypeValue = CType(col.ColumnType, Int32?)
                Dim isImage = If(columnTypeValue.HasValue, columnTypeValue.Value = ConSts.ColumnType.ImageColumn, CType(Nothing, Boolean?))

                If isImage.GetValueOrDefault Then
                    ' Image columns bind a picture box to the field and receive no borders or
                    ' conditional formatting here.
                    detailSection.Items.Add(_internalReportHelper.CreatePictureBox(col.Width, _internalReportHelper.GetDataExpression(col.Data, ExpressionType.BoundData, col.ColumnType), Nothing, col.Data.Field, counter, False, 0, False, _rowHeight, False, False, False, False))

                ElseIf col.IsHTML Then
                    Dim htmlTextbox As HtmlTextBox

                    ' Static columns pass their text as both value and name; bound columns pass a
                    ' data expression and the field name.
                    If col.Text IsNot Nothing Then
                        htmlTextbox = _internalReportHelper.CreateHTMLTextBox(col.Text.Value, col.Width, col.Text.Presentation, col.Text.Value, counter, 0, _rowHeight, CType(-1, AnchoringStyles), col.HasMultilinePadding)
                    Else
                        htmlTextbox = _internalReportHelper.CreateHTMLTextBox(_internalReportHelper.GetDataExpression(col.Data, ExpressionType.BoundData, Nothing), col.Width, col.Data.Presentation, col.Data.Field, counter, 0, _rowHeight, CType(-1, AnchoringStyles), col.HasMultilinePadding)
                    End If
                    If _hasTrafficLightID Then
                        For Each trafficLight In REPORTSV.TrafficLightList.Invoke
                            ' Cloned so that the per-light font colour does not alter the column's
                            ' own presentation.
                            Dim newPres = col.Data.Presentation.Clone()
                            newPres.FontColor = trafficLight.ForeColour
                            htmlTextbox.ConditionalFormatting.Add(_internalReportHelper.GetFormattingRule(New ConditionalFormattingRule With {
                                                                    .FilterOperator = ConSts.FormattingRuleOperator.Equal,
                                                                    .Field = TRAFFICLIGHTIDFIELD,
                                                                    .Condition = trafficLight.TrafficLightID.ToString,
                                                                    .Presentation = newPres
                                                                }, ExpressionType.BoundData))

                        Next
                    End If

                    ' HTML cells draw a right border under VerticalLines and All, including the
                    ' last column.
                    _internalReportHelper.SetBorders(htmlTextbox.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.VerticalLines, AbstractBorderType.All}), New List(Of ConSts.BorderType)({ConSts.BorderType.Right}), Nothing)

                    If col.Text IsNot Nothing Then
                        ' Column-level rules are added after the traffic-light rules, so both sets
                        ' sit in the same collection.
                        _internalReportHelper.ApplyConditionalFormatting(htmlTextbox.ConditionalFormatting, col.Text.ConditionalFormattingRules, ExpressionType.BoundData)
                    Else
                        _internalReportHelper.ApplyConditionalFormatting(htmlTextbox.ConditionalFormatting, col.Data.ConditionalFormattingRules, ExpressionType.BoundData)
                    End If

                    detailSection.Items.Add(htmlTextbox)

                Else

                    Dim textbox As TextBox

                    If col.Text IsNot Nothing Then
                        textbox = _internalReportHelper.CreateTextBox(
                            col.Text.Value,
                            col.Width,
                            col.Text.Presentation,
                            col.Text.Value,
                            _internalReportHelper.GetFormatString(col.Text),
                            counter,
                            False,
                            0,
                            False,
                            _rowHeight, False, False, False, False, True, False, col.HasIndent, col.HasMultilinePadding)
                    Else
                        textbox = _internalReportHelper.CreateTextBox(
                            _internalReportHelper.GetDataExpression(col.Data, ExpressionType.BoundData, col.ColumnType),
                            col.Width,
                            col.Data.Presentation,
                            col.Data.Field,
                            _internalReportHelper.GetFormatString(col.Data),
                            counter,
                            False,
                            0,
                            False,
                            _rowHeight, False, False, False, False, True, False, col.HasIndent, col.HasMultilinePadding)
                    End If

                    Dim textBorderToTypes As New List(Of ConSts.BorderType)
                    ' The last text cell draws no right border, so the grid's right edge comes
                    ' only from the section borders.
                    If col IsNot _columns.Last Then
                        textBorderToTypes.Add(ConSts.BorderType.Right)
                    End If

                    ' Static cells have no Data, so they get no traffic-light font rules.
                    If _hasTrafficLightID AndAlso col.Data IsNot Nothing Then
                        For Each trafficLight In REPORTSV.TrafficLightList.Invoke
                            Dim newPres = col.Data.Presentation.Clone()
                            newPres.FontColor = trafficLight.ForeColour
                            textbox.ConditionalFormatting.Add(_internalReportHelper.GetFormattingRule(New ConditionalFormattingRule With {
                                                                    .FilterOperator = ConSts.FormattingRuleOperator.Equal,
                                                                    .Field = TRAFFICLIGHTIDFIELD,
                                                                    .Condition = trafficLight.TrafficLightID.ToString,
                                                                    .Presentation = newPres
                                                                }, ExpressionType.BoundData))

                        Next
                    End If

                    ' A blank static cell (e.g. AddBlankColumn) gets no borders when applyBorderToBlankCell is off.
                    If _applyBorderToBlankCell OrElse col.Text Is Nothing OrElse Not String.IsNullOrEmpty(col.Text.Value) Then
                        ' Cell borders apply only under the VerticalLines and All styles.
                        _internalReportHelper.SetBorders(textbox.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.VerticalLines, AbstractBorderType.All}), textBorderToTypes, Nothing)
                    End If

                    If col.Text IsNot Nothing Then
                        _internalReportHelper.ApplyConditionalFormatting(textbox.ConditionalFormatting, col.Text.ConditionalFormattingRules, ExpressionType.BoundData)
                    Else
                        _internalReportHelper.ApplyConditionalFormatting(textbox.ConditionalFormatting, col.Data.ConditionalFormattingRules, ExpressionType.BoundData)
                    End If

                    detailSection.Items.Add(textbox)

                    ' Checkbox overlay: a second box is placed at the same position as the cell
                    ' just added.
                    If col.IsCheckBox Then

                        ' counter has already moved past this cell, so stepping back by its width
                        ' puts the overlay on it; for example, 300 minus 40 gives 260.
                        counter = counter - col.Width

                        Dim checkboxTextBox As TextBox = _internalReportHelper.CreateTextBox(
                        col.Text.Value,
                        col.Width,
                        col.Text.Presentation,
                        col.Text.Value,
                        _internalReportHelper.GetFormatString(col.Text),
                        counter,
                        False,
                        0,
                        False,
                        _rowHeight, False, False, False, False, False, True, False, False)

                        detailSection.Items.Add(checkboxTextBox)

                    End If
                End If
            Next

            ' Detail cells restart their left offset at 0, independent of the main cells.
            Dim detailsCounter = 0
            ' Details
            For Each gridColumn In _detailColumns

                Dim detailString = ""
                ' A caption becomes a label prefix such as "Notes: ". A missing or empty caption
                ' compares equal to "" and adds nothing.
                If gridColumn.Header?.Text <> "" Then
                    detailString = gridColumn.Header.Text & ": "
                End If

                Dim textExpression = ""
                If gridColumn.Data.Field IsNot Nothing Then
                    ' The prefix is built into the expression, so caption "Notes" on field Notes
                    ' prints "Notes: " followed by the formatted value.
                    textExpression = _internalReportHelper.GetDataExpression(gridColumn.Data.Field,
                                                gridColumn.Data.Type,
                                                ExpressionType.BoundData,
                                                gridColumn.Data.Format,
                                                Nothing,
                                                detailString)
                Else
                    ' Without a field the cell shows only the label.
                    textExpression = detailString
                End If

                Dim detailTextBox As TextBox = _internalReportHelper.CreateTextBox(
                    textExpression,
                    gridColumn.Width,
                    gridColumn.Data.Presentation,
                    gridColumn.Data.Field,
                    _internalReportHelper.GetFormatString(gridColumn.Data),
                    detailsCounter,
                    False, _rowHeight, True, 0, False, False, False, False, True, False, False, False)

                ' Detail cells always draw a top border that separates the detail line from the
                ' cells above. The right border is dropped for the last cell or when separators
                ' are turned off. All of these apply only under VerticalLines or All.
                Dim borders = New List(Of ConSts.BorderType) From {ConSts.BorderType.Top}
                If Not _hasNoDetailsColumnSeperator Then
                    If gridColumn IsNot _detailColumns.Last Then
                        borders.Add(ConSts.BorderType.Right)
                    End If
                End If
                _internalReportHelper.SetBorders(detailTextBox.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.VerticalLines, AbstractBorderType.All}), borders, Nothing)
                detailSection.Items.Add(detailTextBox)

            Next

            ' Section-level rules from _conditionalFormattingRules are applied last, after the
            ' traffic-light or shading rules.
            _internalReportHelper.ApplyConditionalFormatting(detailSection.ConditionalFormatting, _conditionalFormattingRules, ExpressionType.BoundData)

            _report.AddSection(detailSection)


        End Sub

        ''' <summary>
        ''' Builds the totals row and attaches it to the last group. Each summary column gets an
        ''' aggregate of its field, placed at the left edge of that field's detail cell. The first
        ''' column shows the total caption if it has no summary of its own. Without totals, the
        ''' footer shrinks to a sliver that can still carry borders.
        ''' </summary>
        Private Sub CreateTableFooter()

            Dim footerSection = New Telerik.Reporting.GroupFooterSection()

            Dim detailBorders = New List(Of ConSts.BorderType) From {ConSts.BorderType.All}

            Dim firstColumn = _columns.FirstOrDefault

            If Not _hasFooter Then
                ' Any column with a non-zero summary type turns totals on, even if no column was
                ' added with showTotal.
                _hasFooter = _columns.Where(Function(x) x.ColumnSummaryType <> 0).Count > 0
            End If

            ' The footer colour matches the first column's header background.
            footerSection.Style.BackgroundColor = firstColumn.Header.Presentation.BackColor
            _internalReportHelper.SetBorders(footerSection.Style, _borders, New List(Of AbstractBorderType)({AbstractBorderType.Outer, AbstractBorderType.All, AbstractBorderType.OuterAndHorizontal}), detailBorders, Nothing)

            If Not _hasFooter Then
                ' A height of 0.1 pixel keeps the section almost invisible while its outer borders
                ' still close the grid.
                footerSection.Height = Telerik.Reporting.Drawing.Unit.Pixel(0.1)
            Else
                footerSection.Height = Telerik.Reporting.Drawing.Unit.Pixel(_rowHeight)

                ' Keeps its last value across iterations; each bound column overwrites it with the
                ' position of its own cell.
                Dim footerTextLeftPosition As Integer

                For Each gridColumn In _columns

                    Dim aggregateType As ExpressionType = ExpressionType.NoAggregate

                    ' Maps summary types to aggregate expressions; None, or any other value,
                    ' leaves NoAggregate.
                    Select Case gridColumn.ColumnSummaryType
                        Case ColumnSummaryType.Sum
                            aggregateType = ExpressionType.AggregatedSum
                        Case ColumnSummaryType.Count
                            aggregateType = ExpressionType.AggregatedCount
                        Case ColumnSummaryType.CountExclNull
                            aggregateType = ExpressionType.AggregatedCountExclNull
                        Case ColumnSummaryType.Avg
                            aggregateType = ExpressionType.AggregatedAverage
                    End Select

                    If gridColumn.Data IsNot Nothing Then
                        ' Finds the first report item named after the field, searching nested
                        ' items, and copies its left edge so the total lines up under its cell.
                        ' Static columns skip the lookup, but their footer box is never added.
                        If TypeOf (_report.Items.Find(gridColumn.Data.Field, True)(0)) Is Telerik.Reporting.TextBox Then
                            footerTextLeftPosition = CType(_report.Items.Find(gridColumn.Data.Field, True)(0), Telerik.Reporting.TextBox).Location.X.Value
                        ElseIf TypeOf (_report.Items.Find(gridColumn.Data.Field, True)(0)) Is Telerik.Reporting.HtmlTextBox Then
                            footerTextLeftPosition = CType(_report.Items.Find(gridColumn.Data.Field, True)(0), Telerik.Reporting.HtmlTextBox).Location.X.Value
                        End If
                    End If

                    Dim footerTextBox As TextBox

                    If aggregateType <> ExpressionType.NoAggregate Then
                        ' Total cells use the header presentation, so they match the header
                        ' styling.
                        footerTextBox = _internalReportHelper.CreateTextBox(_internalReportHelper.GetDataExpression(gridColumn.Data, aggregateType, Nothing),
                                                                            gridColumn.Width, gridColumn.Header.Presentation,
                                                                            Nothing,
                                                                            _internalReportHelper.GetFormatString(gridColumn.Data),
                                                                            footerTextLeftPosition,
                                                                            False, 0, False, 20, False, False, False, False, False, False, False, False)
                    Else
                        Dim aggregatedText As String = ""
                        Dim ptxt = gridColumn.Header.Presentation
                        ' Only the first column can show the caption, and only when it has no
                        ' summary of its own.
                        If gridColumn Is _columns(0) Then
                            aggregatedText = _aggregateLeftHandSideText
                            ptxt.AlignmentH = AlignmentH.MiddleLeft
                            If Not _suppressAggregateTextColon Then
                                aggregatedText &= ":"
                            End If
                        End If

                        ' Every other non-summary column gets an empty box, which keeps the footer
                        ' cells aligned with the columns.
                        footerTextBox = _internalReportHelper.CreateTextBox(aggregatedText, gridColumn.Width, ptxt, Nothing, _internalReportHelper.GetFormatString(gridColumn.Data),
                                                                            footerTextLeftPosition,
                                                                            False, 0, False, 20, False, False, False, False, False, False, False, False)
                    End If

                    ' Footer cells exist only for bound columns, so static and blank columns leave
                    ' a gap in the footer.
                    If gridColumn.Data IsNot Nothing Then
                        _internalReportHelper.ApplyConditionalFormatting(footerTextBox.ConditionalFormatting, gridColumn.Data.ConditionalFormattingRules, aggregateType)
                        footerSection.Items.Add(footerTextBox)
                    End If

                Next

            End If

            ' Totals appear whenever at least one group exists. A footer without totals is only
            ' attached when the border style is Outer, All or OuterAndHorizontal.
            If _report.Groups.Count > 0 AndAlso (_hasFooter OrElse {
                    AbstractBorderType.Outer,
                    AbstractBorderType.All,
                    AbstractBorderType.OuterAndHorizontal
                }.Contains(_borders)) Then

                _report.Groups.Last.GroupFooter = footerSection

                ' Group totals: the same footer also closes each group-by group.
                If _groupByTotals AndAlso _groupByIndex.HasValue AndAlso _report.Groups(_groupByIndex.Value) IsNot _report.Groups.Last Then
                    ' The group-by group is a different group only when the column header was
                    ' added after it; otherwise the footer is already attached there.
                    _report.Groups(_groupByIndex.Value).GroupFooter = footerSection
                End If

            End If

        End Sub

        ''' <summary>
        ''' Splits the page width left over after fixed widths equally among the columns that have
        ''' no width. Each list is measured against the full page width on its own. Example: a page
        ''' width of 700 with fixed columns of 100 and 200 and two stretchy columns gives each
        ''' stretchy column 200. With no stretchy columns the second loop assigns nothing, so no
        ''' division by zero occurs.
        ''' </summary>
        Private Sub SetStretchyWidths(gridColumns As List(Of GridColumnModel))

            Dim usableWidth As Integer = _pageType.Width
            Dim stretchyColumns As Integer = 0

            For Each gc In gridColumns
                If gc.Width Is Nothing Then
                    stretchyColumns += 1
                Else
                    usableWidth -= gc.Width
                End If
            Next

            For Each gc In gridColumns
                If gc.Width Is Nothing Then
                    gc.Width = usableWidth / stretchyColumns
                End If
            Next

        End Sub

        ''' <summary>
        ''' Copies one row into a new table with the same columns; the source row and its table are
        ''' left unchanged.
        ''' </summary>
        Public Shared Function DataRowToDataTable(dataRow As DataRow) As DataTable

            Dim clone As DataTable = dataRow.Table.Clone
            clone.ImportRow(dataRow)
            Return clone

        End Function

#Region "IDisposable Support"

        ''' <summary>
        ''' Disposes the wrapped report once, and only on an explicit Dispose call; later calls do
        ''' nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    _report.Dispose()
                End If
            End If
            _disposedValue = True
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
