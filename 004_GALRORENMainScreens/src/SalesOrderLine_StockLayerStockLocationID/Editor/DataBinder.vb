' Drives an editor that loads one sales order line row, shows its columns in the configuration's
' fields and text boxes, checks the layer count, and saves the stock cage and stock layer names
' through a data-layer call. Shared state lives in _cfg.Fields and SCREENDATA.CacheItem.
' LoadScreenData fills the cache item and RefreshControls reads it, so the load must happen before
' any column is copied. Main_Save does not call Main_PreSave, so a caller that wants the
' layer-count check must run it first. IsDirty is cleared after a completed refresh and after a
' successful save.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_StockLayerStockLocationID.Editor

    ''' <summary>
    ''' Its only state of its own is the configuration reference and IsDirty. Screen values are read
    ''' from and written to _cfg.Fields, and loaded data is kept in SCREENDATA.CacheItem.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Set once in the constructor. The binder reaches field values, spawn parameters, custom
        ''' methods and flags through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared in the constructor, at the end of RefreshControls and after a successful save.
        ''' No code in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Stores the configuration and starts clean. The property initialiser already gives False,
        ''' so the assignment here restates it.
        ''' </summary>
        Public Sub New(ByVal configuration As Global.GALROREN.Main.Screens.SalesOrderLine_StockLayerStockLocationID.Editor.Configuration)

            _cfg = configuration
            IsDirty = False

        End Sub

        ''' <summary>
        ''' Fetches the editor row for the current SalesOrderLineID and stores it for
        ''' RefreshControls to read. With no ID, the cache item becomes Nothing, which is why every
        ''' reader in RefreshControls is guarded by HasValue.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields
                If .SalesOrderLineID.HasValue Then
                    Dim cacheItem As Common.DAL.Framework.CacheItem = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing)
                    ' A failed fetch raises ScreenDataException before the cache is assigned, so
                    ' SCREENDATA keeps whatever it held from an earlier load.
                    If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
                    ' A successful fetch that returns zero rows or more than one is also rejected.
                    ' The second constructor argument is True only for this row-count case, which
                    ' tells it apart from the failure above.
                    If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, True, False)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' A new, unsaved line has nothing to load, so the previous cache item is
                    ' dropped rather than left to be read.
                    SCREENDATA.CacheItem = Nothing
                End If
            End With

        End Sub

        ''' <summary>
        ''' On the first call it resets the fields and takes the line ID from the spawn parameters,
        ''' then loads the row and copies its columns into fields and text boxes. Later calls skip
        ''' the reset and reload from the current SalesOrderLineID, such as the ID written back by
        ''' Main_Save.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Raised while fields are written. It is lowered again before the rethrow in the
                ' catch, before the abort exit and at the end, so a failed or aborted load does
                ' not leave it raised.
                WFSV.IsSuppressEvents = True

                ' Runs only while the configuration is not initialised. This class never sets
                ' IsInitialised, so the reset repeats on each call until something else marks it.
                If Not _cfg.IsInitialised Then

                    ' Clears values that later come from spawn parameters or the loaded row, so a
                    ' new line starts from Nothing or False rather than from stale data.
                    .ReverseRepairParentAssetInstanceID = Nothing
                    .SalesOrderLineID = Nothing
                    .IsAssetServiceItem = False

                    .IsCloseOnSave = False
                    .ScreenDispatchOrderID = Nothing
                    .StockCageStockLocationName_IsInternal = False
                    .SuggestedStockCageStockLocationID = Nothing
                    .AssetSerialNoTextBox.Value = Nothing
                    .LayerCountTextBox.Value = Nothing
                    .StockCageStockLocationNameTextBox.Value = Nothing
                    .StockLayerStockLocationNameTextBox.Value = Nothing
                    .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                    .SuggestedStockCageStockLocationNameTextBox.Value = Nothing

                    ' These fields are filled only from the loaded row, so for a new line they
                    ' stay at these reset values.
                    .AssetID = Nothing
                    .AssetInstanceID = Nothing
                    .DeliveryPalletStockLocationID = Nothing
                    .DeliveryPalletStockLocationName = Nothing
                    .DispatchOrderID = Nothing
                    .HasCheckInPhoto = False
                    .HasDispatchOrderID = False
                    .IsConveyor = False
                    .IsDispatchLayer = False
                    .IsGasRegulator = False
                    .IsReverseRepairChildAssetReq = False
                    .LocationID = Nothing
                    .NoOfCaps = Nothing
                    .TrafficLightID = Nothing
                    .WorkflowTypeTrafficLightID = Nothing
                    .AssetModelNameTextBox.Value = Nothing
                    .AssetStatusNameTextBox.Value = Nothing
                    .AssetTypeNameTextBox.Value = Nothing
                    .CompositeOwnerClientNameTextBox.Value = Nothing
                    .ConsignmentClientNameTextBox.Value = Nothing
                    .CriticalFailureCategoryNameTextBox.Value = Nothing
                    .ModelGroupNameTextBox.Value = Nothing
                    .ParentStockLocationFullNameTextBox.Value = Nothing
                    .ReturnReasonNameTextBox.Value = Nothing
                    .ServiceContractFullNameTextBox.Value = Nothing
                    .StockLocationFullNameTextBox.Value = Nothing
                    .WorkFlowTypeNameTextBox.Value = Nothing

                    ' Set last in the reset, so the ID cleared above is replaced by the one the
                    ' screen was opened with. If it has no value, the screen works on a new line.
                    .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
                End If

                ' The catch only lowers the event flag and rethrows, so a ScreenDataException from
                ' the load reaches the caller unchanged.
                Try
                    LoadScreenData()
                Catch
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try

                ' Checked after the load. On abort nothing is copied and IsDirty is left as it
                ' was.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Unlike the flags below, this value is re-read from the row on each refresh of an
                ' existing line that gets this far. For a new line it comes from the spawn
                ' parameters only on the first run; otherwise it keeps its current value.
                If .SalesOrderLineID.HasValue Then .ReverseRepairParentAssetInstanceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.REVERSEREPAIRPARENTASSETINSTANCEID, True)
                If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .ReverseRepairParentAssetInstanceID = _cfg.SpawnParameters.ReverseRepairParentAssetInstanceID
                ' Each pair of lines from here to the cage flag covers the two first-run cases. An
                ' existing line gets fixed defaults and a new line takes spawn parameters. After
                ' initialisation neither line runs, so the values set on the first run persist.
                If .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .IsAssetServiceItem = False
                If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .IsAssetServiceItem = _cfg.SpawnParameters.IsAssetServiceItem
                If .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .IsCloseOnSave = False
                If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .IsCloseOnSave = _cfg.SpawnParameters.IsCloseOnSave
                ' Both cases give False, so after the first run this flag is False whether or not
                ' the line exists.
                If .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .StockCageStockLocationName_IsInternal = False
                If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .StockCageStockLocationName_IsInternal = False
                ' Of the boxes cleared in the first reset group, only the serial number is filled
                ' from the row. The layer count, cage, layer and suggested-location boxes keep
                ' their reset or current values.
                If .SalesOrderLineID.HasValue Then .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSERIALNO, True)
                ' For a new line with a cage name already entered, the cage box's validated
                ' handler is rerun and any message it returns is shown. The first-run reset clears
                ' this box, so this block can only run on a later refresh of an unsaved line.
                If Not .SalesOrderLineID.HasValue AndAlso .StockCageStockLocationNameTextBox.Value IsNot Nothing Then
                    ' The result is stored on _cfg.CustomMethodResult, where it remains after the
                    ' refresh ends.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StockCageStockLocationNameTextBox_Validated(.StockCageStockLocationNameTextBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

                ' From here, each field is copied from the cached row when an ID is present.
                ' GetSingleValue takes the field constant and True, with a type argument matching
                ' the field: Integer? for IDs, Boolean for flags and String for names. For a new
                ' line these fields keep their reset values.
                If .SalesOrderLineID.HasValue Then .AssetID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETID, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .AssetID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETID, True)
                If .SalesOrderLineID.HasValue Then .AssetInstanceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETINSTANCEID, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .AssetInstanceID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETINSTANCEID, True)
                If .SalesOrderLineID.HasValue Then .DeliveryPalletStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .DeliveryPalletStockLocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)
                If .SalesOrderLineID.HasValue Then .DeliveryPalletStockLocationName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .DeliveryPalletStockLocationName = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, True)
                If .SalesOrderLineID.HasValue Then .DispatchOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DISPATCHORDERID, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .DispatchOrderID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DISPATCHORDERID, True)
                If .SalesOrderLineID.HasValue Then .HasCheckInPhoto = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.HASCHECKINPHOTO, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .HasCheckInPhoto = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.HASCHECKINPHOTO, True)
                If .SalesOrderLineID.HasValue Then .HasDispatchOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.HASDISPATCHORDERID, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .HasDispatchOrderID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.HASDISPATCHORDERID, True)
                If .SalesOrderLineID.HasValue Then .IsConveyor = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCONVEYOR, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .IsConveyor = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCONVEYOR, True)
                If .SalesOrderLineID.HasValue Then .IsDispatchLayer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISDISPATCHLAYER, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .IsDispatchLayer = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISDISPATCHLAYER, True)
                If .SalesOrderLineID.HasValue Then .IsGasRegulator = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISGASREGULATOR, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .IsGasRegulator = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISGASREGULATOR, True)
                If .SalesOrderLineID.HasValue Then .IsReverseRepairChildAssetReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRCHILDASSETREQ, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .IsReverseRepairChildAssetReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRCHILDASSETREQ, True)
                If .SalesOrderLineID.HasValue Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.LOCATIONID, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .LocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.LOCATIONID, True)
                ' NoOfCaps is passed to the save call, so for an existing line the value saved is
                ' the one read here.
                If .SalesOrderLineID.HasValue Then .NoOfCaps = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .NoOfCaps = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True)
                If .SalesOrderLineID.HasValue Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.TRAFFICLIGHTID, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .TrafficLightID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.TRAFFICLIGHTID, True)
                If .SalesOrderLineID.HasValue Then .WorkflowTypeTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPETRAFFICLIGHTID, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .WorkflowTypeTrafficLightID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPETRAFFICLIGHTID, True)
                If .SalesOrderLineID.HasValue Then .AssetModelNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETMODELNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .AssetModelNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETMODELNAME, True)
                If .SalesOrderLineID.HasValue Then .AssetStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSTATUSNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .AssetStatusNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSTATUSNAME, True)
                If .SalesOrderLineID.HasValue Then .AssetTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETTYPENAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .AssetTypeNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETTYPENAME, True)
                If .SalesOrderLineID.HasValue Then .CompositeOwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.COMPOSITEOWNERCLIENTNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .CompositeOwnerClientNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.COMPOSITEOWNERCLIENTNAME, True)
                If .SalesOrderLineID.HasValue Then .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CONSIGNMENTCLIENTNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .ConsignmentClientNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CONSIGNMENTCLIENTNAME, True)
                If .SalesOrderLineID.HasValue Then .CriticalFailureCategoryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CRITICALFAILURECATEGORYNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .CriticalFailureCategoryNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CRITICALFAILURECATEGORYNAME, True)
                If .SalesOrderLineID.HasValue Then .ModelGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.MODELGROUPNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .ModelGroupNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.MODELGROUPNAME, True)
                If .SalesOrderLineID.HasValue Then .ParentStockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.PARENTSTOCKLOCATIONFULLNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .ParentStockLocationFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.PARENTSTOCKLOCATIONFULLNAME, True)
                If .SalesOrderLineID.HasValue Then .ReturnReasonNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.RETURNREASONNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .ReturnReasonNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.RETURNREASONNAME, True)
                If .SalesOrderLineID.HasValue Then .ServiceContractFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.SERVICECONTRACTFULLNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .ServiceContractFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.SERVICECONTRACTFULLNAME, True)
                If .SalesOrderLineID.HasValue Then .StockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.STOCKLOCATIONFULLNAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .StockLocationFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.STOCKLOCATIONFULLNAME, True)
                If .SalesOrderLineID.HasValue Then .WorkFlowTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPENAME, True)
                If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then .WorkFlowTypeNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPENAME, True)

                ' Values just loaded match the stored row, so the screen counts as unchanged.
                WFSV.IsSuppressEvents = False
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Collects validation messages, shows them together in one message box, and returns True
        ''' only when none were collected. An empty layer-count box passes, so the check only bounds
        ''' a value that was entered.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim lstMessages As New List(Of String)
                ' Example: with MinValue 1 and a value of 0, the message reads "* No of Layers is
                ' less than the minimum value (1)" and the function returns False. A value of 1,
                ' or Nothing, adds no message.
                If .LayerCountTextBox.Value IsNot Nothing AndAlso .LayerCountTextBox.Value < .LayerCountTextBox.MinValue Then lstMessages.Add($"* No of Layers is less than the minimum value ({ .LayerCountTextBox.MinValue})")
                ' Messages are joined with line breaks, one per line, so any checks added to the
                ' list appear together in the same box.
                If lstMessages.Count > 0 Then Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, lstMessages), False)

                Return (lstMessages.Count = 0)
            End With

        End Function

        ''' <summary>
        ''' Sends the line ID, the cage and layer names, NoOfCaps and ScreenDispatchOrderID to the
        ''' data layer and returns whether the call succeeded. On success the line ID and dirty flag
        ''' are updated; on failure the user sees the error.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' Arguments are positional, and the unused slots are passed as Nothing, so
                ' changing a parameter means counting positions against the Execute signature. The
                ' text box values are cast to String, so an empty box is passed as Nothing.
                Dim result As Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationID.Execute(.SalesOrderLineID, CType(.StockCageStockLocationNameTextBox.Value, String), CType(.StockLayerStockLocationNameTextBox.Value, String), .NoOfCaps, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, .ScreenDispatchOrderID, Nothing)
                If result.Success Then
                    ' The returned value becomes the line ID, so a new line saved here becomes an
                    ' existing one, and the next RefreshControls loads it from the data layer.
                    .SalesOrderLineID = result.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged with the method
                    ' name. Validation failures are only shown to the user below.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\DataBinder.vb", NameOf(Main_Save))
                    ' The user sees the error text for both kinds of failure.
                    Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied whether or not the save succeeded, so the configuration reflects the
                ' row-version state of the latest attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                ' On failure IsDirty is not touched, so the edits still count as unsaved.
                Return result.Success

            End With

        End Function

    End Class

End Namespace
