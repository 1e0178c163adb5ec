' Holds axis settings for report graphs. AxisDef carries the shared value field, label, format,
' angle, placement and slot spacing. The three subclasses add step and position settings for
' numerical, categorical and date-time axes. Defaults are a zero label angle, labels next to the
' axis, a spacing of one slot and steps of one, with date-time units left on Auto.
Namespace Models
    Public MustInherit Class AxisDef
        Public Property Value As String
        Public Property Label As String
        Public Property LabelFormat As String
        Public Property LabelAngle As Integer = 0
        Public Property LabelPlacement As Constants.GraphAxisLabelPlacement = Constants.GraphAxisLabelPlacement.NextToAxis
        Public Property SpacingSlotCount As Double = 1
    End Class

    Public Class NumericalAxisDef
        Inherits AxisDef
        Public Property MajorStep As Double = 1
        Public Property MinorStep As Double = 1
        Public Property LabelStep As Double = 1
    End Class

    Public Class CategoricalAxisDef
        Inherits AxisDef
        ''' <summary>
        ''' This uses Telerik's AxisPositionMode, defaulting to OnTicks, whereas DateTimeAxisDef
        ''' uses the project's own Constants enum, defaulting to BetweenTicks.
        ''' </summary>
        Public Property PositionMode As Telerik.Reporting.AxisPositionMode = Telerik.Reporting.AxisPositionMode.OnTicks
    End Class

    Public Class DateTimeAxisDef
        Inherits AxisDef
        Public Property BaseUnit As Constants.DateTimeScaleUnits = Constants.DateTimeScaleUnits.Auto
        Public Property MajorUnit As Constants.DateTimeScaleUnits = Constants.DateTimeScaleUnits.Auto
        Public Property MajorStep As Integer = 1
        Public Property MinorUnit As Constants.DateTimeScaleUnits = Constants.DateTimeScaleUnits.Auto
        Public Property MinorStep As Integer = 1
        Public Property LabelUnit As Constants.DateTimeScaleUnits = Constants.DateTimeScaleUnits.Auto
        Public Property LabelStep As Integer = 1
        Public Property PositionMode As Constants.AxisPositionMode = Constants.AxisPositionMode.BetweenTicks
    End Class

End Namespace
