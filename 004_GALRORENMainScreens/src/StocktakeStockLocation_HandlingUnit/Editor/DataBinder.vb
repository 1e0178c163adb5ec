' Loads the editor's controls and saves the result. RefreshControls runs with events suppressed.
' On first load it clears every field. It then takes type and location from the cached
' StocktakeStockLocation row when an ID is held, or from the handling-unit stock location in the
' spawn parameters when it is not. Finally it fills the stocktake combo from a list filtered by
' location and type. Main_Save passes the handling unit and the chosen stocktake to a data-layer
' procedure and keeps the returned ID. IsDirty is cleared after each full load and each successful
' save; Configuration.Refresh reads it to decide whether to reload.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Framework
Imports GALROREN.Common.Helpers

Namespace StocktakeStockLocation_HandlingUnit.Editor

Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    Private Sub LoadScreenData()
    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events stay suppressed for the whole load, so setting the combo value does not run
            ' its SelectedValueChanged handler; the Finally turns them back on on every return path.
            WFSV.IsSuppressEvents = True ' PREVENT EVENTS FROM FIRING
            Try

            ' DEFAULT INITIALISE CONTROL VALUES
            If Not _cfg.IsInitialised Then
                ' These resets run only before ShowScreen has finished, so later refreshes keep
                ' what the user entered.
                .StocktakeStockLocationID = Nothing
                .StocktakeTypeID = Nothing
                .HandlingUnitStockLocationID = Nothing
                .LocationID = Nothing
                .HandlingUnitStockLocationNameTextBox.Value = Nothing
                .StockCageCountTextBox.Value = Nothing
                .StocktakeIDComboBox.SelectedValue = Nothing
            End If

            ' =============================================================================================================

            'LOAD REFERENCE DATA INTO SCREENDATA

            LoadScreenData()

            ' IS DATA TO LOAD?
            If _cfg.IsAbortAndClose Then
                ' The Return still runs the Finally, so events are re-enabled, but it skips
                ' clearing IsDirty.
                Return
            End If

            ' =============================================================================================================

            ' LOAD BASETABLE INTO CONTROLS

            If .StocktakeStockLocationID.HasValue Then
                ' With an existing record ID, values come from SCREENDATA.CacheItem rather than
                ' from the spawn parameters.
                .StocktakeTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.STOCKTAKETYPEID, True)
            End If

            If Not .StocktakeStockLocationID.HasValue AndAlso Not _cfg.IsInitialised Then
                ' A new record defaults to the HandlingUnit stocktake type, and only on the first
                ' load.
                .StocktakeTypeID = Common.DAL.Constants.Enums.StocktakeType.HandlingUnit
            End If

            If Not .StocktakeStockLocationID.HasValue AndAlso Not _cfg.IsInitialised Then
                .HandlingUnitStockLocationID = _cfg.SpawnParameters.HandlingUnitStockLocationID
            End If

            ' =============================================================================================================

            ' LOAD CHILD VALUES

            If .StocktakeStockLocationID.HasValue Then
                .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.LOCATIONID, True)
            End If

            If Not .StocktakeStockLocationID.HasValue AndAlso .HandlingUnitStockLocationID.HasValue Then
                ' The same handling-unit stock location row is fetched again at each of the next
                ' two steps, once for the name and once for the cage count.
                .LocationID = APSV.DataLayer.StockLocation_HandlingUnit.Get(.HandlingUnitStockLocationID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.LOCATIONID, True)
            End If

            ' =============================================================================================================

            ' INITIALISE PARENT VALUES

            If Not .StocktakeStockLocationID.HasValue AndAlso .HandlingUnitStockLocationID.HasValue Then
                .HandlingUnitStockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_HandlingUnit.Get(.HandlingUnitStockLocationID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.STOCKLOCATIONNAME, True)
            End If

            ' =============================================================================================================

            ' INITIALISE FUNCTIONAL VALUES

            If Not .StocktakeStockLocationID.HasValue AndAlso .HandlingUnitStockLocationID.HasValue Then
                .StockCageCountTextBox.Value = APSV.DataLayer.StockLocation_HandlingUnit.Get(.HandlingUnitStockLocationID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.STOCKCAGECOUNT, True)
            End If

            ' =============================================================================================================

            ' LIMIT PARENT VALUES

            If .LocationID.HasValue And .StocktakeTypeID.HasValue Then
                .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                SCREENDATA.StocktakeIDComboBox_CACHEITEM = APSV.DataLayer.Stocktake_SimpleList.Get(.LocationID, .StocktakeTypeID)
                If Not SCREENDATA.StocktakeIDComboBox_CACHEITEM.Success Then
                    ' A failed list load throws ScreenDataException, which Configuration.Refresh
                    ' catches to abort and close; the Finally still restores events.
                    Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.StocktakeIDComboBox_CACHEITEM, False, False)
                End If
                .StocktakeIDComboBox.Initialize(SCREENDATA.StocktakeIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Stocktake_SimpleList.Fields.STOCKTAKEID, GALROREN.Common.DAL.Silos.Stocktake_SimpleList.Fields.STOCKTAKEFULLREF)
            Else
                .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If

            ' =============================================================================================================

            ' LOAD CHILD VALUES

            If .StocktakeStockLocationID.HasValue Then
                ' The selection is applied after Initialize so that the value exists in the
                ' combo's list.
                .StocktakeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation.Fields.STOCKTAKEID, True)
            End If

            ' =============================================================================================================

            Finally
                WFSV.IsSuppressEvents = False ' ALLOW EVENTS TO FIRE
            End Try
            ' Reached only when the load finishes without returning early or throwing.
            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Any collected messages are shown together in one box, one per line. Returns True only when
    ''' no message was collected.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        Dim ctls As Fields = _cfg.Fields
        Dim errorMessages As New List(Of String)

        If errorMessages.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages), False)
        End If
        Return errorMessages.Count = 0 ' Return True only if no error messages

    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields
            Dim result As GALROREN.Common.DAL.Framework.ProcResult

            ' Sends the handling unit from the spawn parameters and the combo's selected
            ' stocktake.
            result = APSV.DataLayer.StocktakeStockLocation_HandlingUnit.Execute(
                .HandlingUnitStockLocationID,
                .StocktakeIDComboBox.SelectedValue)

            If result.Success Then

                ' Keeping the returned ID means the next RefreshControls treats the screen as an
                ' existing record.
                .StocktakeStockLocationID = result.ReturnValue

                IsDirty = False

            Else
                ' Only non-validation failures are logged, but the user sees the error message for
                ' every failure.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' The row-version flag is copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            Return result.Success
        End With

    End Function

End Class

End Namespace
