' Holds settings objects for composite charts. DataSeries describes one plotted series: its series
' type, the field its values come from, a legend caption and optional traffic light colours.
' AnnotationDef describes a marker line at a value, with a label, colour and dash style. Both are
' filled through their constructors.
#Region "Namespaces"
Imports RalnoRo.Reporting.Elements
Imports RalnoRo.Reporting.Sections
Imports System.Xml.Serialization

#End Region

Namespace Sections

#Region "Composite Chart Modifier Classes"

    Public Class DataSeries

        Public ReadOnly Property SeriesType As Constants.SeriesType
        Public ReadOnly Property ValueField As String
        Public ReadOnly Property SeriesLegendCaption As String
        ''' <summary>
        ''' This is the only member that can be set after construction. Each entry is a nullable
        ''' integer.
        ''' </summary>
        Public Property TrafficLightColours As Nullable(Of Integer)()

        ''' <summary>
        ''' If the caption is omitted it is the empty string, and if the colours are omitted the
        ''' array stays Nothing.
        ''' </summary>
        Public Sub New(seriesType As Constants.SeriesType, valueField As String, Optional legendCaption As String = "", Optional trafficLightColours As Nullable(Of Integer)() = Nothing)
            _SeriesType = seriesType
            _ValueField = valueField
            _TrafficLightColours = trafficLightColours
            _SeriesLegendCaption = legendCaption
        End Sub
    End Class

    Public Class AnnotationDef
        Public ReadOnly Property Label As String
        Public ReadOnly Property Value As Nullable(Of Decimal)
        Public ReadOnly Property LineColor As System.Drawing.Color
        Public ReadOnly Property LineStyle As System.Drawing.Drawing2D.DashStyle

        Public Sub New(value As Nullable(Of Decimal), Optional ByVal label As String = "", Optional ByVal lineColor As System.Drawing.Color = Nothing, Optional lineStyle As System.Drawing.Drawing2D.DashStyle = Nothing)
            _Label = label
            _Value = value
            ' An omitted colour arrives as the default Color, which equals Nothing, so the line
            ' falls back to black.
            If Not lineColor = Nothing Then
                _LineColor = lineColor
            Else
                _LineColor = Drawing.Color.Black
            End If
            ' Nothing for DashStyle is the enum's zero value, Solid, so an omitted style gives a
            ' solid line.
            If Not lineStyle = Nothing Then
                _LineStyle = lineStyle
            Else
                _LineStyle = Nothing
            End If
        End Sub
    End Class

#End Region

End Namespace
