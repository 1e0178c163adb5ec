' Turns traffic-light rows from the data layer into colours: one function builds a reporting model
' for every row returned, and two look up a single ID and return its background or foreground
' colour. Stored colour columns hold hex digits without a leading hash, so each read prefixes "#"
' before ColorTranslator.FromHtml parses it. Single-ID lookups that do not yield exactly one row
' fall back to fixed colours instead of throwing.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Models
Imports System
Imports System.Drawing
Namespace Global.GALROREN.Common.Helpers
    Public Module TrafficLightHelper

        Public Function ReportingTrafficLightList() As List(Of RalnoRo.Reporting.Models.TrafficLight)
            ' Called with Nothing rather than an ID, unlike the per-ID lookups below.
            Dim trafficLights = RENNONOR.DataLayer.TrafficLight.Get(Nothing)

            Dim retList = New List(Of RalnoRo.Reporting.Models.TrafficLight)()

            For Each dr As DataRow In trafficLights.Data.Rows
                ' Example: a BACKCOLORHEX value of "FF0000" becomes "#FF0000" and parses to red;
                ' one model is added per row, in row order.
                retList.Add(New RalnoRo.Reporting.Models.TrafficLight With {.TrafficLightID = dr.Field(Of Integer)(GALROREN.Common.DAL.Silos.TrafficLight.Fields.TRAFFICLIGHTID), .BackColour = Drawing.ColorTranslator.FromHtml($"#{dr.Field(Of String)(GALROREN.Common.DAL.Silos.TrafficLight.Fields.BACKCOLORHEX)}"), .ForeColour = Drawing.ColorTranslator.FromHtml($"#{dr.Field(Of String)(GALROREN.Common.DAL.Silos.TrafficLight.Fields.FORECOLORHEX)}")})
            Next

            Return retList
        End Function

        Public Function TrafficLightBGColour(ByVal trafficLightID As Integer) As System.Drawing.Color
            Dim tl = RENNONOR.DataLayer.TrafficLight.Get(trafficLightID)
            If Not GeneralHelpers.IsSingleRow(tl.Data) Then
                ' Zero or several matching rows both give light grey rather than an exception.
                Return Drawing.ColorTranslator.FromHtml("#ECECEC")
            Else
                Return Drawing.ColorTranslator.FromHtml($"#{tl.Data.Rows.Item(0).Field(Of String)(GALROREN.Common.DAL.Silos.TrafficLight.Fields.BACKCOLORHEX)}")
            End If
        End Function

        Public Function TrafficLightFGColour(ByVal trafficLightID As Integer) As Color
            Dim tl = RENNONOR.DataLayer.TrafficLight.Get(trafficLightID)
            If Not GeneralHelpers.IsSingleRow(tl.Data) Then
                ' A missing or ambiguous row gives black instead of reading a column.
                Return System.Drawing.Color.Black
            Else
                Return Drawing.ColorTranslator.FromHtml($"#{tl.Data.Rows.Item(0).Field(Of String)(GALROREN.Common.DAL.Silos.TrafficLight.Fields.FORECOLORHEX)}")
            End If
        End Function

    End Module
End Namespace
