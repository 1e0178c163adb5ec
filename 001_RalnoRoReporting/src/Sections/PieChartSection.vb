' Draws a pie chart from a DataTable as a sub-report. It uses a Telerik Graph with a polar
' coordinate system whose bar series is stacked to 100 percent, so each name's summed value
' becomes a slice of the circle. The constructor only stores the table, column names, size and
' title and legend settings. Render builds the graph, colours the slices from the traffic-light
' column, puts the graph in a detail section of a report for the page type and returns it as a
' sub-report.
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Interfaces

Namespace Sections
    Public Class PieChartSection : Implements IReportSection

        Private _pageType As PageType
        Private _width As Integer
        Private _height As Integer
        Private _dataTable As DataTable
        Private _valueColumn As String
        Private _nameColumn As String
        Private _trafficLightColumn As String
        Private _legendPosition As Telerik.Reporting.GraphItemPosition
        Private _titleText As String
        Private _titlePosition As Telerik.Reporting.GraphItemPosition

        ''' <summary>
        ''' valueColumn, nameColumn and trafficLightColumn must name columns of dataSource, because
        ''' they are used both in report expressions and in the palette loop.
        ''' </summary>
        Public Sub New(pageType As PageType, width As Integer, height As Integer, dataSource As DataTable, valueColumn As String, nameColumn As String, trafficLightColumn As String, Optional legendPosition As Constants.GraphItemPosition = Constants.GraphItemPosition.RightCenter, Optional titleText As String = Nothing, Optional titlePosition As Constants.GraphItemPosition = Constants.GraphItemPosition.TopLeft)
            _pageType = pageType
            _width = width
            _height = height
            _dataTable = dataSource
            _valueColumn = valueColumn
            _nameColumn = nameColumn
            _trafficLightColumn = trafficLightColumn
            _legendPosition = legendPosition
            _titleText = titleText
            _titlePosition = titlePosition
        End Sub

        Friend Function Render() As SubReport Implements IReportSection.Render

            Dim report As New Rendering.BaseReport(_pageType)
            Dim detailSection As New DetailSection
            ' The detail section is exactly as tall as the chart, which sits at its top-left
            ' corner.
            detailSection.Height = Telerik.Reporting.Drawing.Unit.Pixel(_height)

            With detailSection

                Dim chart As New Telerik.Reporting.Graph
                chart.DataSource = New Telerik.Reporting.ObjectDataSource With {.DataSource = _dataTable}

                chart.Size = New Telerik.Reporting.Drawing.SizeU(Unit.Pixel(_width), Unit.Pixel(_height))
                chart.Location = New Telerik.Reporting.Drawing.PointU(Unit.Pixel(0), Unit.Pixel(0))

                With chart

                    .Legend.Position = _legendPosition

                    ' A title is added only when text is given; it uses 14 pt Tahoma, is
                    ' left-aligned and sits outside the plot area.
                    If Not String.IsNullOrEmpty(_titleText) Then
                        Dim title As New GraphTitle() With {
                                 .Text = _titleText,
                                 .IsInsidePlotArea = False
                             }
                        title.Style.Font.Size = Unit.Point(14)
                        title.Style.Font.Name = "Tahoma"
                        title.Style.Font.Style = System.Drawing.FontStyle.Regular
                        title.Style.TextAlign = HorizontalAlign.Left
                        title.Position = _titlePosition
                        .Titles.Add(title)
                    End If

                    ' Both axes are hidden. The angular axis is numerical and carries the summed
                    ' values around the circle, while the radial axis is a category scale
                    ' positioned on ticks with no slot spacing.
                    Dim angularGraphAxis As New GraphAxis()
                    Dim radialGraphAxis As New GraphAxis()
                    Dim graphCategoryAxis As GraphScale = New CategoryScale() With {
                             .PositionMode = AxisPositionMode.OnTicks,
                             .SpacingSlotCount = 0
                         }

                    angularGraphAxis.Name = "angularGraphAxis"
                    angularGraphAxis.Scale = New NumericalScale()
                    angularGraphAxis.Style.Visible = False
                    radialGraphAxis.Name = "radialGraphAxis"
                    radialGraphAxis.Scale = graphCategoryAxis
                    radialGraphAxis.Style.Visible = False

                    Dim polarCoordinateSystem As New Telerik.Reporting.PolarCoordinateSystem()
                    polarCoordinateSystem.Name = "polarCoordinateSystem"
                    polarCoordinateSystem.AngularAxis = angularGraphAxis
                    polarCoordinateSystem.RadialAxis = radialGraphAxis
                    .CoordinateSystems.Add(polarCoordinateSystem)


                    ' A category group with no groupings puts every row in a single category, so
                    ' all slices share one ring.
                    Dim categoryGraphGroup As New GraphGroup()
                    categoryGraphGroup.Name = "categoryGraphGroup"
                    .CategoryGroups.Add(categoryGraphGroup)

                    Dim seriesGraphGroup As New GraphGroup()
                    seriesGraphGroup.Name = "seriesGraphGroup"

                    ' Grouping by the name column makes one series per distinct name, and rows
                    ' with the same name add into that series.
                    seriesGraphGroup.Groupings.Add(New Grouping("=" & _nameColumn))

                    .SeriesGroups.Add(seriesGraphGroup)

                    Dim polarBarSeries As New BarSeries()
                    ' Stacked100 scales the stacked series to fill the full angle, so sums of 30
                    ' and 10 for two names give slices of 75 and 25 percent.
                    polarBarSeries.ArrangeMode = GraphSeriesArrangeMode.Stacked100
                    polarBarSeries.CategoryGroup = categoryGraphGroup
                    polarBarSeries.CoordinateSystem = polarCoordinateSystem
                    polarBarSeries.DataPointLabel = String.Format("={0}", _nameColumn)
                    With polarBarSeries
                        .DataPointLabelStyle.Visible = True
                        .DataPointStyle.LineWidth = Telerik.Reporting.Drawing.Unit.Pixel(0)
                        .DataPointStyle.Visible = True
                        ' The legend shows the name, a colon and the summed value, for example "A:
                        ' 30".
                        .LegendItem.Value = String.Format("={0} + ': ' + Sum({1})", _nameColumn, _valueColumn)
                        .DataPointLabelAlignment = BarDataPointLabelAlignment.Auto
                        .DataPointLabelConnectorStyle.Visible = False
                        .SeriesGroup = seriesGraphGroup
                        ' X carries each series' summed value, which sets the size of its slice.
                        .X = String.Format("=Sum({0})", _valueColumn)
                    End With


                    Dim colorPalette As New Telerik.Reporting.Drawing.ColorPalette
                    ' Adds one palette colour per distinct name, in order of first appearance.
                    ' Rows sharing a name merge into one slice and take the first row's colour.
                    Dim seenNames As New HashSet(Of Object)
                    For Each sectorRow As DataRow In _dataTable.Rows
                        If Not seenNames.Add(sectorRow(_nameColumn)) Then Continue For
                        ' Field(Of Integer?) yields Nothing for a DBNull cell, so rows without a
                        ' traffic light still pass a value to REPORTSV.TrafficLightBGColour.
                        Dim trafficLight = sectorRow.Field(Of Integer?)(_trafficLightColumn)
                        colorPalette.Colors.Add(REPORTSV.TrafficLightBGColour.Invoke(trafficLight))
                    Next

                    .ColorPalette = colorPalette


                    .Series.Add(polarBarSeries)

                End With

                .Items.Add(chart)

            End With

            report.AddSection(detailSection)

            Return report.RenderToSubReport()
        End Function

    End Class
End Namespace
