' Supplies custom behaviour for the stocktake stock location list screen, all working through the
' configuration given to the constructor. PostRefresh copies the spawning screen's location and
' stocktake ids into the fields. Grid_GridSave saves an edited grid row through the data layer.
' The refresh button handler schedules an immediate database job and then refreshes the
' configuration.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Stocktake_StocktakeStockLocation.List
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

#Region "Setup Methods"

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "CustomMethods"

        ''' <summary>
        ''' Copies the ids only when the screen was spawned with a call value; otherwise the fields
        ''' keep their current values, and success is returned either way.
        ''' </summary>
        Friend Function PostRefresh() As ICustomMethodResult
            With _cfg.Fields
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .LocationID = _cfg.SpawnParameters.LocationID
                    .StocktakeID = _cfg.SpawnParameters.StocktakeID
                End If
            End With

            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Passes the filter combo box's selected stocktake, Nothing as the second argument and the
        ''' row's stock location name, and returns the data layer's result unchanged.
        ''' </summary>
        Friend Function Grid_GridSave(row As DataRow) As ProcResult

            With _cfg.Fields
                Return APSV.DataLayer.StocktakeStockLocation_StockCage.Save(.StocktakeIDFilterComboBox.SelectedValue, Nothing, row.Field(Of String)(Common.DAL.Silos.StockLocation_StockCageMixedAssetList.Fields.STOCKLOCATIONNAME))

            End With
        End Function

#End Region

#Region "Grid Actions"

        ''' <summary>
        ''' If the user answers No, the handler returns success without scheduling anything.
        ''' </summary>
        Friend Function RefreshStockLocation_StockCageMixedAssetButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                If MessageBoxHelper.ShowYesNo("Are you sure you want to Refresh Data?") = DialogResult.Yes Then
                    Dim Result As ProcResult = APSV.DataLayer.DBSchedule_Immediate.Execute(GALROREN.Common.DAL.Constants.Enums.DBScheduleJobDef.ExecProcStockLocationStockCageMixedAsset)
                    ' A failed schedule returns an error built from the result, so no confirmation
                    ' appears and the configuration is not refreshed.
                    If Not Result.Success Then
                        Return New CustomMethodError(Result)
                    End If
                    MessageBoxHelper.ShowOK("Data Refresh has been scheduled")
                    _cfg.Refresh()
                End If
            End With
            Return New CustomMethodSuccess()
        End Function

#End Region

    End Class

End Namespace
