' Builds a Telerik Reporting graph of bar, line or area series from a DataTable and returns it
' wrapped in a subreport. The constructor copies the table and ensures it has a sort column;
' Render then assembles the category and series groups, builds both axes through InitialiseAxis,
' and adds one series per definition with a colour palette that may come from GetTrafficLights.
' Render then optionally calls ApplyAnnotations, styles and titles the graph. All of these share
' _dataTable, which GetTrafficLights replaces with a sorted copy and ApplyAnnotations extends with
' columns and sometimes a row. Because of that, the data source is bound only after every step
' that changes the table.
Imports System.Drawing
Imports System.Data
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing

Namespace Sections
Public Class LinearChartSection
	Implements IReportSection
    ''' <summary>
    ''' Not ReadOnly because GetTrafficLights swaps in a sorted copy, and ApplyAnnotations adds
    ''' columns and possibly a row to it.
    ''' </summary>
    Private _dataTable As DataTable
    Private ReadOnly _pageType As PageType
    Private ReadOnly _reportHelper As New InternalReportHelper
    Private ReadOnly _width As Integer
    Private ReadOnly _height As Integer
    ''' <summary>
    ''' The single graph created in the constructor and filled in by Render and its helper methods.
    ''' </summary>
    Private ReadOnly _linearGraph As Graph
    Private ReadOnly _seriesDefs As IEnumerable(Of DataSeries)
    Private ReadOnly _vertAxisDef As AxisDef
    Private ReadOnly _horizAxisDef As AxisDef
    Private ReadOnly _sortField As String
    ''' <summary>
    ''' Never Nothing after construction; an empty list means one series group with no grouping
    ''' fields.
    ''' </summary>
    Private ReadOnly _groupingFields As List(Of String)
    Private ReadOnly _annotationDefs As IEnumerable(Of AnnotationDef)
    Private ReadOnly _arrangeMode As Telerik.Reporting.GraphSeriesArrangeMode
    Private ReadOnly _showLegend As Boolean
    Private ReadOnly _showBorder As Boolean
    Private ReadOnly _legendPosition As Telerik.Reporting.GraphItemPosition
    Private ReadOnly _titleText As String
    Private ReadOnly _titlePosition As Telerik.Reporting.GraphItemPosition
    ''' <summary>
    ''' Column added for categorical horizontal axes, so that annotation lines have date-time x
    ''' values to plot against.
    ''' </summary>
    Private Const ANNOTATIONDATE As String = "AnnotationDate"
    ''' <summary>
    ''' Integer column holding each row's original position, used as the sort field when the caller
    ''' supplies none.
    ''' </summary>
    Private Const DEFAULTSORTING As String = "DefaultSorting"

    ''' <summary>
    ''' Only stores settings and prepares the table; nothing is drawn until Render is called.
    ''' </summary>
    Public Sub New(pageType As PageType, width As Integer, height As Integer, dataTable As DataTable, seriesDefs As IEnumerable(Of DataSeries), vertAxisDef As AxisDef, horizAxisDef As AxisDef, Optional sortField As String = Nothing, Optional arrangeMode As RalnoRo.Reporting.Constants.GraphSeriesArrangeMode = RalnoRo.Reporting.Constants.GraphSeriesArrangeMode.Stacked, Optional groupingFields As List(Of String) = Nothing, Optional annotationDefs As IEnumerable(Of AnnotationDef) = Nothing, Optional showLegend As Boolean = False, Optional showBorder As Boolean = False, Optional legendPosition As RalnoRo.Reporting.Constants.GraphItemPosition = RalnoRo.Reporting.Constants.GraphItemPosition.BottomCenter, Optional titleText As String = Nothing, Optional titlePosition As RalnoRo.Reporting.Constants.GraphItemPosition = RalnoRo.Reporting.Constants.GraphItemPosition.TopLeft)
        If groupingFields Is Nothing Then groupingFields = New List(Of String)
        _pageType = pageType
        _width = width
        _height = height
        ' DataView.ToTable produces a separate table, so the columns and rows added later never
        ' touch the caller's table.
        _dataTable = New DataView(dataTable).ToTable
        _seriesDefs = seriesDefs
        _groupingFields = groupingFields
        _vertAxisDef = vertAxisDef
        _horizAxisDef = horizAxisDef
        _annotationDefs = annotationDefs
        _arrangeMode = arrangeMode
        _showLegend = showLegend
        _showBorder = showBorder
        _legendPosition = legendPosition
        _titleText = titleText
        _titlePosition = titlePosition
        _sortField = sortField

        ' With no sort field, rows are numbered by position (rows A, B, C get 0, 1, 2), so an
        ' ascending sort on this column keeps the input order.
        If _sortField Is Nothing Then
            _dataTable.Columns.Add(DEFAULTSORTING, GetType(Integer))
            'populate datatable dummy sorting column...
            For Each r As DataRow In _dataTable.Rows
                r(DEFAULTSORTING) = _dataTable.Rows.IndexOf(r)
            Next
            _sortField = DEFAULTSORTING
        End If

        _linearGraph = New Graph
    End Sub

    ''' <summary>
    ''' Each step adds to _linearGraph. Axes are built from the table before annotations may add a
    ''' row. The data source is assigned last, so it sees every added column.
    ''' </summary>
    Friend Function Render() As SubReport Implements IReportSection.Render
        Dim report = New BaseReport(_pageType, Nothing, "Report")
        Dim sec = New DetailSection With {.Height = Unit.Pixel(_height)}
        ' Groups by the horizontal axis value field, so each distinct value becomes one category,
        ' ordered ascending by the sort field.
        Dim categoryGrouping As New GraphGroup() With {.Name = _horizAxisDef.Value}
        categoryGrouping.Groupings.Add(New Grouping(_horizAxisDef.Value))
        categoryGrouping.Sortings.Add(New Telerik.Reporting.Sorting(_sortField, Telerik.Reporting.SortDirection.Asc))
        _linearGraph.CategoryGroups.Add(categoryGrouping)
        Dim horizAxis = InitialiseAxis(_horizAxisDef)
        Dim vertAxis = InitialiseAxis(_vertAxisDef)
        ' Horizontal-axis grid lines are given zero width, so only the vertical axis draws grid
        ' lines.
        horizAxis.MajorGridLineStyle.LineWidth = New Unit(0)
        horizAxis.MinorGridLineStyle.LineWidth = New Unit(0)
        Dim coordinateSystem = New CartesianCoordinateSystem() With {.Name = "CartesianCoordinateSystem", .XAxis = horizAxis, .YAxis = vertAxis}
        _linearGraph.CoordinateSystems.Add(coordinateSystem)
        ' A single series group. Each grouping field splits the data into one series per distinct
        ' value; with no fields, each series definition draws as one series.
        Dim serieGrouping As New GraphGroup() With {.Name = "GraphGroup"}

        For Each group In _groupingFields
            serieGrouping.Groupings.Add(New Grouping(group))
            serieGrouping.Sortings.Add(New Telerik.Reporting.Sorting("=" + _sortField, Telerik.Reporting.SortDirection.Asc))
        Next

        _linearGraph.SeriesGroups.Add(serieGrouping)
        'graph series
        For Each seriesDef In _seriesDefs
            Dim seriesItem As GraphSeries2D = Nothing
            'hard coding these for linear line chart
            Select Case seriesDef.SeriesType
                ' The series type picks the Telerik series class. Bars also get a thin black
                ' outline of 0.1 pica.
                Case SeriesType.Bar
                    seriesItem = New BarSeries
                    seriesItem.DataPointStyle.LineStyle = LineStyle.Solid
                    seriesItem.DataPointStyle.LineColor = Color.Black
                    seriesItem.DataPointStyle.LineWidth = New Unit(0.1, UnitType.Pica)
                Case SeriesType.Line
                    seriesItem = New LineSeries
                Case SeriesType.Area
                    seriesItem = New AreaSeries
            End Select
            seriesItem.ArrangeMode = _arrangeMode
            seriesItem.CategoryGroup = categoryGrouping
            seriesItem.SeriesGroup = serieGrouping
            seriesItem.CoordinateSystem = coordinateSystem
            ' The "=" prefix makes Telerik evaluate the caption as an expression, so it can refer
            ' to a data field.
            seriesItem.LegendItem.Value = "=" + seriesDef.SeriesLegendCaption

            If _showLegend = False Then
                seriesItem.LegendItem.Style.Visible = False
            End If
            'only add to the series if use the horizontal axis value if not a category (these are the plot points on the graph)
            If Not TypeOf _horizAxisDef Is CategoricalAxisDef Then
                seriesItem.X = _horizAxisDef.Value
            End If
            seriesItem.Y = seriesDef.ValueField

            'assign traffic-lights
            Dim cp = New ColorPalette
            ' Missing colours are derived from the TrafficLightID column and written back onto the
            ' series definition. This call also replaces _dataTable with a copy sorted by the sort
            ' field.
            If seriesDef.TrafficLightColours Is Nothing Then
                seriesDef.TrafficLightColours = GetTrafficLights()
            End If
            ' One palette colour per row, in sort-field order, matching the category order. For
            ' example, IDs 2, 0, 3 give TrafficLightBGColour(2), light gray,
            ' TrafficLightBGColour(3). An empty array leaves the default palette.
            If seriesDef.TrafficLightColours.Length > 0 Then
                For Each tl In seriesDef.TrafficLightColours
                    Dim tlVar As Integer?
                    tlVar = tl
                    Select Case tlVar
                        Case 0
                            cp.AddColors(Color.LightGray)
                        Case Else
                            cp.AddColors(REPORTSV.TrafficLightBGColour(tl))
                    End Select
                Next
                seriesItem.ColorPalette = cp
            End If

            _linearGraph.Series.Add(seriesItem)
        Next

        'apply annotations...
        If _annotationDefs IsNot Nothing Then
            ' Runs after the main series, so annotation series and their coordinate system come
            ' after them in the graph's collections.
            ApplyAnnotations(vertAxis, categoryGrouping)
        End If
        ' Assigned here rather than earlier, so the graph binds to the final table, including
        ' sorting, the synthetic date column, annotation columns and any added row.
        _linearGraph.DataSource = New ObjectDataSource With {.DataSource = _dataTable}

        ' Styling and title are applied after all series exist, just before the graph goes into
        ' the detail section.
        StyleGraph()
        SetTitle()
        sec.Items.Add(_linearGraph)
        report.AddSection(sec)

        Return report.RenderToSubReport(False)
    End Function

    ''' <summary>
    ''' Draws each annotation as a flat line at a constant value. The lines sit on a second
    ''' coordinate system that shares the vertical axis, so their heights match the main series, and
    ''' that uses a hidden date-time horizontal axis.
    ''' </summary>
    Private Sub ApplyAnnotations(vertAxis As GraphAxis, categoryGrouping As GraphGroup)
        'create the annotations axis system...
        Dim annotationCoordinateSystem = New CartesianCoordinateSystem()
        Dim xValueField As String
        ' A categorical axis has no date values, so rows get synthetic dates: row r gets 1 January
        ' of the current year plus r days (three rows give 1, 2 and 3 January). The column is only
        ' created once.
        If TypeOf _horizAxisDef Is CategoricalAxisDef Then
            xValueField = ANNOTATIONDATE
            Dim annotationMinDate = Convert.ToDateTime("01/01/" + (Date.Today.Year).ToString)
            If Not _dataTable.Columns.Contains(ANNOTATIONDATE) Then
                _dataTable.Columns.Add(ANNOTATIONDATE, GetType(DateTime))
                For r = 0 To _dataTable.Rows.Count - 1
                    _dataTable.Rows(r)(ANNOTATIONDATE) = annotationMinDate.AddDays(r)
                Next
            End If
        Else
            xValueField = _horizAxisDef.Value
        End If
        ' InitialiseAxis also sets this axis's minimum and maximum from the x column when the
        ' table has rows.
        Dim annotationHorizAxis = InitialiseAxis(New DateTimeAxisDef() With {.Value = xValueField})
        annotationHorizAxis.MajorGridLineStyle.LineWidth = New Unit(0)
        annotationHorizAxis.MinorGridLineStyle.LineWidth = New Unit(0)
        annotationHorizAxis.Style.Visible = False
        annotationHorizAxis.TitlePlacement = GraphAxisTitlePlacement.Far
        annotationCoordinateSystem.Name = "AnnotationCoordinateSystem"
        annotationCoordinateSystem.XAxis = annotationHorizAxis
        ' Sharing the main vertical axis keeps annotation values on the same scale as the series
        ' values.
        annotationCoordinateSystem.YAxis = vertAxis

        'add the annotations acis to the graph collection
        _linearGraph.CoordinateSystems.Add(annotationCoordinateSystem)

        For Each annotationDef In _annotationDefs
            ' A single row cannot form a line, so a second row one day later is added. For
            ' example, one row on 1 January gives a second row on 2 January and an axis running
            ' from 1 to 3 January. After this the table has two rows, so the block runs at most
            ' once.
            If _dataTable.Rows.Count = 1 Then
                'add another row to the data-table (for annotations chart to work)...
                Dim newRow As DataRow = _dataTable.NewRow
                ' Other columns of the added row stay DBNull, so the main series has no value at
                ' that point.
                newRow(xValueField) = Convert.ToDateTime(_dataTable.Rows(0)(xValueField)).AddDays(1)
                _dataTable.Rows.Add(newRow)
                Dim minimum = _dataTable.Compute("min([" + xValueField + "])", String.Empty)
                Dim maximum = _dataTable.Compute("max([" + xValueField + "])", String.Empty)
                ' A DBNull result becomes Nothing, which Convert.ToDateTime turns into
                ' DateTime.MinValue instead of throwing.
                If minimum Is DBNull.Value Then minimum = Nothing
                If maximum Is DBNull.Value Then maximum = Nothing
                CType(annotationHorizAxis.Scale, DateTimeScale).Minimum = Convert.ToDateTime(minimum)
                CType(annotationHorizAxis.Scale, DateTimeScale).Maximum = Convert.ToDateTime(maximum).AddDays(1)
                'synchronise this minimum with the base chart x-axis.
                'this line is not working in correctly for some reason...go with adding a maximum value to the annotations axis..
                annotationCoordinateSystem.Bindings.Add(New Binding() With {.Path = "XAxis.Scale.Maximum", .Expression = CStr(CType(annotationHorizAxis.Scale, DateTimeScale).Minimum.Value.AddHours(1))})
            End If

            ' The column name is the label without spaces. An empty label falls back to its
            ' position, for example "annotation_2" for the third annotation. Two labels that match
            ' after removing spaces, or a name that is already a column, make Columns.Add throw.
            Dim labelColumnValue = annotationDef.Label.Replace(" ", "")
            If labelColumnValue = "" Then
                labelColumnValue = "annotation_" & _annotationDefs.ToList.IndexOf(annotationDef).ToString
            End If

            Dim annotationColumnName = labelColumnValue
            ' A constant expression column gives every row the same value, which produces a
            ' horizontal line. Value must be set; a null Value throws when .Value is read.
            _dataTable.Columns.Add(annotationColumnName, GetType(Decimal))
            _dataTable.Columns(annotationColumnName).Expression = CStr(annotationDef.Value.Value)
            ' Each annotation gets its own series group, so it draws as a separate line.
            Dim annotationsGraphGroup As New GraphGroup() With {.Name = annotationColumnName & "SeriesGroup"}
            _linearGraph.SeriesGroups.Add(annotationsGraphGroup)
            ' ArrangeMode None keeps annotation lines from stacking on each other or on the main
            ' series.
            Dim annotationsGraphSeries = New LineSeries With {.ArrangeMode = RalnoRo.Reporting.Constants.GraphSeriesArrangeMode.None, .CategoryGroup = categoryGrouping, .CoordinateSystem = annotationCoordinateSystem, .SeriesGroup = annotationsGraphGroup, .X = xValueField, .Y = annotationColumnName}
            With annotationsGraphSeries
                .LineStyle.LineWidth = New Unit(2, Telerik.Reporting.Drawing.UnitType.Point)
                .LegendItem.Value = annotationDef.Label
                .LegendItem.Style.Visible = False
                .DataPointLabel = annotationDef.Label
                .DataPointLabelAlignment = LineDataPointLabelAlignment.Right
                Dim newSize As Single
                ' A 7pt Tahoma font reports 7 from SizeInPoints, so the label size is 6pt.
                Using tahomaFamily As New System.Drawing.FontFamily("Tahoma"), tahomaFont As New System.Drawing.Font(tahomaFamily, 7, FontStyle.Regular)
                    newSize = tahomaFont.SizeInPoints - 1
                End Using
                .DataPointLabelStyle.Font.Size = Unit.Point(newSize)
                'datapoint labels do not work for date-time related x axis...hide all labels with the exception of the first
                Dim labelsToDisplayFormattingRule = New FormattingRule
                If _dataTable.Rows.Count > 0 Then
                    labelsToDisplayFormattingRule.Filters.Add(New Filter("=" + xValueField, FilterOperator.Equal, CStr(_dataTable.Compute("min([" + xValueField + "])", String.Empty))))
                End If
                labelsToDisplayFormattingRule.Style.Visible = False
                .DataPointLabelConditionalFormatting.Add(labelsToDisplayFormattingRule)

            End With
            'add to the axis...
            Dim annotationColorPalette = New ColorPalette
            annotationColorPalette.AddColors(annotationDef.LineColor)
            annotationsGraphSeries.ColorPalette = annotationColorPalette
            _linearGraph.Series.Add(annotationsGraphSeries)
        Next
    End Sub

    ''' <summary>
    ''' The border is optional. Padding, size, position, plot background and legend position are
    ''' always set.
    ''' </summary>
    Private Sub StyleGraph()
        If _showBorder Then
            _linearGraph.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.Solid
            _linearGraph.Style.BorderStyle.Left = Telerik.Reporting.Drawing.BorderType.Solid
            _linearGraph.Style.BorderStyle.Top = Telerik.Reporting.Drawing.BorderType.Solid
            _linearGraph.Style.BorderStyle.Right = Telerik.Reporting.Drawing.BorderType.Solid
            _linearGraph.Style.BorderColor.Bottom = Color.Black
            _linearGraph.Style.BorderColor.Left = Color.Black
            _linearGraph.Style.BorderColor.Top = Color.Black
            _linearGraph.Style.BorderColor.Right = Color.Black
        End If
        _linearGraph.Style.Padding.Bottom = New Unit(10)
        _linearGraph.Style.Padding.Left = New Unit(0)
        _linearGraph.Style.Padding.Top = New Unit(10)
        _linearGraph.Style.Padding.Right = New Unit(20)
        ' Pixel size comes from the constructor, and the detail section created in Render uses the
        ' same height.
        _linearGraph.Size = New SizeU(Unit.Pixel(_width), Unit.Pixel(_height))
        _linearGraph.Location = New PointU(Unit.Pixel(0), Unit.Pixel(0))
        _linearGraph.PlotAreaStyle.BackgroundColor = Color.White
        _linearGraph.Legend.Position = _legendPosition
    End Sub

    ''' <summary>
    ''' A title is added only when text is supplied; otherwise the graph has no title.
    ''' </summary>
    Private Sub SetTitle()
        Dim title = New GraphTitle()
        If Not String.IsNullOrEmpty(_titleText) Then
            title.Text = _titleText
            title.IsInsidePlotArea = False
            title.Style.Font.Size = Unit.Point(10)
            title.Style.Font.Name = "Tahoma"
            title.Style.Font.Style = FontStyle.Regular
            title.Style.Padding.Bottom = New Unit(20)
            title.Position = _titlePosition
            _linearGraph.Titles.Add(title)
        End If
    End Sub

    ''' <summary>
    ''' Builds the scale according to the runtime type of the definition. The axis name is always
    ''' "AxisDef", whichever definition is passed.
    ''' </summary>
    Private Function InitialiseAxis(axisDef As AxisDef) As GraphAxis
        Dim axis = New GraphAxis() With {.Name = GetType(AxisDef).Name}

        If TypeOf axisDef Is CategoricalAxisDef Then
            Dim ad As CategoricalAxisDef = axisDef
            axis.Scale = New CategoryScale
            CType(axis.Scale, CategoryScale).PositionMode = ad.PositionMode
            ad = Nothing
        ElseIf TypeOf axisDef Is DateTimeAxisDef Then
            Dim ad As DateTimeAxisDef = axisDef
            axis.Scale = New DateTimeScale
            CType(axis.Scale, DateTimeScale).BaseUnit = ad.BaseUnit
            CType(axis.Scale, DateTimeScale).MajorUnit = ad.MajorUnit
            CType(axis.Scale, DateTimeScale).MajorStep = ad.MajorStep
            CType(axis.Scale, DateTimeScale).MinorUnit = ad.MinorUnit
            CType(axis.Scale, DateTimeScale).MinorStep = ad.MinorStep
            CType(axis.Scale, DateTimeScale).LabelUnit = ad.LabelUnit
            CType(axis.Scale, DateTimeScale).LabelStep = ad.LabelStep
            CType(axis.Scale, DateTimeScale).PositionMode = ad.PositionMode
            CType(axis.Scale, Telerik.Reporting.DateTimeScale).SpacingSlotCount = 1
            Dim valueColumnValue = ad.Value
            'only set the minimum/maximum values if there is a data-table (and not a series or format base object) - this will be set later
            If _dataTable.Rows.Count > 0 Then
                Dim dtMinimum = _dataTable.Compute("min([" + valueColumnValue + "])", String.Empty)
                Dim dtMaximum = _dataTable.Compute("max([" + valueColumnValue + "])", String.Empty)
                CType(axis.Scale, DateTimeScale).Minimum = Convert.ToDateTime(dtMinimum)
                CType(axis.Scale, DateTimeScale).Maximum = Convert.ToDateTime(dtMaximum)
            End If
            ad = Nothing
        ElseIf TypeOf axisDef Is NumericalAxisDef Then
            ' maximumValue starts at 0 and takes the largest of each series' column maximum and
            ' each annotation value. Null maxima count as 0, so all-negative data leaves it at 0.
            Dim maximumValue As Decimal = 0
            'only get a max.value for the graph if a suitable datatable (>0 rows) has been passed.
            'the subsequent call to resize the graph Maximum for the numerical series will set this
            'Or else sets y-axis at a reasonable default
            If _dataTable.Rows.Count > 0 Then
                For Each seriesDef In _seriesDefs
                    Dim maxx = _dataTable.Compute("max([" + seriesDef.ValueField + "])", String.Empty)
                    If maxx Is DBNull.Value Then maxx = Nothing
                    Dim intMaxx = Convert.ToDecimal(maxx)
                    If intMaxx > maximumValue Then
                        maximumValue = intMaxx
                    End If
                Next

                'this accounts for annotations too
                If _annotationDefs IsNot Nothing Then
                    For Each annotation In _annotationDefs
                        If annotation.Value > maximumValue Then
                            maximumValue = annotation.Value
                        End If
                    Next

                End If
            End If
            Dim ad As NumericalAxisDef = axisDef
            ' Cases are tried from the largest threshold down. For example, 250 matches "> 99",
            ' giving MinorStep 50 and MajorStep 100. The steps are written back onto the caller's
            ' axis definition.
            Select Case maximumValue
                Case Is > 9999
                    ad.MinorStep = 1
                    ad.MajorStep = 5000
                Case Is > 999
                    ad.MinorStep = 1
                    ad.MajorStep = 500
                Case Is > 99
                    ad.MinorStep = 50
                    ad.MajorStep = 100
                Case Is > 49
                    ad.MinorStep = 1
                    ad.MajorStep = 10
                Case Is > 19
                    ad.MinorStep = 1
                    ad.MajorStep = 5
                Case Is > 9
                    ad.MinorStep = 1
                    ad.MajorStep = 2
                Case Else
                    ad.MinorStep = 1
                    ad.MajorStep = 1
            End Select
            axis.Scale = New NumericalScale
            CType(axis.Scale, NumericalScale).MajorStep = ad.MajorStep
            CType(axis.Scale, NumericalScale).MinorStep = ad.MinorStep
            CType(axis.Scale, NumericalScale).LabelStep = ad.LabelStep
            ' The minimum is fixed at 0. The maximum starts at 0 and grows in MajorStep increments
            ' until it reaches maximumValue: 250 with step 100 goes to 100, 200, then 300. With no
            ' rows it stays 0.
            CType(axis.Scale, Telerik.Reporting.NumericalScale).Minimum = 0
            CType(axis.Scale, Telerik.Reporting.NumericalScale).Maximum = 0

            'the maximumValue is based off the outer series value (already set to nothing if datatable rows =0)
            If _dataTable.Rows.Count > 0 Then
                While CType(axis.Scale, Telerik.Reporting.NumericalScale).Maximum < maximumValue
                    CType(axis.Scale, NumericalScale).Maximum += CType(axis.Scale, NumericalScale).MajorStep
                End While
            End If
            ad = Nothing
        End If
        'apply the chart axis styling
        axis.TitleStyle.Font.Size = Unit.Point(7)
        axis.Title = axisDef.Label
        axis.LabelFormat = axisDef.LabelFormat
        axis.LabelAngle = axisDef.LabelAngle
        axis.LabelPlacement = GraphAxisLabelPlacement.Inside
        axis.Style.Font.Size = Unit.Point(7)
        Return axis
    End Function

    ''' <summary>
    ''' Returns one entry per row, in ascending sort-field order, and leaves _dataTable as that
    ''' sorted copy. Without a TrafficLightID column it returns an empty array.
    ''' </summary>
    Private Function GetTrafficLights() As Integer?()
        Dim returnPalette As New List(Of Integer?)
        Dim sortedView As New DataView(_dataTable) With {.Sort = _sortField + " ASC"}
        _dataTable = sortedView.ToTable
        Dim palette = 0
        If _dataTable.Columns.Contains("TrafficLightID") Then
            For Each r As DataRow In _dataTable.Rows
                Dim tl = r("TrafficLightID").ToString()
                ' TryParse sets palette to 0 on failure, so DBNull or non-numeric IDs become 0,
                ' which Render draws in light gray.
                Short.TryParse(tl, palette)
                returnPalette.Add(palette)
            Next
        End If
        Return returnPalette.ToArray
    End Function

End Class
End Namespace
