' Plain property bags that describe chart axes. AxisDef holds the value, the name and the label
' settings that every axis shares, and each subclass adds the settings of one axis kind with its
' defaults, holding no logic of its own.
Namespace Controls.ChartViews

    Public MustInherit Class AxisDef
        Public Property Value As String
        Public Property Name As String
        'Label properties, applicable to all axis types
        Public Property LabelFormat As String
        Public Property LabelFitMode As AxisLabelFitMode = AxisLabelFitMode.None
        Public Property LabelRotationAngle As Double = 0.0R
        Public Property LastLabelVisibility As AxisLastLabelVisibility = AxisLastLabelVisibility.Visible
        Public Property FirstLabelOffset As Integer = 0
        Public Property LabelInterval As Integer = 1
    End Class

    Public Class LinearAxisDef
        Inherits AxisDef
        'LinearCartesianAxis properties
        Public Property DesiredTickCount As Integer
        Public Property MajorStep As Double = 0.0R
        ''' <summary>
        ''' Nullable, so Nothing can mean no minimum was given, as distinct from 0.
        ''' </summary>
        Public Property Minimum As Double? = Nothing
    End Class

    Public Class CategoricalAxisDef
        Inherits AxisDef
        'CategoricalCartesianAxis properties
        Public Property GapLength As Double = 0.0R
        ''' <summary>
        ''' The categorical kinds default to BetweenTicks, while the continuous date-time kind below
        ''' defaults to OnTicks.
        ''' </summary>
        Public Property PlotMode As AxisPlotMode = AxisPlotMode.BetweenTicks
        Public Property MajorTickInterval As Integer = 1
    End Class

    Public Class DateTimeCategoricalAxisDef
        Inherits AxisDef
        'DateTimeCategoricalAxis properties
        Public Property GapLength As Double = 0.0R
        Public Property PlotMode As AxisPlotMode = AxisPlotMode.BetweenTicks
        Public Property MajorTickInterval As Integer = 1
        Public Property DateTimeComponent As DateTimeComponent = DateTimeComponent.None
    End Class

    Public Class DateTimeContinuousAxisDef
        Inherits AxisDef
        'DateTimeContinuousAxis properties
        Public Property GapLength As Double = 0.0R
        Public Property PlotMode As AxisPlotMode = AxisPlotMode.OnTicks
        Public Property MajorStep As Double = 0.0R
        ''' <summary>
        ''' Starts at None, so MajorStep carries no time unit until this is set.
        ''' </summary>
        Public Property MajorStepUnit As TimeInterval = TimeInterval.None
    End Class
End Namespace
