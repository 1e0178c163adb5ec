' Moves data between the screen's Fields and the data layer. RefreshControls clears all fields on
' the first load and then fills each value from one of two sources: SCREENDATA.CacheItem when
' StockLocationID is set, otherwise SpawnParameters or a fresh StockLocation_StockCage lookup by
' StockCageStockLocationID. Main_PreSave gates saving on an empty list of validation messages, and
' Main_Save sends the dispatch values to the data layer and stores the returned ID as
' StockLocationID. IsDirty is the flag Configuration.Refresh checks to decide whether to reload.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Namespace StockLocation_DispatchOrderProcessing.Editor
    Public Class DataBinder

        ''' <summary>
        ''' Gives access to Fields, SpawnParameters, IsInitialised and IsAbortAndClose on the owning
        ''' screen.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Forces Configuration.Refresh to reload controls while True; it is cleared at the end of
        ''' RefreshControls and after a successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)

            _cfg = configuration
            IsDirty = False

        End Sub

        Private Sub LoadScreenData()

        End Sub

        Public Sub RefreshControls()

            Dim _f = _cfg.Fields
            ' Suppressed so the TextChanged handlers wired in Controller do not react to values
            ' set in code; both exit paths below turn events back on.
            WFSV.IsSuppressEvents = True

            ' First load only: every field is cleared so nothing carries over; the Suggested*
            ' values are set only here, not reloaded below.
            If Not _cfg.IsInitialised Then

                _f.DispatchOrderID = Nothing
                _f.StockCageStockLocationID = Nothing

                _f.StockLocationID = Nothing

                _f.SuggestedDispatchPalletStockLocationID = Nothing
                _f.DispatchPalletStockLocationNameTextBox.Value = Nothing
                _f.SuggestedDispatchPalletStockLocationNameTextBox.Value = Nothing
                _f.SuggestedParentStockLocationFullNameTextBox.Value = Nothing

                _f.LocationID = Nothing
                _f.TrafficLightID = Nothing
                _f.HandlingUnitStockLocationNameTextBox.Value = Nothing
                _f.LayerCountTextBox.Value = Nothing
                _f.StockLocationNameTextBox.Value = Nothing
                _f.StockLocationStatusNameTextBox.Value = Nothing
                _f.StockLocationStockLocationNameTextBox.Value = Nothing
                ' CUSTOM REFRESH CONTROL CODE START
                ' CUSTOM REFRESH CONTROL CODE END
            End If

            LoadScreenData()

            ' After an abort, events are turned back on and no values are loaded.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If
            ' CUSTOM REFRESH CONTROL CODE START
            ' CUSTOM REFRESH CONTROL CODE END
            ' CUSTOM CONTROL UPDATE START
            ' CUSTOM CONTROL UPDATE END
            If _f.StockLocationID IsNot Nothing Then
                _f.DispatchOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.DISPATCHORDERID)
            End If
            If _f.StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
                _f.DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID
            End If

            ' StockCageStockLocationID must be resolved here, before the lookups below that depend
            ' on it.
            If _f.StockLocationID IsNot Nothing Then
                _f.StockCageStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.STOCKCAGESTOCKLOCATIONID)
            End If
            If _f.StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
                _f.StockCageStockLocationID = _cfg.SpawnParameters.StockCageStockLocationID
            End If

            If _f.StockLocationID IsNot Nothing Then
                _f.LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.LOCATIONID)
            End If
            ' Without a StockLocationID, each remaining value is fetched by its own
            ' StockLocation_StockCage.Get call, seven in all; e.g. with StockLocationID Nothing
            ' and StockCageStockLocationID 12, LocationID is read from Get(12). If both IDs are
            ' Nothing, these values keep whatever they held.
            If _f.StockLocationID Is Nothing AndAlso _f.StockCageStockLocationID IsNot Nothing Then
                _f.LocationID = APSV.DataLayer.StockLocation_StockCage.Get(_f.StockCageStockLocationID).GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.LOCATIONID)
            End If

            If _f.StockLocationID IsNot Nothing Then
                _f.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.TRAFFICLIGHTID)
            End If
            If _f.StockLocationID Is Nothing AndAlso _f.StockCageStockLocationID IsNot Nothing Then
                _f.TrafficLightID = APSV.DataLayer.StockLocation_StockCage.Get(_f.StockCageStockLocationID).GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.TRAFFICLIGHTID)
            End If

            If _f.StockLocationID IsNot Nothing Then
                _f.HandlingUnitStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.HANDLINGUNITSTOCKLOCATIONNAME)
            End If
            If _f.StockLocationID Is Nothing AndAlso _f.StockCageStockLocationID IsNot Nothing Then
                _f.HandlingUnitStockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(_f.StockCageStockLocationID).GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.HANDLINGUNITSTOCKLOCATIONNAME)
            End If

            If _f.StockLocationID IsNot Nothing Then
                _f.LayerCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.LAYERCOUNT)
            End If
            If _f.StockLocationID Is Nothing AndAlso _f.StockCageStockLocationID IsNot Nothing Then
                _f.LayerCountTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(_f.StockCageStockLocationID).GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.LAYERCOUNT)
            End If

            If _f.StockLocationID IsNot Nothing Then
                _f.StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONNAME)
            End If
            If _f.StockLocationID Is Nothing AndAlso _f.StockCageStockLocationID IsNot Nothing Then
                _f.StockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(_f.StockCageStockLocationID).GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONNAME)
            End If

            If _f.StockLocationID IsNot Nothing Then
                _f.StockLocationStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONSTATUSNAME)
            End If
            If _f.StockLocationID Is Nothing AndAlso _f.StockCageStockLocationID IsNot Nothing Then
                _f.StockLocationStatusNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(_f.StockCageStockLocationID).GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONSTATUSNAME)
            End If

            If _f.StockLocationID IsNot Nothing Then
                _f.StockLocationStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONSTOCKLOCATIONNAME)
            End If
            If _f.StockLocationID Is Nothing AndAlso _f.StockCageStockLocationID IsNot Nothing Then
                _f.StockLocationStockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(_f.StockCageStockLocationID).GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONSTOCKLOCATIONNAME)
            End If

            ' Events are re-enabled before IsDirty is cleared, so the reloaded values count as
            ' clean.
            WFSV.IsSuppressEvents = False
            ' CUSTOM REFRESH CONTROL CODE START
            ' CUSTOM REFRESH CONTROL CODE END
            IsDirty = False

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Returns True when no messages were collected; any messages would be shown one per line
        ''' in a single OK box.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

            End With

            Dim validationMessages As New List(Of String)

            If validationMessages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages))
            End If

            Return validationMessages.Count = 0

        End Function

        ''' <summary>
        ''' Sends DispatchOrderID, the dispatch pallet name as a String, LocationID and
        ''' StockCageStockLocationID; on success the ReturnValue becomes StockLocationID, so later
        ''' refreshes read from SCREENDATA.CacheItem.
        ''' </summary>
        Public Function Main_Save() As Boolean

            Dim _f = _cfg.Fields

            Dim res = APSV.DataLayer.SalesOrderLine_DispatchPalletStockLocationID.Execute(_f.DispatchOrderID, CStr(_f.DispatchPalletStockLocationNameTextBox.Value), _f.LocationID, _f.StockCageStockLocationID)
            If res.Success Then
                _f.StockLocationID = res.ReturnValue
                IsDirty = False
            Else
                ' Only non-validation failures are logged, but the user message is shown in both
                ' cases.
                If res.IsNotValidation Then MainForm.LogScreenProcResultError(res)
                MessageBoxHelper.ShowOK(res.UserErrorMessage())
            End If
            ' Copied whether or not the save succeeded, so the screen sees the row-version result
            ' of the last attempt.
            _cfg.HasRowVersionValidation = res.HasRowVersionValidation
            Return res.Success
        End Function
    End Class
End Namespace
