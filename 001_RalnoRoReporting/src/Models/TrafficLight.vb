' Associates a numeric identifier with a foreground and a background colour.
Imports System.Drawing

Namespace Models

    Public Class TrafficLight
        Public Property TrafficLightID As Int32
        Public Property ForeColour As Color
        Public Property BackColour As Color
    End Class
End Namespace
