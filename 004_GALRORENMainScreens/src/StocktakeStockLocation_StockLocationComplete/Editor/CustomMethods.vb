' Screen-specific hooks for completing a stock location stocktake. PostInitialise reads one row of
' item counts for the current StocktakeStockLocationID. It writes a line for each non-zero count
' into the warning text box and stores the pending totals on the shared Fields. Main_PreSave,
' called by the save sequence before the data save, reads those stored totals to build a Yes/No
' confirmation listing what will be marked as Missing. Both report failure through a custom-method
' result instead of throwing for data errors.
Namespace StocktakeStockLocation_StockLocationComplete.Editor

''' <summary>
''' Keeps the shared Configuration so both hooks read and write the same Fields that the editor's
''' BusinessLogic uses.
''' </summary>
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Construction & Destruction"


    Private ReadOnly _cfg As Configuration

#End Region


    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#Region "Custom Methods"


    ''' <summary>
    ''' Returns an error result when the lookup fails or yields more than one row. An empty result
    ''' is not an error: the warning text is set from the still-Nothing buffer and success is
    ''' returned.
    ''' </summary>
    Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult
        Dim returnValue As GALROREN.Common.Structures.ICustomMethodResult

        With _cfg.Fields

            Dim warningMessageBuffer As String = Nothing
            'Get only the single row
            Dim stocktakeItemCountCacheItem As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.Get(.StocktakeStockLocationID)
            ' The failed cache item is wrapped in the error result so its details reach the
            ' caller; no field is changed in this case.
            If Not stocktakeItemCountCacheItem.Success Then
                returnValue = New GALROREN.Common.Structures.CustomMethodError(stocktakeItemCountCacheItem, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StocktakeStockLocation_StockLocationComplete.Editor\CustomMethods.vb", "PostInitialise")
                Return returnValue
            End If

            If Not stocktakeItemCountCacheItem.IsEmpty Then
                ' More than one row is rejected because every count below is read from row 0 only.
                If Not stocktakeItemCountCacheItem.IsSingleRow Then
                    returnValue = New GALROREN.Common.Structures.CustomMethodSingleRowDataError(stocktakeItemCountCacheItem, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StocktakeStockLocation_StockLocationComplete.Editor\CustomMethods.vb", "PostInitialise")
                    Return returnValue
                End If

                ' Each count above zero appends one line made of a Chr(149) character, the number,
                ' a label and CRLF; zero or negative counts add nothing. Expected, unexpected and
                ' mixed-parent counts are only displayed, never stored on Fields. Field(Of
                ' Integer) throws if a count column holds a null.
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDHANDLINGUNITCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDHANDLINGUNITCOUNT)} Expected Handling Unit(s){vbCrLf}"
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDSTOCKCAGECOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDSTOCKCAGECOUNT)} Expected Stock Cage(s){vbCrLf}"
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDINDIFFERENTHUCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDINDIFFERENTHUCOUNT)} Stock Cage(s) with different Parent Handling Unit{vbCrLf}"
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDDELIVERYPALLETCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDDELIVERYPALLETCOUNT)} Expected Delivery Pallet(s){vbCrLf}"
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDDISPATCHPALLETCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDDISPATCHPALLETCOUNT)} Expected Dispatch Pallet(s){vbCrLf}"

                ' The four pending counts (handling units, stock cages, delivery pallets, dispatch
                ' pallets) are added to PendingCount rather than assigned, so it ends as its prior
                ' value plus their sum. Example: starting at 0 with 2 pending handling units, 3
                ' pending stock cages and no others, two lines are appended and PendingCount
                ' becomes 5.
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGHANDLINGUNITCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGHANDLINGUNITCOUNT)} Pending Handing Unit(s){vbCrLf}" : .PendingCount = .PendingCount + stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGHANDLINGUNITCOUNT)
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGSTOCKCAGECOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGSTOCKCAGECOUNT)} Pending Stock Cage(s){vbCrLf}" : .PendingCount = .PendingCount + stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGSTOCKCAGECOUNT)
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGDELIVERYPALLETCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGDELIVERYPALLETCOUNT)} Pending Delivery Pallet(s){vbCrLf}" : .PendingCount = .PendingCount + stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGDELIVERYPALLETCOUNT)
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGDISPATCHPALLETCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGDISPATCHPALLETCOUNT)} Pending Dispatch Pallet(s){vbCrLf}" : .PendingCount = .PendingCount + stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGDISPATCHPALLETCOUNT)
                ' This count is assigned to its own field instead of being added to PendingCount,
                ' so Main_PreSave can list it separately. When it is zero the field keeps its
                ' previous value.
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGINPENDINGHUCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGINPENDINGHUCOUNT)} Pending Stock Cage(s) within a Pending Handling Unit{vbCrLf}" : .PendingInPendingHUCount = stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGINPENDINGHUCOUNT)

                ' Unexpected items only add warning lines; Main_PreSave does not mention them.
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDHANDLINGUNITCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDHANDLINGUNITCOUNT)} Unexpected Handing Unit(s){vbCrLf}"
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDSTOCKCAGECOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDSTOCKCAGECOUNT)} Unexpected Stock Cage(s){vbCrLf}"
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDDELIVERYPALLETCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDDELIVERYPALLETCOUNT)} Unexpected Delivery Pallet(s){vbCrLf}"
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDDISPATCHPALLETCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.UNEXPECTEDDISPATCHPALLETCOUNT)} Unexpected Dispatch Pallet(s){vbCrLf}"

                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDINUNEXPECTEDHUCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.EXPECTEDINUNEXPECTEDHUCOUNT)} Expected Stock Cage(s) within an Unexpected Handling Unit{vbCrLf}"
                ' Like the pending-in-pending count, this is stored only when above zero and is
                ' listed on its own by Main_PreSave.
                If stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGINUNEXPECTEDHUCOUNT) > 0 Then warningMessageBuffer &= $"{Chr(149)} {stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGINUNEXPECTEDHUCOUNT)} Pending Stock Cage(s) within an Unexpected Handling Unit{vbCrLf}" : .PendingInUnexpectedHUCount = stocktakeItemCountCacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.StocktakeStockLocation_StocktakeItemCount.Fields.PENDINGINUNEXPECTEDHUCOUNT)
            End If

            ' Runs in both the empty and single-row cases. With no row, or with every count zero,
            ' the buffer is still Nothing and that is what the text box receives.
            .WarningMessageTextBox.Value = warningMessageBuffer
            returnValue = New GALROREN.Common.Structures.CustomMethodSuccess
        End With

        Return returnValue
    End Function

    ''' <summary>
    ''' Relies on the counts PostInitialise stored on Fields; if it has not run, the prompt uses
    ''' whatever those fields already hold. MainSaveButton_Click writes data only if the returned
    ''' result reports Success.
    ''' </summary>
    Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
        Dim returnValue As GALROREN.Common.Structures.ICustomMethodResult

        With _cfg.Fields

            ' Example: PendingCount 5, PendingInPendingHUCount 0 and PendingInUnexpectedHUCount 1
            ' give this question followed by two lines: "* 5 Pending Items(s) will be marked as
            ' Missing" and "* 1 Pending Stock Cage(s) in Unexpected Handling Unit(s) will be
            ' marked as Missing".
            Dim promptMessage As String = "Are you sure you want to complete the stocktake for this Warehouse Stock Location?"
            If .PendingCount > 0 Then promptMessage &= $"{vbCrLf}* {.PendingCount} Pending Items(s) will be marked as Missing"
            If .PendingInPendingHUCount > 0 Then promptMessage &= $"{vbCrLf}* {.PendingInPendingHUCount} Pending Stock Cage(s) in Pending Handling Unit(s) will be marked as Missing"
            If .PendingInUnexpectedHUCount > 0 Then promptMessage &= $"{vbCrLf}* {.PendingInUnexpectedHUCount} Pending Stock Cage(s) in Unexpected Handling Unit(s) will be marked as Missing"
            ' Only an explicit No produces the cancel result; every other answer from ShowYesNo
            ' yields success.
            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(promptMessage, False) = DialogResult.No Then returnValue = New GALROREN.Common.Structures.CustomMethodCancel Else returnValue = New GALROREN.Common.Structures.CustomMethodSuccess

        End With

        Return returnValue
    End Function

#End Region


End Class

End Namespace
