' Custom methods for a stocktake asset details screen, sharing state through the configuration
' passed to the constructor. PostRefresh turns the location ref typed into the filter text box
' into a stocktake stock location ID. It looks the ref up as a dispatch pallet or as a stock cage,
' depending on a flag. After navigation from the stock cage complete button, the second method
' recalculates stocktake totals, reopens the stocktake details screen on its asset tab and closes
' this screen.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Structures.Interfaces
Imports RalnoRo.WinForms.Interfaces

Namespace StocktakeAsset.Details


    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Source of the fields, flags, business logic and content-visibility state used by both
        ''' methods. It is assigned once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' <para><b>Do not create instances of this Class's Sub-classes in your constructor!!</b></para>
        ''' <para>See GALROREN.Main.Startup.ModuleEvents for information on how to initialise Custom Methods.</para>
        ''' </summary>
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostRefresh() As ICustomMethodResult

            With _cfg.Fields

                ' Cleared first so that an empty filter, or a ref with no match, leaves the ID as
                ' Nothing when the business logic handler runs below.
                .StocktakeStockLocationID = Nothing

                If .StocktakeStockLocationNameFilterTextBox.Value IsNot Nothing Then
                    ' The flag picks which data layer lookup interprets the ref. Both branches
                    ' keep the same success, match and no-match handling.
                    If .IsDispatchPalletAssetWithReSort Then
                        Dim dispatchPalletList = APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.Get(CStr(.StocktakeStockLocationNameFilterTextBox.Value), .StocktakeID)
                        If Not dispatchPalletList.Success Then
                            ' A failed lookup returns straight away, so the text-changed handler
                            ' below is not called and the ID stays Nothing.
                            Return New CustomMethodError(dispatchPalletList)
                        End If

                        If Not dispatchPalletList.IsEmpty Then
                            ' Only the first returned row is used, and any further rows are
                            ' ignored.
                            .StocktakeStockLocationID = dispatchPalletList.Data.Rows(0).Field(Of Integer?)(Silos.StocktakeStockLocation_StockCageList.Fields.STOCKTAKESTOCKLOCATIONID)
                        Else

                            MessageBoxHelper.ShowOK(String.Format("'{0} is not a valid Dispatch Pallet Ref for this Stocktake", .StocktakeStockLocationNameFilterTextBox.Value), False)
                            .StocktakeStockLocationNameFilterTextBox.Value = Nothing
                            ' On an unknown ref, the filter is cleared and the content hidden
                            ' before the handler runs with a Nothing ID.
                            _cfg.IsContentShowing = False

                        End If

                    Else
                        ' Pull the Necessary Data from the Database.
                        Dim stockCageList = APSV.DataLayer.StocktakeStockLocation_StockCageList.Get(CStr(.StocktakeStockLocationNameFilterTextBox.Value), .StocktakeID)
                        If Not stockCageList.Success Then
                            Return New CustomMethodError(stockCageList)
                        End If

                        If Not stockCageList.IsEmpty Then
                            ' As in the pallet branch, the ID is taken from the first row only.
                            .StocktakeStockLocationID = stockCageList.Data.Rows(0).Field(Of Integer?)(Silos.StocktakeStockLocation_StockCageList.Fields.STOCKTAKESTOCKLOCATIONID)

                        Else

                            MessageBoxHelper.ShowOK(String.Format("'{0} is not a valid Stock Cage Ref for this Stocktake", .StocktakeStockLocationNameFilterTextBox.Value), False)
                            .StocktakeStockLocationNameFilterTextBox.Value = Nothing
                            _cfg.IsContentShowing = False
                        End If
                    End If

                End If
            End With
            ' Runs after every refresh that did not return an error, including when the filter is
            ' empty. This lets the dependent logic react to the newly resolved or cleared ID.
            _cfg.BusinessLogic.StocktakeStockLocationID_TextChanged(Nothing, Nothing)

            Return New CustomMethodSuccess

        End Function

        Friend Function EDITSTOCKTAKESTOCKLOCATION_STOCKCAGECOMPLETEBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As IFields) As ICustomMethodResult
            With _cfg

                ' Update the Totals
                Dim calcTotalsResult = APSV.DataLayer.Stocktake_CalcTotals.Execute(.Fields.StocktakeID, False, Nothing)

                If Not calcTotalsResult.Success Then
                    Return New CustomMethodError(calcTotalsResult)
                End If

                ' With no stocktake ID, the method returns a cancel result, so the stocktake
                ' screen is not opened and this screen stays open.
                If _cfg.Fields.StocktakeID Is Nothing Then Return New CustomMethodCancel

                ' Refresh the Stocktake Screen
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Stocktake.Details.Configuration), New GALROREN.Main.Screens.Stocktake.Details.SpawnParameters With {.StocktakeID = _cfg.Fields.StocktakeID, .IsStocktakeAssetTab = True}, False)

                ' Close this Screen
                MainForm.CloseScreen(_cfg)

            End With
            ' Reached only after the totals update succeeded and the screens were switched.
            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace
