Imports System.Windows.Forms
Imports RalnoRo.Reporting.Constants
Imports System.Drawing
Imports RalnoRo.Reporting.Models

'This  is the class that users will call. Anything that has to translate to Telerik's version of REPORT should be available here.
Public Module REPORTSV
    Public Delegate Function TrafficLightBGColourDelegate(trafficLightID As Integer) As Color
    Public Delegate Function TrafficLightFGColourDelegate(trafficLightID As Integer) As Color
    Public Delegate Function TrafficLightListDelegate() As List(Of TrafficLight)
    Public Delegate Sub ShowHourGlassDelegate()
    Public Delegate Sub HideHourGlassDelegate()

    ''' <summary>
    ''' Module members are shared, so every report in the process reads these.
    ''' </summary>
    Property ReportBackColour As Color = Color.[Black]
    Property ReportForeColour As Color = Color.White
    ''' <summary>
    ''' Default logo scale for headers that set none; 1.0 keeps the bitmap's pixel size.
    ''' </summary>
    Property ImageScale As Decimal = 1.0
    ''' <summary>
    ''' These callbacks stay Nothing until the host assigns them.
    ''' </summary>
    Property TrafficLightBGColour As TrafficLightBGColourDelegate
    Property TrafficLightFGColour As TrafficLightFGColourDelegate
    Property TrafficLightList As TrafficLightListDelegate
    Property ShowHourGlass As ShowHourGlassDelegate
    Property HideHourGlass As HideHourGlassDelegate
End Module
