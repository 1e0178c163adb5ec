' Binds a sales order line check-in editor's field set to its screen controls, and saves it back
' through one data-layer call. RefreshControls fills the fields held by the shared Configuration.
' When SalesOrderLineID has a value, each field is read from the cached screen row. Otherwise
' values come from the spawn parameters, from what the controls already hold, or from lookups
' keyed by other fields. Main_PreSave checks numeric minimums before Main_Save sends every field
' to the check-in procedure, whose returned ID switches later refreshes to the cached-row branch.
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_CheckIn.Editor
    Public Class DataBinder

#Region "Data Maintenance"

#End Region '###### REGION_AMENDMENT_HISTORY ##########

#Region "INITIALISATION ########################################################################################################"

#Region "DECLARATIONS ==========================================================================================================="

        ''' <summary>
        ''' Shared state for the editor: the Fields set bound to controls, plus the IsInitialised,
        ''' IsAbortAndClose, SpawnParameters, CustomMethods, CustomMethodResult and
        ''' HasRowVersionValidation members read or written below. It is read-only, so the binder
        ''' keeps working on the configuration it was constructed with.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared on construction, at the end of a refresh that runs to completion, and after a
        ''' successful save. An aborted refresh, a refresh that throws, or a failed save leaves it
        ''' as it was.
        ''' </summary>
        Public Property IsDirty As Boolean = False
        ''' <summary>
        ''' Only stores the configuration and clears the dirty flag; no control is filled until
        ''' RefreshControls is called.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            Me.IsDirty = False

        End Sub
#End Region 'DECLARATIONS

        Private Sub LoadScreenData()

        End Sub
#End Region '############## INITIALISATION 

#Region "MANDATORY (Control Values) ============================================================================================="

        ''' <summary>
        ''' Runs in a fixed order: reset while not initialised, abort check, then field-by-field
        ''' binding. Later steps read values set by earlier ones: the asset type comes before the
        ''' model list and the type-derived flags, and the sales order before the consignment
        ''' client. Each way out of the method lowers WFSV.IsSuppressEvents again, including the
        ''' early abort return and any exception, which is rethrown to the caller.
        ''' </summary>
        Public Sub RefreshControls() 'Sets any default values for a new instance and binds the values of the BO to the current screen

            With _cfg.Fields

                ' Raised before any control is touched, so every assignment below runs with the
                ' suppression flag set. The Catch at the end lowers it again before rethrowing, so
                ' a failed lookup cannot leave it raised.
                WFSV.IsSuppressEvents = True
                Try

                ' Runs only while IsInitialised is False. Every flag is set to False and every ID,
                ' text and selection to Nothing, including SalesOrderLineID, so binding starts
                ' from an empty state. Once initialised, this block is skipped and whatever the
                ' controls and fields hold is carried into the steps below.
                If (Not _cfg.IsInitialised) Then
                    .AssetID = Nothing
                    .AssetMatchTypeID = Nothing
                    .AssetMatchTypeTrafficLightID = Nothing
                    .CompositeOwnerClientID = Nothing
                    .DeliveryPalletStockLocationID = Nothing
                    .IsAssetModelReq = False
                    .IsAutoDestructionApprovedOnCheckIn = False
                    .IsBadgeClientReq = False
                    .IsCheckInPhotoReq = False
                    .IsCleanAtCheckInReq = False
                    .IsLabelClientReq = False
                    .IsManufacturerReq = False
                    .IsManufacturerSerialNoReq = False
                    .IsManufactureYearReq = False
                    .IsModuleSerialNoReq = False
                    .IsNoOfCapsReq = False
                    .IsRepairAtCheckInReq = False
                    .IsSIMRecoveryAtDestruction = False
                    .IsTriageRefurbishment = False
                    .ReturnReasonID = Nothing
                    .ReverseRepairParentAssetInstanceID = Nothing
                    .SalesOrderLineID = Nothing
                    .ServiceContractID = Nothing
                    .SuggestedOwnerClientID = Nothing
                    .WorkReqAtCheckInYNAnswerID_IsYes = False
                    .CompositeConsignmentClientID = Nothing
                    .CompositeSalesOrderID = Nothing
                    .FileRefID = Nothing
                    .IsCloseOnSave = False
                    .IsFromWorkReq = False
                    .IsServiceContractLookupComplete = False
                    .IsSIMRecoveredReq = False
                    .IsStockCageAndLayerReq = False
                    .SalesOrderMode_IsDisposalCheckInAndDestroy = False
                    .SalesOrderMode_IsGasRegulatorCheckIn = False
                    .SalesOrderMode_IsNotCheckInPhotoReq = False
                    .SalesOrderMode_IsTriageCheckInAndProcess = False
                    .StockCageStockLocationName_IsInternal = False
                    .SuggestedStockCageStockLocationID = Nothing

                    .AssetMatchTypeNameTextBox.Value = Nothing
                    .AssetSerialNoTextBox.Value = Nothing
                    .AssetTypeIDComboBox.SelectedValue = Nothing
                    .BadgeClientIDComboBox.SelectedValue = Nothing
                    .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
                    .DuplicateTextTextBox.Value = Nothing
                    .LabelClientIDComboBox.SelectedValue = Nothing
                    .ManufacturerIDComboBox.SelectedValue = Nothing
                    .ManufacturerSerialNoTextBox.Value = Nothing
                    .ManufactureYearComboBox.SelectedValue = Nothing
                    .ModelGroupNameTextBox.Value = Nothing
                    .ModuleSerialNoTextBox.Value = Nothing
                    .NoOfCapsTextBox.Value = Nothing
                    .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
                    .ReturnReasonNameTextBox.Value = Nothing
                    .ReverseRepairYNAnswerIDComboBox.SelectedValue = Nothing
                    .SIMIMEINoTextBox.Value = Nothing
                    .SIMRecoveredYNAnswerIDComboBox.SelectedValue = Nothing
                    .StockCageStockLocationNameTextBox.Value = Nothing
                    .StockLayerStockLocationNameTextBox.Value = Nothing
                    .HasCheckInPhotoCheckBox.IsChecked = False
                    .IsDuplicateCheckInCheckBox.IsChecked = False
                    .LayerCountTextBox.Value = Nothing
                    .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                    .SuggestedStockLocationNameTextBox.Value = Nothing
                    .ConsignmentClientName = Nothing
                    .DeliveryPalletLocationID = Nothing
                    .DeliveryPalletStockLocationName = Nothing
                    .IsGasRegulator = False
                    .IsRepatriation = False
                    .IsReverseRepair = False
                    .SalesOrderID = Nothing

                    .AssetModelIDComboBox.SelectedValue = Nothing
                    .CompositeOwnerClientNameTextBox.Value = Nothing
                    .ServiceContractFullNameTextBox.Value = Nothing

                    .ConsignmentClientID = Nothing

                End If

                Me.LoadScreenData()

                ' When the configuration asks to abort, the method returns before any binding or
                ' lookup. It lowers the suppression flag itself because the normal reset at the
                ' end is not reached, and it leaves IsDirty unchanged.
                If (_cfg.IsAbortAndClose) Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                ' From here the pattern repeats: when SalesOrderLineID has a value, each field is
                ' read from SCREENDATA.CacheItem. Because the reset above clears that ID, this
                ' branch is taken on a refresh where IsInitialised is True and the ID has been
                ' set, for instance by a successful Main_Save.
                If (.SalesOrderLineID.HasValue) Then .AssetID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ASSETID, True)
                If (.SalesOrderLineID.HasValue) Then .AssetMatchTypeID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ASSETMATCHTYPEID, True)
                If (.SalesOrderLineID.HasValue) Then .AssetMatchTypeTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ASSETMATCHTYPETRAFFICLIGHTID, True)
                If (.SalesOrderLineID.HasValue) Then .CompositeOwnerClientID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.COMPOSITEOWNERCLIENTID, True)
                If (.SalesOrderLineID.HasValue) Then .DeliveryPalletStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)

                ' Without a line ID, and only while IsInitialised is False, the delivery pallet
                ' comes from the spawn parameters. This ID later drives the consignment client,
                ' location and sales order lookups further down. Example: with no line ID and a
                ' spawn pallet ID of 7, DeliveryPalletStockLocationID becomes 7.
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .DeliveryPalletStockLocationID = _cfg.SpawnParameters.DeliveryPalletStockLocationID


                If (.SalesOrderLineID.HasValue) Then .IsAssetModelReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISASSETMODELREQ, True)
                ' A required flag is shown by suffixing the label caption with an asterisk:
                ' IsAssetModelReq True gives "Model: *", False gives "Model: ". The caption is
                ' rewritten on each refresh, so it follows the flag's current value even when no
                ' cache value was loaded.
                If (.IsAssetModelReq) Then
                    .AssetModelIDComboBox_Label.Caption = "Model: *"
                Else
                    .AssetModelIDComboBox_Label.Caption = "Model: "
                End If
                ' These two flags are loaded from the cache but drive no caption in this method.
                If (.SalesOrderLineID.HasValue) Then .IsAutoDestructionApprovedOnCheckIn = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISAUTODESTRUCTIONAPPROVEDONCHECKIN, True)
                If (.SalesOrderLineID.HasValue) Then .IsBadgeClientReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISBADGECLIENTREQ, True)
                If (.IsBadgeClientReq) Then
                    .BadgeClientIDComboBox_Label.Caption = "Badge: *"
                Else
                    .BadgeClientIDComboBox_Label.Caption = "Badge: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsCheckInPhotoReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISCHECKINPHOTOREQ, True)
                If (.IsCheckInPhotoReq) Then
                    .HasCheckInPhotoCheckBox_Label.Caption = "Check In Photo: *"
                Else
                    .HasCheckInPhotoCheckBox_Label.Caption = "Check In Photo: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsCleanAtCheckInReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISCLEANATCHECKINREQ, True)
                If (.IsCleanAtCheckInReq) Then
                    .CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: *"
                Else
                    .CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsLabelClientReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISLABELCLIENTREQ, True)
                If (.IsLabelClientReq) Then
                    .LabelClientIDComboBox_Label.Caption = "Label: *"
                Else
                    .LabelClientIDComboBox_Label.Caption = "Label: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsManufacturerReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISMANUFACTURERREQ, True)
                If (.IsManufacturerReq) Then
                    .ManufacturerIDComboBox_Label.Caption = "Manufacturer: *"
                Else
                    .ManufacturerIDComboBox_Label.Caption = "Manufacturer: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsManufacturerSerialNoReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISMANUFACTURERSERIALNOREQ, True)
                If (.IsManufacturerSerialNoReq) Then
                    .ManufacturerSerialNoTextBox_Label.Caption = "Manufacturer Serial / GUID: *"
                Else
                    .ManufacturerSerialNoTextBox_Label.Caption = "Manufacturer Serial / GUID: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsManufactureYearReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISMANUFACTUREYEARREQ, True)
                If (.IsManufactureYearReq) Then
                    .ManufactureYearComboBox_Label.Caption = "Year of Manufacture: *"
                Else
                    .ManufactureYearComboBox_Label.Caption = "Year of Manufacture: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsModuleSerialNoReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISMODULESERIALNOREQ, True)
                If (.IsModuleSerialNoReq) Then
                    .ModuleSerialNoTextBox_Label.Caption = "Module Serial No: *"
                Else
                    .ModuleSerialNoTextBox_Label.Caption = "Module Serial No: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsNoOfCapsReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISNOOFCAPSREQ, True)
                If (.IsNoOfCapsReq) Then
                    .NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: *"
                Else
                    .NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsRepairAtCheckInReq = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISREPAIRATCHECKINREQ, True)
                If (.IsRepairAtCheckInReq) Then
                    .RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: *"
                Else
                    .RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: "
                End If
                If (.SalesOrderLineID.HasValue) Then .IsSIMRecoveryAtDestruction = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISSIMRECOVERYATDESTRUCTION, True)
                If (.SalesOrderLineID.HasValue) Then .IsTriageRefurbishment = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISTRIAGEREFURBISHMENT, True)
                ' Return reason, reverse-repair parent, service contract and suggested owner IDs
                ' are read from the cache when a line ID exists. Of these, only the reverse-repair
                ' parent has a spawn-parameter source when there is no line ID.
                If (.SalesOrderLineID.HasValue) Then .ReturnReasonID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.RETURNREASONID, True)
                If (.SalesOrderLineID.HasValue) Then .ReverseRepairParentAssetInstanceID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.REVERSEREPAIRPARENTASSETINSTANCEID, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .ReverseRepairParentAssetInstanceID = _cfg.SpawnParameters.ReverseRepairParentAssetInstanceID
                If (.SalesOrderLineID.HasValue) Then .ServiceContractID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.SERVICECONTRACTID, True)
                If (.SalesOrderLineID.HasValue) Then .SuggestedOwnerClientID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.SUGGESTEDOWNERCLIENTID, True)
                If (.SalesOrderLineID.HasValue) Then .WorkReqAtCheckInYNAnswerID_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.WORKREQATCHECKINYNANSWERID_ISYES, True)
                ' While IsInitialised is False, IsCloseOnSave and IsFromWorkReq are set to False
                ' if SalesOrderLineID has a value and copied from the spawn parameters if it does
                ' not. Once initialised, neither is touched here, so the earlier value persists.
                If (.SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsCloseOnSave = False
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsCloseOnSave = _cfg.SpawnParameters.IsCloseOnSave
                If (.SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsFromWorkReq = False
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsFromWorkReq = _cfg.SpawnParameters.IsFromWorkReq
                ' IsSIMRecoveredReq is set to False in both branches while IsInitialised is False,
                ' so the SIM Recovered caption then has no asterisk. On later refreshes the
                ' caption reflects whatever value the flag holds at that time.
                If (.SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsSIMRecoveredReq = False
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsSIMRecoveredReq = False
                If (.IsSIMRecoveredReq) Then
                    .SIMRecoveredYNAnswerIDComboBox_Label.Caption = "SIM Recovered?: *"
                Else
                    .SIMRecoveredYNAnswerIDComboBox_Label.Caption = "SIM Recovered?: "
                End If
                ' IsStockCageAndLayerReq is not read from the cache or the spawn parameters in
                ' this method. It starts False from the reset, and its single value drives both
                ' the cage caption and the layer caption.
                If (.IsStockCageAndLayerReq) Then
                    .StockCageStockLocationNameTextBox_Label.Caption = "Stock Cage Ref: *"
                Else
                    .StockCageStockLocationNameTextBox_Label.Caption = "Stock Cage Ref: "
                End If
                If (.IsStockCageAndLayerReq) Then
                    .StockLayerStockLocationNameTextBox_Label.Caption = "Layer: *"
                Else
                    .StockLayerStockLocationNameTextBox_Label.Caption = "Layer: "
                End If
                ' The four sales order mode flags are taken from the spawn parameters only when
                ' there is no line ID and IsInitialised is False. With a line ID there is no cache
                ' source for them here, so they stay at whatever the reset or an earlier refresh
                ' left.
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .SalesOrderMode_IsDisposalCheckInAndDestroy = _cfg.SpawnParameters.SalesOrderMode_IsDisposalCheckInAndDestroy
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .SalesOrderMode_IsGasRegulatorCheckIn = _cfg.SpawnParameters.SalesOrderMode_IsGasRegulatorCheckIn
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .SalesOrderMode_IsNotCheckInPhotoReq = _cfg.SpawnParameters.SalesOrderMode_IsNotCheckInPhotoReq
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .SalesOrderMode_IsTriageCheckInAndProcess = _cfg.SpawnParameters.SalesOrderMode_IsTriageCheckInAndProcess
                ' Set to False while IsInitialised is False, whether or not a line ID exists.
                If (.SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .StockCageStockLocationName_IsInternal = False
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .StockCageStockLocationName_IsInternal = False
                ' Text values come straight from the cache when a line ID exists. Without one, the
                ' box keeps what the reset or the user left in it.
                If (.SalesOrderLineID.HasValue) Then .AssetMatchTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ASSETMATCHTYPENAME, True)
                If (.SalesOrderLineID.HasValue) Then .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ASSETSERIALNO, True)
                ' Without a line ID, the serial number's validation handler is invoked directly,
                ' with Nothing for the event arguments, when the box already holds text. The reset
                ' clears the box while IsInitialised is False, so this fires only on an
                ' initialised refresh with text still present. The result is stored in
                ' CustomMethodResult, any user message is shown in an OK box, and binding then
                ' continues.
                If (Not .SalesOrderLineID.HasValue) AndAlso .AssetSerialNoTextBox.Value IsNot Nothing Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(.AssetSerialNoTextBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                ' Each lookup list is fetched afresh on every refresh and kept in its own
                ' SCREENDATA cache item. A result without Success throws ScreenDataException,
                ' which reaches the Catch below, so binding stops at the first list that fails to
                ' load.
                SCREENDATA.AssetTypeIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
                If (Not SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.AssetTypeIDComboBox_CACHEITEM, False, False)
                ' The list is bound with its ID column as the value and its name column as the
                ' text before the stored ID is selected, so the selection has items to match.
                .AssetTypeIDComboBox.Initialize(SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
                If (.SalesOrderLineID.HasValue) Then .AssetTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ASSETTYPEID, True)
                ' Without a line ID, an asset type already selected reruns the type-change handler
                ' directly, using the same result handling as the serial number block above.
                If (Not .SalesOrderLineID.HasValue) AndAlso (.AssetTypeIDComboBox.SelectedValue IsNot Nothing) Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.AssetTypeIDComboBox_SelectedValueChanged(.AssetTypeIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                ' Badge and label lists use the same owner-list query with the same arguments, but
                ' each is fetched and cached separately for its own combo box.
                SCREENDATA.BadgeClientIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.Get(True, False, Nothing, Nothing)
                If (Not SCREENDATA.BadgeClientIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.BadgeClientIDComboBox_CACHEITEM, False, False)
                .BadgeClientIDComboBox.Initialize(SCREENDATA.BadgeClientIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)
                If (.SalesOrderLineID.HasValue) Then .BadgeClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.BADGECLIENTID, True)
                ' Badge client, duplicate text and label client each rerun SetAssetMatchTypeID
                ' when there is no line ID and the control holds a value, passing itself as the
                ' sender. With all three filled, it runs three times, in that order.
                If (Not .SalesOrderLineID.HasValue) AndAlso (.BadgeClientIDComboBox.SelectedValue IsNot Nothing) Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetAssetMatchTypeID(.BadgeClientIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
                If (Not SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM, False, False)
                .CleanAtCheckInYNAnswerIDComboBox.Initialize(SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERID, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)
                If (.SalesOrderLineID.HasValue) Then .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.CLEANATCHECKINYNANSWERID, True)
                If (.SalesOrderLineID.HasValue) Then .DuplicateTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.DUPLICATETEXT, True)
                ' The duplicate text box was cleared by the reset and is not loaded without a line
                ' ID, so this handler call depends on text kept from an earlier refresh.
                If (Not .SalesOrderLineID.HasValue) AndAlso .DuplicateTextTextBox.Value IsNot Nothing Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetAssetMatchTypeID(.DuplicateTextTextBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                SCREENDATA.LabelClientIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.Get(True, False, Nothing, Nothing)
                If (Not SCREENDATA.LabelClientIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.LabelClientIDComboBox_CACHEITEM, False, False)
                .LabelClientIDComboBox.Initialize(SCREENDATA.LabelClientIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)
                If (.SalesOrderLineID.HasValue) Then .LabelClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.LABELCLIENTID, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (.LabelClientIDComboBox.SelectedValue IsNot Nothing) Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetAssetMatchTypeID(.LabelClientIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                ' The manufacturer list call takes no arguments, unlike the other lookups here.
                SCREENDATA.ManufacturerIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_InclUnknown.Get()
                If (Not SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.ManufacturerIDComboBox_CACHEITEM, False, False)
                .ManufacturerIDComboBox.Initialize(SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer_InclUnknown.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer_InclUnknown.Fields.MANUFACTURERNAME)
                If (.SalesOrderLineID.HasValue) Then .ManufacturerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.MANUFACTURERID, True)
                ' Manufacturer, manufacture year and asset model each rerun SetServiceContractID
                ' when there is no line ID and they hold a selection. With all three set, it is
                ' called three times; the model call comes last because the model list is bound
                ' later.
                If (Not .SalesOrderLineID.HasValue) AndAlso (.ManufacturerIDComboBox.SelectedValue IsNot Nothing) Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetServiceContractID(.ManufacturerIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                If (.SalesOrderLineID.HasValue) Then .ManufacturerSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.MANUFACTURERSERIALNO, True)
                ' The year combo uses MANUFACTUREYEAR as its value column and MANUFACTUREYEARTEXT
                ' as its shown text.
                SCREENDATA.ManufactureYearComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ManufactureYear.Get(False)
                If (Not SCREENDATA.ManufactureYearComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.ManufactureYearComboBox_CACHEITEM, False, False)
                .ManufactureYearComboBox.Initialize(SCREENDATA.ManufactureYearComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEAR, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEARTEXT)
                If (.SalesOrderLineID.HasValue) Then .ManufactureYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.MANUFACTUREYEAR, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (.ManufactureYearComboBox.SelectedValue IsNot Nothing) Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetServiceContractID(.ManufactureYearComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                If (.SalesOrderLineID.HasValue) Then .ModelGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.MODELGROUPNAME, True)
                If (.SalesOrderLineID.HasValue) Then .ModuleSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.MODULESERIALNO, True)
                ' The nullable cached count goes straight into the text box value, and
                ' Main_PreSave later compares it with the box's MinValue.
                If (.SalesOrderLineID.HasValue) Then .NoOfCapsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.NOOFCAPS, True)
                ' Repair, reverse repair and SIM recovered each bind their own copy of the same
                ' Yes/No list, fetched separately; the clean-at-check-in box above does the same.
                SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
                If (Not SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM, False, False)
                .RepairAtCheckInYNAnswerIDComboBox.Initialize(SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERID, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)
                If (.SalesOrderLineID.HasValue) Then .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.REPAIRATCHECKINYNANSWERID, True)
                If (.SalesOrderLineID.HasValue) Then .ReturnReasonNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.RETURNREASONNAME, True)
                SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
                If (Not SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM, False, False)
                .ReverseRepairYNAnswerIDComboBox.Initialize(SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERID, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)
                If (.SalesOrderLineID.HasValue) Then .ReverseRepairYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.REVERSEREPAIRYNANSWERID, True)
                If (.SalesOrderLineID.HasValue) Then .SIMIMEINoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.SIMIMEINO, True)
                SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
                If (Not SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM, False, False)
                .SIMRecoveredYNAnswerIDComboBox.Initialize(SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERID, GALROREN.Common.DAL.Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)
                If (.SalesOrderLineID.HasValue) Then .SIMRecoveredYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.SIMRECOVEREDYNANSWERID, True)
                If (.SalesOrderLineID.HasValue) Then .StockCageStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.STOCKCAGESTOCKLOCATIONNAME, True)
                ' Without a line ID, the stock cage text reruns its validation handler when a
                ' value is present, with the same result handling as the other direct handler
                ' calls.
                If (Not .SalesOrderLineID.HasValue) AndAlso .StockCageStockLocationNameTextBox.Value IsNot Nothing Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StockCageStockLocationNameTextBox_Validated(.StockCageStockLocationNameTextBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                If (.SalesOrderLineID.HasValue) Then .StockLayerStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.STOCKLAYERSTOCKLOCATIONNAME, True)
                ' Both check boxes are unchecked while IsInitialised is False, with or without a
                ' line ID. Later refreshes leave their state in place.
                If (.SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .HasCheckInPhotoCheckBox.IsChecked = False
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .HasCheckInPhotoCheckBox.IsChecked = False
                If (.SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsDuplicateCheckInCheckBox.IsChecked = False
                If (Not .SalesOrderLineID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .IsDuplicateCheckInCheckBox.IsChecked = False
                ' The Duplicate Asset label gets its asterisk whenever the duplicate check-in box
                ' is ticked, so this requirement follows the box's state rather than a loaded
                ' flag.
                If (.IsDuplicateCheckInCheckBox.IsChecked) Then
                    .DuplicateTextTextBox_Label.Caption = "Duplicate Asset?: *"
                Else
                    .DuplicateTextTextBox_Label.Caption = "Duplicate Asset?: "
                End If
                ' Pallet-derived values: with a line ID, the consignment client name, location ID
                ' and location name come from the cache; without one, each is looked up by the
                ' pallet ID when it is set. Example: pallet ID 7 gives the consignment client name
                ' from the delivery-pallet check-in query, and the location ID and name from the
                ' simple stock location query, each fetched by ID 7 in its own call.
                If (.SalesOrderLineID.HasValue) Then .ConsignmentClientName = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.CONSIGNMENTCLIENTNAME, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (.DeliveryPalletStockLocationID IsNot Nothing) Then .ConsignmentClientName = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Get(.DeliveryPalletStockLocationID, Nothing, Nothing).GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.CONSIGNMENTCLIENTNAME, True)
                If (.SalesOrderLineID.HasValue) Then .DeliveryPalletLocationID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.DELIVERYPALLETLOCATIONID, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (.DeliveryPalletStockLocationID IsNot Nothing) Then .DeliveryPalletLocationID = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.Get(.DeliveryPalletStockLocationID, False, Nothing, Nothing).GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.LOCATIONID, True)
                If (.SalesOrderLineID.HasValue) Then .DeliveryPalletStockLocationName = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (.DeliveryPalletStockLocationID IsNot Nothing) Then .DeliveryPalletStockLocationName = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.Get(.DeliveryPalletStockLocationID, False, Nothing, Nothing).GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONNAME, True)
                ' Without a line ID, the gas regulator and reverse repair flags come from the
                ' asset type record of the current selection, so they depend on the asset type
                ' combo bound above. With no type selected, they keep their previous values.
                If (.SalesOrderLineID.HasValue) Then .IsGasRegulator = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISGASREGULATOR, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (.AssetTypeIDComboBox.SelectedValue IsNot Nothing) Then .IsGasRegulator = GALROREN.Common.Helpers.APSV.DataLayer.AssetType.Get(.AssetTypeIDComboBox.SelectedValue).GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.AssetType.Fields.ISGASREGULATOR, True)
                If (.SalesOrderLineID.HasValue) Then .IsRepatriation = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISREPATRIATION, True)
                ' Without a line ID, repatriation comes from the service contract record when
                ' ServiceContractID holds a value. This method does not set that ID in that case,
                ' so the result depends on whatever the field already holds.
                If (Not .SalesOrderLineID.HasValue) AndAlso (.ServiceContractID IsNot Nothing) Then .IsRepatriation = GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.ServiceContract.Fields.ISREPATRIATION, True)
                If (.SalesOrderLineID.HasValue) Then .IsReverseRepair = SCREENDATA.CacheItem.GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ISREVERSEREPAIR, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (.AssetTypeIDComboBox.SelectedValue IsNot Nothing) Then .IsReverseRepair = GALROREN.Common.Helpers.APSV.DataLayer.AssetType.Get(.AssetTypeIDComboBox.SelectedValue).GetSingleValue(Of System.Boolean)(GALROREN.Common.DAL.Silos.AssetType.Fields.ISREVERSEREPAIR, True)
                ' The reverse-repair caption follows IsReverseRepair, which without a line ID was
                ' just derived from the asset type.
                If (.IsReverseRepair) Then
                    .ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: *"
                Else
                    .ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: "
                End If
                If (.SalesOrderLineID.HasValue) Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.SALESORDERID, True)
                ' Without a line ID, the sales order ID comes from the delivery pallet row. It has
                ' to be set here because the consignment client ID lookup at the end of the method
                ' reads it.
                If (Not .SalesOrderLineID.HasValue) AndAlso (.DeliveryPalletStockLocationID IsNot Nothing) Then .SalesOrderID = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Get(.DeliveryPalletStockLocationID, Nothing, Nothing).GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.Fields.SALESORDERID, True)
                ' The model list depends on the asset type. With a type selected, the combo's
                ' dependency permission is set to ReadOnly and the list is fetched with that type
                ' as its first argument. With none, the combo is made Invisible and its list is
                ' not rebound. Example: type 3 selected fetches the model list for 3.
                If (.AssetTypeIDComboBox.SelectedValue IsNot Nothing) Then
                    .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    SCREENDATA.AssetModelIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_InclUnknown.Get(.AssetTypeIDComboBox.SelectedValue, True, Nothing)
                    If (Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM, False, False)
                    .AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_InclUnknown.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_InclUnknown.Fields.ASSETMODELNAME)
                Else
                    .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                End If
                ' The stored model ID is applied only after the list has been bound, and only when
                ' a line ID exists.
                If (.SalesOrderLineID.HasValue) Then .AssetModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.ASSETMODELID, True)
                If (Not .SalesOrderLineID.HasValue) AndAlso (.AssetModelIDComboBox.SelectedValue IsNot Nothing) Then
                    ' We don't want to call these extra validation procedures twice
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetServiceContractID(.AssetModelIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                If (.SalesOrderLineID.HasValue) Then .CompositeOwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.COMPOSITEOWNERCLIENTNAME, True)
                ' The owner client name is cached text when a line ID exists. Otherwise it is
                ' looked up from CompositeOwnerClientID when that holds a value.
                If (Not .SalesOrderLineID.HasValue) AndAlso (.CompositeOwnerClientID IsNot Nothing) Then .CompositeOwnerClientNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.Client_Simple.Get(.CompositeOwnerClientID).GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.Client_Simple.Fields.CLIENTNAME, True)
                If (.SalesOrderLineID.HasValue) Then .ServiceContractFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.SERVICECONTRACTFULLNAME, True)
                ' The service contract name is looked up by the same ID, and under the same
                ' condition, as the repatriation flag above.
                If (Not .SalesOrderLineID.HasValue) AndAlso (.ServiceContractID IsNot Nothing) Then .ServiceContractFullNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of System.String)(GALROREN.Common.DAL.Silos.ServiceContract.Fields.SERVICECONTRACTFULLNAME, True)
                If (.SalesOrderLineID.HasValue) Then .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.Fields.CONSIGNMENTCLIENTID, True)
                ' Without a line ID, the consignment client ID is read from the sales order found
                ' through the pallet, so this step must stay after the sales order ID is set.
                If (Not .SalesOrderLineID.HasValue) AndAlso (.SalesOrderID IsNot Nothing) Then .ConsignmentClientID = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing).GetSingleValue(Of System.Int32?)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.CONSIGNMENTCLIENTID, True)

                ' Reached only when every step succeeded: the suppression flag is lowered and the
                ' freshly bound state is marked clean.
                WFSV.IsSuppressEvents = False
                Me.IsDirty = False
                Catch
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try
            End With

        End Sub

        Public Sub SetControlInitialValues()


        End Sub

        ''' <summary>
        ''' Delegates entirely to the custom methods object, so the sub-title reflects whatever
        ''' state that object reads.
        ''' </summary>
        Public Function GetScreenSubTitle() As String

            'You need to give the screen a unique sub-title based on the data that is being displayed - make this change in the Custom section

            Return _cfg.CustomMethods.GetScreenSubTitle()

        End Function

#End Region '############## MANDATORY (Control Values)

#Region "CUSTOM (Control Values) ===================================================================================================="

#End Region

        ''' <summary>
        ''' Checks run before Main_Save. It collects one message per numeric box whose value is
        ''' below its MinValue, shows them together in one OK box, and returns True only when there
        ''' are none. An empty box is skipped rather than treated as too small.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            Dim errorMessages As New List(Of String)

            With _cfg.Fields

                ' Example: with MinValue 0, a value of -1 adds "* No of Caps Replaced is less than
                ' the minimum value (0)". A value of 0, or Nothing, adds no message.
                If (.NoOfCapsTextBox.Value IsNot Nothing) AndAlso (.NoOfCapsTextBox.Value < .NoOfCapsTextBox.MinValue) Then
                    errorMessages.Add(String.Format("* No of Caps Replaced is less than the minimum value ({0})", .NoOfCapsTextBox.MinValue))
                End If
                ' Layer count is checked the same way, but Main_Save does not pass it to the
                ' procedure, so this check is its only use in the save path.
                If (.LayerCountTextBox.Value IsNot Nothing) AndAlso (.LayerCountTextBox.Value < .LayerCountTextBox.MinValue) Then
                    errorMessages.Add(String.Format("* No of Layers is less than the minimum value ({0})", .LayerCountTextBox.MinValue))
                End If

                If errorMessages.Count > 0 Then
                    ' Messages are joined with a carriage return and line feed, so each failure
                    ' appears on its own line.
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages), False)
                End If

            End With

            Return (errorMessages.Count = 0)

        End Function

        ''' <summary>
        ''' Sends the whole field set to the check-in procedure in one call and returns its Success
        ''' flag. When SalesOrderLineID is Nothing, a successful call stores the returned value as
        ''' the line ID, so the next RefreshControls takes the cached-row branch.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields
                Dim procResult As GALROREN.Common.DAL.Framework.ProcResult

                ' Arguments are positional and must match the procedure's parameter order; the two
                ' literal Nothing values fill positions this screen does not supply.
                ' IsCheckInPhotoReq is unwrapped with .Value, which needs it to hold a value;
                ' RefreshControls sets it to False during the reset, or to a Boolean when a line
                ' ID exists.
                procResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckIn.Execute(.AssetID, .SalesOrderID, .AssetModelIDComboBox.SelectedValue, .AssetSerialNoTextBox.Value, .AssetTypeIDComboBox.SelectedValue, .ModuleSerialNoTextBox.Value, .SalesOrderLineID, .ManufacturerIDComboBox.SelectedValue, .ManufactureYearComboBox.SelectedValue, .BadgeClientIDComboBox.SelectedValue, .LabelClientIDComboBox.SelectedValue, .NoOfCapsTextBox.Value, .ManufacturerSerialNoTextBox.Value, .DeliveryPalletStockLocationID, .StockCageStockLocationNameTextBox.Value, .StockLayerStockLocationNameTextBox.Value, .FileRefID, .IsCheckInPhotoReq.Value, .ServiceContractID, Nothing, Nothing, .DuplicateTextTextBox.Value, .CleanAtCheckInYNAnswerIDComboBox.SelectedValue, .RepairAtCheckInYNAnswerIDComboBox.SelectedValue, .ReverseRepairParentAssetInstanceID, .ReverseRepairYNAnswerIDComboBox.SelectedValue, .SIMIMEINoTextBox.Value, .SIMRecoveredYNAnswerIDComboBox.SelectedValue)
                If (procResult.Success) Then
                    ' Storing the returned ID here is what moves later refreshes from
                    ' spawn-parameter and lookup binding to cache binding.
                    .SalesOrderLineID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Only failures flagged as non-validation are logged through MainForm, but
                    ' every failure shows the procedure's user message.
                    If (procResult.IsNotValidation) Then MainForm.LogScreenProcResultError(procResult)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied after success and failure alike, so the configuration always reflects the
                ' most recent save attempt.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success

            End With

        End Function

#Region "GRID (Control Values)"
#End Region
    End Class
End Namespace
