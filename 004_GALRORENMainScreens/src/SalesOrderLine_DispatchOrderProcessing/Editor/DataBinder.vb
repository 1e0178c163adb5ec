' Loads the fields and read-only text boxes of a dispatch-order processing editor from a
' configuration object, and checks them before a save. RefreshControls is the main path: with
' events suppressed, it clears every field on first use, then fills each one either from the
' cached sales order line or from the spawn parameters. Some entered values are re-validated
' through custom methods, and any message is shown to the user. Main_PreSave is a separate gate
' that collects validation messages and reports whether saving may go ahead. Both methods read and
' write the same shared `_cfg.Fields`.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos

Namespace SalesOrderLine_DispatchOrderProcessing.Editor
Public Class DataBinder

    ''' <summary>
    ''' Holds all state this binder works on: the fields, the initialised and abort flags, the spawn
    ''' parameters, the custom methods and the last custom-method result.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Public Methods"

    ''' <summary>
    ''' Set to False by the constructor and at the end of every refresh that completes. The abort
    ''' path in RefreshControls leaves it unchanged.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        IsDirty = False

    End Sub

    Private Sub LoadScreenData()

    End Sub

    ''' <summary>
    ''' Order matters: suppress events, reset if uninitialised, load, check for abort, populate,
    ''' then re-enable events. While events are suppressed, the assignments below should not trigger
    ''' the handlers tied to these fields.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            WFSV.IsSuppressEvents = True

            ' On first use every field is blanked, including SalesOrderLineID. So every HasValue
            ' test further down is False in this pass, and only the spawn-parameter branches and
            ' the Nothing defaults apply.
            If Not _cfg.IsInitialised Then
                .AssetID = Nothing
                .DispatchOrderID = Nothing
                .HasCheckInPhoto = False
                .IsAssetDispatchOrderAvailableToProcess = False
                .IsGasRegulator = False
                .SalesOrderLineID = Nothing
                .StockCageStockLocationID = Nothing
                .TrafficLightID = Nothing
                .IsDispatchLayer = False
                .IsOverrideNoMoreDispatchOrderAsset = False

                .LocationID = Nothing
                .LocationName = Nothing
                .NewParentStockLocationName_IsInternal = False
                .ScreenDispatchOrderID = Nothing
                .ScreenStockCageStockLocationID = Nothing
                .SuggestedStockLocationID = Nothing
                .WorkflowTypeTrafficlightID = Nothing

                .AssetModelNameTextBox.Value = Nothing
                .AssetSerialNoTextBox.Value = Nothing
                .AssetStatusNameTextBox.Value = Nothing
                .AssetTypeNameTextBox.Value = Nothing
                .ConsignmentClientNameTextBox.Value = Nothing
                .CriticalFailureCategoryNameTextBox.Value = Nothing
                .DispatchOrderNoTextTextBox.Value = Nothing
                .ModelGroupNameTextBox.Value = Nothing
                .OwnerClientNameTextBox.Value = Nothing
                .ParentStockLocationFullNameTextBox.Value = Nothing
                .ReturnReasonNameTextBox.Value = Nothing
                .ServiceContractFullNameTextBox.Value = Nothing
                .StockLocationFullNameTextBox.Value = Nothing
                .CurrentStockCageStockLocationNameTextBox.Value = Nothing
                .LayerCountTextBox.Value = Nothing
                .NewLayerStockLocationNameTextBox.Value = Nothing
                .NewParentStockLocationNameTextBox.Value = Nothing
                .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                .SuggestedStockLocationNameTextBox.Value = Nothing
                .WorkflowTypeNameTextBox.Value = Nothing
            End If

            Call LoadScreenData()

            ' Events are re-enabled before leaving, so an abort does not leave the screen with
            ' events suppressed. IsDirty is not reset on this path.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' When a sales order line is loaded, each value is read from SCREENDATA.CacheItem by
            ' its SalesOrderLine field constant, typed to match the target field.
            If .SalesOrderLineID.HasValue Then .AssetID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETID, True)
            If .SalesOrderLineID.HasValue Then .DispatchOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.DISPATCHORDERID, True)
            If .SalesOrderLineID.HasValue Then .HasCheckInPhoto = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.HASCHECKINPHOTO, True)
            If .SalesOrderLineID.HasValue Then .IsAssetDispatchOrderAvailableToProcess = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ISASSETDISPATCHORDERAVAILABLETOPROCESS, True)
            If .SalesOrderLineID.HasValue Then .IsGasRegulator = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ISGASREGULATOR, True)
            If .SalesOrderLineID.HasValue Then .StockCageStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.STOCKCAGESTOCKLOCATIONID, True)
            If .SalesOrderLineID.HasValue Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.TRAFFICLIGHTID, True)
            ' Together with the next line, IsDispatchLayer ends up False whenever the editor is
            ' uninitialised, whether or not a line ID is present.
            If .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .IsDispatchLayer = False
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .IsDispatchLayer = False
            ' With no sales order line and on first use, location and screen IDs are taken from
            ' the spawn parameters. Later refreshes keep whatever these fields hold by then.
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .LocationID = _cfg.SpawnParameters.LocationID
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .LocationName = _cfg.SpawnParameters.LocationName
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .ScreenDispatchOrderID = _cfg.SpawnParameters.ScreenDispatchOrderID
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .ScreenStockCageStockLocationID = _cfg.SpawnParameters.ScreenStockCageStockLocationID
            If .SalesOrderLineID.HasValue Then .AssetModelNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETMODELNAME, True)
            If .SalesOrderLineID.HasValue Then .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETSERIALNO, True)
            ' Runs only when there is no line ID but a serial number has been entered. On the
            ' first pass the box was just cleared, so this applies only on later refreshes. The
            ' result overwrites `_cfg.CustomMethodResult`, and any message is shown in an OK box.
            If Not .SalesOrderLineID.HasValue AndAlso .AssetSerialNoTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(.AssetSerialNoTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
            If .SalesOrderLineID.HasValue Then .AssetStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETSTATUSNAME, True)
            If .SalesOrderLineID.HasValue Then .AssetTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETTYPENAME, True)
            If .SalesOrderLineID.HasValue Then .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.CONSIGNMENTCLIENTNAME, True)
            If .SalesOrderLineID.HasValue Then .CriticalFailureCategoryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.CRITICALFAILURECATEGORYNAME, True)
            If .SalesOrderLineID.HasValue Then .DispatchOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.DISPATCHORDERNOTEXT, True)
            If .SalesOrderLineID.HasValue Then .ModelGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.MODELGROUPNAME, True)
            If .SalesOrderLineID.HasValue Then .OwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.OWNERCLIENTNAME, True)
            If .SalesOrderLineID.HasValue Then .ParentStockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.PARENTSTOCKLOCATIONFULLNAME, True)
            If .SalesOrderLineID.HasValue Then .ReturnReasonNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.RETURNREASONNAME, True)
            If .SalesOrderLineID.HasValue Then .ServiceContractFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.SERVICECONTRACTFULLNAME, True)
            If .SalesOrderLineID.HasValue Then .StockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.STOCKLOCATIONFULLNAME, True)
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .CurrentStockCageStockLocationNameTextBox.Value = _cfg.SpawnParameters.CurrentStockCageStockLocationName
            ' Same pattern as the serial-number check: re-validates an entered new parent location
            ' when no line is loaded, and shows any returned message.
            If Not .SalesOrderLineID.HasValue AndAlso .NewParentStockLocationNameTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.NewParentStockLocationNameTextBox_Validated(.NewParentStockLocationNameTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If

            ' Events come back on and IsDirty is cleared, so values set during the refresh do not
            ' leave the editor marked dirty.
            WFSV.IsSuppressEvents = False
            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns True only when no messages were collected. Otherwise it shows every message, one per
    ''' line, in a single OK box and returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        Dim messages As New List(Of String)

        With _cfg.Fields

            ' An empty layer count passes. A value below the box's MinValue fails: with MinValue 1
            ' and value 0, the message reads "* No of Layers is less than the minimum value (1)"
            ' and the method returns False.
            If .LayerCountTextBox.Value IsNot Nothing AndAlso .LayerCountTextBox.Value < .LayerCountTextBox.MinValue Then
                messages.Add($"* No of Layers is less than the minimum value ({ .LayerCountTextBox.MinValue})")
            End If

            If messages.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, messages), False)

            Return (messages.Count = 0)

        End With

    End Function

#End Region

End Class
End Namespace
