' Screen hooks for the conveyor-mode details screen, all working on controls in the shared
' Configuration's Fields. After a save, the web service cache is expired, and only a critical
' error from that fails the step. When either the stocktake re-sort location or the dispatch pick
' location changes, its name is stored and the conveyor-output filters are pointed at the current
' conveyor mode and that location. Both hooks write the same two filter combos, so the last change
' wins. PostInitialise sets the same filters at load time and picks stocktake first, then
' dispatch, else clears them.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Delegates
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Config_ConveyorMode.Details

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "SCREEN Events"
        Friend Function Main_PostSave(ByVal sender As Object, ByVal e As EventArgs, ByVal isTabSuccess As Boolean) As ICustomMethodResult
            ' Runs after every save regardless of isTabSuccess. A non-critical error from the
            ' cache expiry falls through to success.
            Dim expiredResult = WebServiceHelper.ExpireAllCache()
            If expiredResult.IsCriticalError Then
                Return New CustomMethodError(expiredResult)
            End If

            Return New CustomMethodSuccess()
        End Function

#End Region

#Region "COMBOBOX Events"

        Friend Function StocktakeReSortStocktakeStockLocationIDComboBox_SelectedValueChanged(ByVal sender As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox, ByVal e As Object) As GALROREN.Common.Structures.ICustomMethodResult

            With _cfg.Fields
                If .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue IsNot Nothing Then
                    ' The name comes from the selected data row's column, not the display text,
                    ' and is kept in a field so later code can use it without re-reading the
                    ' combo.
                    .StocktakeReSortStockCageStockLocationName = .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedDataRow.Field(Of String)(ConveyorOutput_StockCageStockLocationName.Fields.STOCKCAGESTOCKLOCATIONNAME)

                    .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = .ConveyorModeIDComboBox.SelectedValue
                    ' The location id is read from the row's STOCKCAGESTOCKLOCATIONID column as a
                    ' nullable Integer. The dispatch handler below uses SelectedValue instead.
                    .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedDataRow.Field(Of Integer?)(ConveyorOutput_StockCageStockLocationName.Fields.STOCKCAGESTOCKLOCATIONID)
                Else
                    .StocktakeReSortStockCageStockLocationName = Nothing
                    ' Clearing the selection resets both filters, so the output list stops being
                    ' narrowed by conveyor mode as well as by location.
                    .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = CType(Nothing, Integer?)
                    .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = CType(Nothing, Integer?)
                End If
            End With

            Return New CustomMethodSuccess()
        End Function

        Friend Function DispatchPickStockCageStockLocationIDComboBox_SelectedValueChanged(ByVal sender As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox, ByVal e As Object) As GALROREN.Common.Structures.ICustomMethodResult

            With _cfg.Fields
                If .DispatchPickStockCageStockLocationIDComboBox.SelectedValue IsNot Nothing Then
                    .DispatchPickStockCageStockLocationName = .DispatchPickStockCageStockLocationIDComboBox.SelectedDataRow.Field(Of String)(ConveyorOutput_StockCageStockLocationName.Fields.STOCKCAGESTOCKLOCATIONNAME)

                    .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = .ConveyorModeIDComboBox.SelectedValue
                    ' The combo's own SelectedValue is taken as the location id here, so this
                    ' combo's value member must be that id for the filter to match.
                    .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = .DispatchPickStockCageStockLocationIDComboBox.SelectedValue
                Else
                    .DispatchPickStockCageStockLocationName = Nothing
                    .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = CType(Nothing, Integer?)
                    .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = CType(Nothing, Integer?)
                End If
            End With

            Return New CustomMethodSuccess()
        End Function

#End Region

#Region "INITIALISE Events"

        Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' Stocktake is checked first. If both combos hold a value on load, the filters
                ' follow the stocktake location, and the dispatch location is ignored until its
                ' combo changes.
                If .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue IsNot Nothing Then
                    .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = .ConveyorModeIDComboBox.SelectedValue
                    .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedDataRow.Field(Of Integer?)(ConveyorOutput_StockCageStockLocationName.Fields.STOCKCAGESTOCKLOCATIONID)
                ' Unlike the change handlers, initialisation only sets the filters and leaves the
                ' stored location names untouched.
                ElseIf .DispatchPickStockCageStockLocationIDComboBox.SelectedValue IsNot Nothing Then
                    .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = .ConveyorModeIDComboBox.SelectedValue
                    .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = .DispatchPickStockCageStockLocationIDComboBox.SelectedValue
                Else
                    .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = CType(Nothing, Integer?)
                    .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = CType(Nothing, Integer?)
                End If
            End With

            Return New CustomMethodSuccess()
        End Function

#End Region

    End Class

End Namespace
