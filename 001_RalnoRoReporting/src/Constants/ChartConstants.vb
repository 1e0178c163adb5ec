Namespace Constants
    ''' <summary>
    ''' Kind of a chart series (LinearChartSection).
    ''' </summary>
    Public Enum SeriesType
        Bar
        Line
        Area
    End Enum

    ''' <summary>
    ''' Where a chart's legend or title sits; the values match the report graph's own positions.
    ''' </summary>
    Public Enum GraphItemPosition
        TopLeft
        BottomCenter
        RightCenter
    End Enum

    ''' <summary>
    ''' How series of one chart share a category: side by side (None) or stacked.
    ''' </summary>
    Public Enum GraphSeriesArrangeMode
        None
        Stacked
    End Enum

    ''' <summary>
    ''' Where an axis draws its labels.
    ''' </summary>
    Public Enum GraphAxisLabelPlacement
        NextToAxis
        Inside
    End Enum
End Namespace
