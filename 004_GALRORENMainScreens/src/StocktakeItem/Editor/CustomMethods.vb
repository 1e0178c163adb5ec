' Holds the editor's screen-specific hooks: post-save handling, the lookup that runs when the
' location name is validated, and a totals recalculation when the screen closes. Each hook returns
' an ICustomMethodResult, which BusinessLogic inspects for errors and messages to show.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Silos

Namespace StocktakeItem.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult
        Dim fields = _cfg.Fields
        ' A failed save reloads the screen so the fields return to stored data. The result is
        ' success either way.
        If Not isTabSuccess Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
        End If
        Return New CustomMethodSuccess
    End Function

    Friend Function StockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
        Dim fields = _cfg.Fields
        If fields.StockLocationNameTextBox.Value IsNot Nothing Then
            ' The search uses the parent handling unit name, the entered name and the stocktake
            ' location ID. An error result, or more than one row, comes back as an error for the
            ' caller to raise.
            Dim result = APSV.DataLayer.StockLocation_StockTakeSearch.Get(fields.ParentHandlingUnitStockLocationNameTextBox.Value, fields.StockLocationNameTextBox.Value, fields.StocktakeStockLocationID)
            If Not result.Success Then Return New CustomMethodError(result)
            If Not result.IsEmpty AndAlso Not result.IsSingleRow Then Return New CustomMethodSingleRowDataError(result)
            If Not result.IsEmpty Then
                fields.StocktakeItemStatusID = result.Data.Rows(0).Field(Of Integer?)(StockLocation_StockTakeSearch.Fields.STOCKTAKEITEMSTATUSID)
                fields.StocktakeItemStatusNameTextBox.Value = result.Data.Rows(0).Field(Of String)(StockLocation_StockTakeSearch.Fields.STOCKTAKEITEMSTATUSNAME)
                fields.TrafficLightID = result.Data.Rows(0).Field(Of Integer?)(StockLocation_StockTakeSearch.Fields.TRAFFICLIGHTID)
                fields.IsHandlingUnit = result.Data.Rows(0).Field(Of Boolean)(StockLocation_StockTakeSearch.Fields.ISHANDLINGUNIT)
                ' A handling unit becomes the parent for the next entry: its name goes into the
                ' spawn parameters and the parent box is cleared. With status 5 the screen reloads
                ' and the method returns early, skipping ApplyTrafficLight and RefreshState.
                If fields.IsHandlingUnit Then
                    _cfg.SpawnParameters.ParentHandlingUnitStockLocationName = fields.StockLocationNameTextBox.Value
                    fields.ParentHandlingUnitStockLocationNameTextBox.Value = Nothing
                    If fields.StocktakeItemStatusID = 5 Then       'Our work here is done.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                        Return New CustomMethodSuccess
                    End If
                End If
            Else
                ' With no match, fixed values mark the entry as unrecognised. Because a status ID
                ' is now set, RefreshState below makes the name box read-only.
                fields.StocktakeItemStatusID = 4
                fields.StocktakeItemStatusNameTextBox.Value = "Unrecognised"
                fields.TrafficLightID = 8
            End If
        End If

        ' This is also reached with an empty name, in which case no lookup runs and colours and
        ' state are refreshed from the current fields.
        _cfg.BusinessLogic.ApplyTrafficLight()
        _cfg.BusinessLogic.RefreshState()
        Return New CustomMethodSuccess
    End Function

    Friend Function ScreenClosed() As ICustomMethodResult
        Dim fields = _cfg.Fields
        ' Without a stocktake ID there is nothing to total, so a cancel result is returned.
        ' Otherwise Stocktake_CalcTotals runs, and a failure comes back as an error.
        If fields.StocktakeID Is Nothing Then
            Return New CustomMethodCancel
        End If
        Dim results = APSV.DataLayer.Stocktake_CalcTotals.Execute(fields.StocktakeID, False, Nothing)
        If Not results.Success Then Return New CustomMethodError(results)
        Return New CustomMethodSuccess
    End Function

End Class
End Namespace
