' Handles the client invoice list's refresh button. After the user confirms, it queues three
' database schedule jobs in a fixed order, tells the user, and reloads the list through the shared
' configuration. If any job fails, it stops and returns that job's error.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports Newtonsoft.Json

Namespace ClientInvoice.List
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Configuration supplied at construction; the handler reloads the list through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Refresh Button
    ''' </summary>
    Friend Function ClientInvoice_RefreshButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

        Dim flds As Fields = _cfg.Fields

        If MessageBoxHelper.ShowYesNo("Are you sure you want to Generate General Invoicing Invoice(s)?") = DialogResult.Yes Then

            Dim result As ProcResult
            ' Jobs run one after another, so a failure here means the later jobs are never
            ' scheduled and the list is not refreshed.
            result = APSV.DataLayer.DBSchedule_Immediate.Execute(729)
            If Not result.Success Then Return New CustomMethodError(result)
            result = APSV.DataLayer.DBSchedule_Immediate.Execute(715)
            If Not result.Success Then Return New CustomMethodError(result)
            ' Only this job gets an argument, serialized as the JSON text {"isOvernight":true}.
            result = APSV.DataLayer.DBSchedule_Immediate.Execute(588, JsonConvert.SerializeObject(New With {.isOvernight = True}))
            If Not result.Success Then Return New CustomMethodError(result)

            MessageBoxHelper.ShowOK("Generate Client Invoices has been scheduled")

            ' Reached only after all three jobs report success.
            _cfg.Refresh()


        End If

        ' Also returned when the user answers No, since declining is not an error.
        Return New CustomMethodSuccess


    End Function


End Class
End Namespace
