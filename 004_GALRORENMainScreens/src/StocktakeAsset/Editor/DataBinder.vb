' Fills a stocktake asset editor's field state and on-screen controls, and validates and saves
' them again. RefreshControls runs with change events held off and clears everything on first use.
' For a record that has a StocktakeAssetID it copies each value from SCREENDATA.CacheItem; for a
' new one it builds values from the spawn parameters and per-item lookups. Main_PreSave must pass
' before Main_Save is called. A successful save stores the returned ID so the next refresh treats
' the record as existing. IsDirty is cleared after a refresh and after a successful save.
Option Explicit On
Option Strict Off
Option Infer On
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures


Namespace StocktakeAsset.Editor
	''' <summary>
	''' Holds no data of its own apart from IsDirty; every value it reads or writes lives on the
	''' shared Configuration's Fields object.
	''' </summary>
	Public Class DataBinder

		''' <summary>
		''' Shared with the rest of the editor; IsInitialised, IsAbortAndClose, SpawnParameters and
		''' CustomMethods on it control which branches RefreshControls takes.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal configuration As Configuration)
			Me._cfg = configuration
			Me.IsDirty = False
		End Sub

#Region "Properties"

		''' <summary>
		''' Starts False and is set back to False after every refresh and after each successful
		''' save; nothing in this class sets it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False

#End Region

#Region "Screen Data"

		Private Sub LoadScreenData()

		End Sub

#End Region

#Region "Control Data Binding Methods"

		''' <summary>
		''' Order matters throughout this method. ID fields are filled first because later lookups
		''' and captions read them, and each combo box gets its list through Initialize before its
		''' SelectedValue is set. When StocktakeAssetID is Nothing, a field that is not reset or
		''' rebuilt keeps its current value.
		''' </summary>
		Public Sub RefreshControls()
			With Me._cfg.Fields

				' Event suppression stays on from here until the end of the method, so control
				' setters and combo initialisation do not fire change handlers while values are
				' loaded.
				WFSV.IsSuppressEvents = True ' Don't throw Change Events while data binding

				' Clears every field and control only on a screen that is not yet initialised;
				' later refreshes keep what the user has typed, and the new-record branches below
				' build on top of it.
				If Not Me._cfg.IsInitialised Then
					.AssetID = Nothing
					.AssetStatusID = Nothing
					.AssetTypeID = Nothing
					.ConsignmentClientID = Nothing
					.DispatchOrderAvailableToProcessByUID = Nothing
					.DispatchOrderID = Nothing
					.FileRefID = Nothing
					.IsAllFoundInAssetAudit = False
					.IsAllInvalidAsset = False
					.IsAssetModelReq = False
					.IsBadgeClientReq = False
					.IsCompositeModuleSerialNoReq = False
					.IsGasRegulator = False
					.IsLabelClientReq = False
					.IsManufacturerSerialNoReq = False
					.IsModuleSerialNoReq = False
					.LocationID = Nothing
					.ServiceContractID = Nothing
					.StocktakeAssetID = Nothing
					.StocktakeID = Nothing
					.StocktakeItemStatusID = Nothing
					.StocktakeStockLocationID = Nothing
					.HasCheckInPhoto = False
					.IsDispatchLayer = False
					.IsForeignAsset = False
					.IsInternalStockCageReq = False
					.IsStockLayer = False
					.IsStockLayerRequired = False
					.ReSortParentStockLocationName_IsInternal = False
					.ScreenConveyorModeID = Nothing
					.SuggestedStockLocationID = Nothing
					.WorkflowTypeTrafficlightID = Nothing

					.AssetSerialNoTextBox.Value = Nothing
					.AssetStatusNameTextBox.Value = Nothing
					.AssetTypeNameTextBox.Value = Nothing
					.BadgeClientIDComboBox.SelectedValue = Nothing
					.CompositeOwnerClientNameTextBox.Value = Nothing
					.ConsignmentClientNameTextBox.Value = Nothing
					.DispatchOrderNoTextBox.Value = Nothing
					.LabelClientIDComboBox.SelectedValue = Nothing
					.ManufacturerIDComboBox.SelectedValue = Nothing
					.ManufacturerSerialNoTextBox.Value = Nothing
					.ManufactureYearComboBox.SelectedValue = Nothing
					.ModelGroupNameTextBox.Value = Nothing
					.ModuleSerialNoTextBox.Value = Nothing
					.ReturnReasonNameTextBox.Value = Nothing
					.ServiceContractNameTextBox.Value = Nothing
					.CriticalFailureCategoryNameTextBox.Value = Nothing
					.HasStocktakeAssetFileCheckBox.IsChecked = False
					.LayerCountTextBox.Value = Nothing
					.ParentStockLocationFullNameTextBox.Value = Nothing
					.ReSortParentStockLocationNameTextBox.Value = Nothing
					.ReSortStockLayerStockLocationNameTextBox.Value = Nothing
					.StockLocationFullNameTextBox.Value = Nothing
					.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
					.SuggestedStockLocationNameTextBox.Value = Nothing
					.WorkflowTypeNameTextBox.Value = Nothing

					.AssetStatusTrafficLightID = Nothing
					.IsDispatchPalletAssetWithReSort = False
					.StocktakeItemStatusTrafficLightID = Nothing
					.IsStockCageAssetWithoutReSort = False
					.StocktakeFullName = Nothing
					.AssetModelIDComboBox.SelectedValue = Nothing
					.StockLocationNameTextBox.Value = Nothing
					.StocktakeItemStatusNameTextBox.Value = Nothing
					.HasModuleSerialNo = False
				End If

				' Called between the reset and the load so any screen data it prepares is ready
				' for the cache reads that follow.
				LoadScreenData()

				' Event suppression must be switched back on before this early return, or the
				' screen would stay silent to user edits.
				If Me._cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' The StocktakeAssetID guard repeats on each load line. A new record never reads
				' SCREENDATA.CacheItem, and each of its fields keeps its reset or current value.
				If .StocktakeAssetID IsNot Nothing Then .AssetID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.ASSETID)
				If .StocktakeAssetID IsNot Nothing Then .AssetStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.ASSETSTATUSID)
				If .StocktakeAssetID IsNot Nothing Then .AssetTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.ASSETTYPEID)
				If .StocktakeAssetID IsNot Nothing Then .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.CONSIGNMENTCLIENTID)
				If .StocktakeAssetID IsNot Nothing Then .DispatchOrderAvailableToProcessByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.DISPATCHORDERAVAILABLETOPROCESSBYUID)
				If .StocktakeAssetID IsNot Nothing Then .DispatchOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.DISPATCHORDERID)
				If .StocktakeAssetID IsNot Nothing Then .FileRefID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.FILEREFID)
				If .StocktakeAssetID IsNot Nothing Then .IsAllFoundInAssetAudit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISALLFOUNDINASSETAUDIT)
				' A trailing asterisk in a caption marks the field as required; the same
				' True/False pattern is used for each Is...Req flag below.
				If .IsAllFoundInAssetAudit = True Then
					.HasStocktakeAssetFileCheckBox_Label.Caption = "Asset Audit Photo?: *"
				Else
					.HasStocktakeAssetFileCheckBox_Label.Caption = "Asset Audit Photo?: "
				End If
				If .StocktakeAssetID IsNot Nothing Then .IsAllInvalidAsset = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISALLINVALIDASSET)
				If .StocktakeAssetID IsNot Nothing Then .IsAssetModelReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISASSETMODELREQ)
				If .IsAssetModelReq = True Then
					.AssetModelIDComboBox_Label.Caption = "Model: *"
				Else
					.AssetModelIDComboBox_Label.Caption = "Model: "
				End If
				If .StocktakeAssetID IsNot Nothing Then .IsBadgeClientReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISBADGECLIENTREQ)
				If .IsBadgeClientReq = True Then
					.BadgeClientIDComboBox_Label.Caption = "Badge: *"
				Else
					.BadgeClientIDComboBox_Label.Caption = "Badge: "
				End If
				If .StocktakeAssetID IsNot Nothing Then .IsCompositeModuleSerialNoReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISCOMPOSITEMODULESERIALNOREQ)
				If .IsCompositeModuleSerialNoReq = True Then
					.ModuleSerialNoTextBox_Label.Caption = "Module Serial No: *"
				Else
					.ModuleSerialNoTextBox_Label.Caption = "Module Serial No: "
				End If
				If .StocktakeAssetID IsNot Nothing Then .IsGasRegulator = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISGASREGULATOR)
				If .StocktakeAssetID IsNot Nothing Then .IsLabelClientReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISLABELCLIENTREQ)
				If .IsLabelClientReq = True Then
					.LabelClientIDComboBox_Label.Caption = "Label: *"
				Else
					.LabelClientIDComboBox_Label.Caption = "Label: "
				End If
				If .StocktakeAssetID IsNot Nothing Then .IsManufacturerSerialNoReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISMANUFACTURERSERIALNOREQ)
				If .IsManufacturerSerialNoReq = True Then
					.ManufacturerSerialNoTextBox_Label.Caption = "Manufacturer Serial / GUID: *"
				Else
					.ManufacturerSerialNoTextBox_Label.Caption = "Manufacturer Serial / GUID: "
				End If
				If .StocktakeAssetID IsNot Nothing Then .IsModuleSerialNoReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISMODULESERIALNOREQ)
				If .StocktakeAssetID IsNot Nothing Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.LOCATIONID)
				If .StocktakeAssetID IsNot Nothing Then .ServiceContractID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.SERVICECONTRACTID)
				If .StocktakeAssetID IsNot Nothing Then .StocktakeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.STOCKTAKEID)
				' For a new record on first load, the stocktake comes from the spawn parameters.
				' Later lookups at 266, 273 and 276 need StocktakeID, so this must come before
				' them.
				If .StocktakeAssetID Is Nothing Then
					If Not Me._cfg.IsInitialised Then
						.StocktakeID = Me._cfg.SpawnParameters.StocktakeID
					End If
				End If
				If .StocktakeAssetID IsNot Nothing Then .StocktakeItemStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.STOCKTAKEITEMSTATUSID)
				If .StocktakeAssetID IsNot Nothing Then .StocktakeStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.STOCKTAKESTOCKLOCATIONID)
				' Same rule as StocktakeID: a new record takes its stocktake stock location from
				' the spawn parameters, and this ID later feeds the location name lookup at 294.
				If .StocktakeAssetID Is Nothing Then
					If Not Me._cfg.IsInitialised Then
						.StocktakeStockLocationID = Me._cfg.SpawnParameters.StocktakeStockLocationID
					End If
				End If
				' IsStockLayerRequired is not loaded in this method, only reset to False on first
				' load, so these two captions show the required marker only if other code has
				' already set the flag.
				If .IsStockLayerRequired = True Then
					.ReSortParentStockLocationNameTextBox_Label.Caption = "Re-Sort to Stock Cage Ref: *"
				Else
					.ReSortParentStockLocationNameTextBox_Label.Caption = "Re-Sort to Stock Cage Ref: "
				End If
				If .IsStockLayerRequired = True Then
					.ReSortStockLayerStockLocationNameTextBox_Label.Caption = "Layer: *"
				Else
					.ReSortStockLayerStockLocationNameTextBox_Label.Caption = "Layer: "
				End If
				' Together with the next block, this clears the internal flag on first load
				' whether or not a StocktakeAssetID exists; on later refreshes the flag keeps its
				' value.
				If .StocktakeAssetID IsNot Nothing Then
					If Not Me._cfg.IsInitialised Then
						.ReSortParentStockLocationName_IsInternal = False
					End If
				End If
				If .StocktakeAssetID Is Nothing Then
					If Not Me._cfg.IsInitialised Then
						.ReSortParentStockLocationName_IsInternal = False
					End If
				End If
				If .StocktakeAssetID IsNot Nothing Then .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.ASSETSERIALNO)
				' For a new record the typed serial number is run through the same custom
				' Validated handler the control would fire, because events are suppressed. Any
				' message it returns is shown to the user.
				If .StocktakeAssetID Is Nothing Then
					If .AssetSerialNoTextBox.Value IsNot Nothing Then
						Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.AssetSerialNoTextBox_Validated(.AssetSerialNoTextBox, Nothing)
						If Me._cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .StocktakeAssetID IsNot Nothing Then .AssetStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.ASSETSTATUSNAME)
				If .StocktakeAssetID IsNot Nothing Then .AssetTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.ASSETTYPENAME)

				' Each lookup list is fetched before its combo box is initialised. An unsuccessful
				' fetch throws ScreenDataException, which stops the refresh at that point.
				SCREENDATA.BadgeClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get
				If Not SCREENDATA.BadgeClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.BadgeClientIDComboBox_CACHEITEM)
				.BadgeClientIDComboBox.Initialize(SCREENDATA.BadgeClientIDComboBox_CACHEITEM.Data, DAL.Silos.Client_OwnerList.Fields.CLIENTID, DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)
				If .StocktakeAssetID IsNot Nothing Then .BadgeClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.BADGECLIENTID)
				If .StocktakeAssetID IsNot Nothing Then .CompositeOwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.COMPOSITEOWNERCLIENTNAME)
				If .StocktakeAssetID IsNot Nothing Then .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.CONSIGNMENTCLIENTNAME)
				If .StocktakeAssetID IsNot Nothing Then .DispatchOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.DISPATCHORDERNO)

				' Fetches the same owner-client list again, this time into the label combo's own
				' cache slot, so the badge and label combos each hold their own data.
				SCREENDATA.LabelClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get
				If Not SCREENDATA.LabelClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LabelClientIDComboBox_CACHEITEM)
				.LabelClientIDComboBox.Initialize(SCREENDATA.LabelClientIDComboBox_CACHEITEM.Data, DAL.Silos.Client_OwnerList.Fields.CLIENTID, DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)
				If .StocktakeAssetID IsNot Nothing Then .LabelClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.LABELCLIENTID)

				SCREENDATA.ManufacturerIDComboBox_CACHEITEM = APSV.DataLayer.Manufacturer.Get
				If Not SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ManufacturerIDComboBox_CACHEITEM)
				.ManufacturerIDComboBox.Initialize(SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Data, DAL.Silos.Manufacturer.Fields.MANUFACTURERID, DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)
				If .StocktakeAssetID IsNot Nothing Then .ManufacturerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.MANUFACTURERID)
				If .StocktakeAssetID IsNot Nothing Then .ManufacturerSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.MANUFACTURERSERIALNO)

				' The True argument is passed through to the manufacture-year lookup as given; the
				' combo binds MANUFACTUREYEAR as the value and MANUFACTUREYEARTEXT as the display.
				SCREENDATA.ManufactureYearComboBox_CACHEITEM = APSV.DataLayer.ManufactureYear.Get(True)
				If Not SCREENDATA.ManufactureYearComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ManufactureYearComboBox_CACHEITEM)
				.ManufactureYearComboBox.Initialize(SCREENDATA.ManufactureYearComboBox_CACHEITEM.Data, DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEAR, DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEARTEXT)
				If .StocktakeAssetID IsNot Nothing Then .ManufactureYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.MANUFACTUREYEAR)
				If .StocktakeAssetID IsNot Nothing Then .ModelGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.MODELGROUPNAME)
				If .StocktakeAssetID IsNot Nothing Then .ModuleSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.MODULESERIALNO)
				If .StocktakeAssetID IsNot Nothing Then .ReturnReasonNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.RETURNREASONNAME)
				If .StocktakeAssetID IsNot Nothing Then .ServiceContractNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.StocktakeAsset.Fields.SERVICECONTRACTNAME)
				' Like the internal flag at 197 and 202, the two blocks here clear the photo
				' checkbox on first load for both new and existing records.
				If .StocktakeAssetID IsNot Nothing Then
					If Not Me._cfg.IsInitialised Then
						.HasStocktakeAssetFileCheckBox.IsChecked = False
					End If
				End If
				If .StocktakeAssetID Is Nothing Then
					If Not Me._cfg.IsInitialised Then
						.HasStocktakeAssetFileCheckBox.IsChecked = False
					End If
				End If
				' Re-runs the re-sort cage validation for a new record that already has a typed
				' value, and shows any message it returns, for the same reason as the serial
				' number check at 208.
				If .StocktakeAssetID Is Nothing Then
					If .ReSortParentStockLocationNameTextBox.Value IsNot Nothing Then
						Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.ReSortParentStockLocationNameTextBox_Validated(.ReSortParentStockLocationNameTextBox, Nothing)
						If Me._cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .StocktakeAssetID IsNot Nothing Then .AssetStatusTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.ASSETSTATUSTRAFFICLIGHTID)
				' A new record has no cached traffic light, so it is looked up from AssetStatusID.
				' That only happens when an earlier step or the user has supplied a status,
				' because the first-load reset sets AssetStatusID to Nothing.
				If .StocktakeAssetID Is Nothing Then
					If .AssetStatusID IsNot Nothing Then .AssetStatusTrafficLightID = CType(APSV.DataLayer.AssetStatus.Get(.AssetStatusID), DAL.Framework.CacheItem).GetSingleValue(Of Integer?)(DAL.Silos.AssetStatus.Fields.TRAFFICLIGHTID)
				End If
				If .StocktakeAssetID IsNot Nothing Then .IsDispatchPalletAssetWithReSort = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.ISDISPATCHPALLETASSETWITHRESORT)
				' The stocktake lookup is fetched separately for each of three new-record fields
				' (here, 273 and 276). Each fetch is cast to CacheItem and read directly, without
				' the Success check used for the combo lists.
				If .StocktakeAssetID Is Nothing Then
					If .StocktakeID IsNot Nothing Then .IsDispatchPalletAssetWithReSort = CType(APSV.DataLayer.StockTake_Simple.Get(.StocktakeID), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.StockTake_Simple.Fields.ISDISPATCHPALLETASSETWITHRESORT)
				End If
				If .StocktakeAssetID IsNot Nothing Then .StocktakeItemStatusTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.STOCKTAKEITEMSTATUSTRAFFICLIGHTID)
				If .StocktakeAssetID Is Nothing Then
					If .StocktakeItemStatusID IsNot Nothing Then .StocktakeItemStatusTrafficLightID = CType(APSV.DataLayer.StocktakeItemStatus.Get(.StocktakeItemStatusID, , , , ), DAL.Framework.CacheItem).GetSingleValue(Of Integer?)(DAL.Silos.StocktakeItemStatus.Fields.TRAFFICLIGHTID)
				End If
				' This flag is only derived for new records; for an existing record it keeps its
				' reset or previous value.
				If .StocktakeAssetID Is Nothing Then
					If .StocktakeID IsNot Nothing Then .IsStockCageAssetWithoutReSort = CType(APSV.DataLayer.StockTake_Simple.Get(.StocktakeID), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.StockTake_Simple.Fields.ISSTOCKCAGEASSETWITHOUTRESORT)
				End If
				' This is the only place StocktakeFullName is set to something other than Nothing,
				' so the subtitle from GetScreenSubTitle is filled only for new records whose
				' StocktakeID is known.
				If .StocktakeAssetID Is Nothing Then
					If .StocktakeID IsNot Nothing Then .StocktakeFullName = CType(APSV.DataLayer.StockTake_Simple.Get(.StocktakeID), DAL.Framework.CacheItem).GetSingleValue(Of String)(DAL.Silos.StockTake_Simple.Fields.STOCKTAKEFULLNAME)
				End If
				' The model list depends on the asset type. With a type, the list is filtered by
				' AssetTypeID and the combo keeps its permissions. Without a type, the combo is
				' made read-only and its list is left as it was.
				If .AssetTypeID IsNot Nothing Then
					.AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.NoChange
					SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(, .AssetTypeID, False)
					If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM)
					.AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
				Else
					.AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				' The model is selected only after the filtered list is bound at 282; setting it
				' earlier would have no list to match against.
				If .StocktakeAssetID IsNot Nothing Then .AssetModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.StocktakeAsset.Fields.ASSETMODELID)
				' For a new record with a model already chosen, the selection-changed handler is
				' replayed by hand, because suppressed events kept it from firing when the value
				' was set.
				If .StocktakeAssetID Is Nothing Then
					If .AssetModelIDComboBox.SelectedValue IsNot Nothing Then
						Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.AssetModelIDComboBox_SelectedValueChanged(.AssetModelIDComboBox, Nothing)
						If Me._cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .StocktakeAssetID Is Nothing Then
					If .StocktakeStockLocationID IsNot Nothing Then .StockLocationNameTextBox.Value = CType(APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(.StocktakeStockLocationID), DAL.Framework.CacheItem).GetSingleValue(Of String)(DAL.Silos.StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
				End If
				If .StocktakeAssetID Is Nothing Then
					If .StocktakeItemStatusID IsNot Nothing Then .StocktakeItemStatusNameTextBox.Value = CType(APSV.DataLayer.StocktakeItemStatus.Get(.StocktakeItemStatusID, , , , ), DAL.Framework.CacheItem).GetSingleValue(Of String)(DAL.Silos.StocktakeItemStatus.Fields.STOCKTAKEITEMSTATUSNAME)
				End If
				If .StocktakeAssetID IsNot Nothing Then .HasModuleSerialNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.StocktakeAsset.Fields.HASMODULESERIALNO)
				' For a new record the flag is read from the model list filtered by the selected
				' model. It is therefore only set when a model is selected, and otherwise keeps
				' its reset value of False.
				If .StocktakeAssetID Is Nothing Then
					If .AssetModelIDComboBox.SelectedValue IsNot Nothing Then .HasModuleSerialNo = CType(APSV.DataLayer.AssetModel_SimpleList.Get(.AssetModelIDComboBox.SelectedValue), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.AssetModel_SimpleList.Fields.HASMODULESERIALNO)
				End If

				' Events are turned back on only after every value is in place, and IsDirty is
				' then cleared so the loaded state counts as unchanged.
				WFSV.IsSuppressEvents = False

				Me.IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()

		End Sub

#End Region

#Region "Screen Handling"

		Public Function GetScreenSubTitle() As String
			Return Me._cfg.Fields.StocktakeFullName
		End Function

#End Region

#Region "Save Handling"

		''' <summary>
		''' Collects every rule failure into one list and shows them together in a single box. For
		''' example, a layer count of 0 with MinValue 1 adds "* No of Layers is less than the
		''' minimum value (1)" and returns False. An empty layer count skips the check.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			Dim ValidationMessages As New List(Of String)
			With Me._cfg.Fields

				'--- Is LayerCount under its minimum value? ---
				If .LayerCountTextBox.Value IsNot Nothing AndAlso .LayerCountTextBox.Value < .LayerCountTextBox.MinValue Then ValidationMessages.Add(String.Format("* No of Layers is less than the minimum value ({0})", .LayerCountTextBox.MinValue))

				'--- Display the validation summary if any messages are found ---
				If ValidationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, ValidationMessages))

			End With
			Return ValidationMessages.Count = 0
		End Function

		''' <summary>
		''' Sends the current field and control values to the stored save routine by position, so
		''' their order must match that routine's parameters. The argument before
		''' ScreenConveyorModeID is always passed as Nothing.
		''' </summary>
		Public Function Main_Save() As Boolean
			With Me._cfg.Fields
				Dim ProcResult = APSV.DataLayer.StocktakeAsset.Save(.AssetID, .AssetModelIDComboBox.SelectedValue, .AssetSerialNoTextBox.Value, .BadgeClientIDComboBox.SelectedValue, .LabelClientIDComboBox.SelectedValue, .ManufacturerIDComboBox.SelectedValue, .ManufacturerSerialNoTextBox.Value, .ManufactureYearComboBox.SelectedValue, .ModuleSerialNoTextBox.Value, .StocktakeAssetID, .StocktakeStockLocationID, .FileRefID, .ReSortParentStockLocationNameTextBox.Value, .ReSortStockLayerStockLocationNameTextBox.Value, Nothing, .ScreenConveyorModeID)
				If ProcResult.Success Then
					' Saving the returned ID turns a new record into an existing one, so the next
					' RefreshControls loads it from SCREENDATA.CacheItem instead of rebuilding it
					' from lookups.
					.StocktakeAssetID = ProcResult.ReturnValue
					Me.IsDirty = False
				Else
					' Errors that are not validation failures are logged as well; the user sees
					' the error message in every failure case.
					If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
					MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage)
				End If
				' Copied after both success and failure, so the configuration always reflects the
				' row-version outcome of the latest save attempt.
				Me._cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation
				Return ProcResult.Success
			End With
		End Function
#End Region

	End Class
End Namespace
