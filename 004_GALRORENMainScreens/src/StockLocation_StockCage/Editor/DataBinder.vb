' Binds the stock-cage stock-location editor's controls to data and saves them. RefreshControls
' resets the screen for an uninitialised configuration. It then loads each combo's list from the
' data layer, throwing ScreenDataException when a fetch fails. Each control is filled from the
' cached record when StockLocationID is set, or from the spawn parameters for a new, uninitialised
' screen. Dependent combos are loaded only when their parent values exist; otherwise they are
' marked ExplicitDeny. Main_PreSave checks the layer count, and Main_Save sends every control
' value to StockLocation_AddStockCage and stores the returned ID, so the next refresh reads the
' saved record.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports STOCKCAGESTOCKLOCATION = GALROREN.Common.DAL.Silos.StockLocation_StockCage.Fields

Namespace StockLocation_StockCage.Editor
  ''' <summary>
  ''' Holds no state of its own beyond the dirty flag; every read and write goes through the Fields
  ''' of the configuration passed to the constructor.
  ''' </summary>
  Public Class DataBinder

#Region " PROPERTIES "
    ''' <summary>
    ''' Supplies the screen Fields, the IsInitialised and IsAbortAndClose flags, SpawnParameters and
    ''' CustomMethods, and receives CustomMethodResult and HasRowVersionValidation from the methods
    ''' below.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Backing field for IsDirty; nothing in this class ever sets it to True, it is only cleared
    ''' after a completed refresh and after a successful save.
    ''' </summary>
    Private _IsDirty As Boolean

    Public Property IsDirty As Boolean
      Get
        Return _IsDirty
      End Get
      Set(value As Boolean)
        _IsDirty = value
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Only stores the configuration; no data is loaded until RefreshControls is called.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      IsDirty = False
      _cfg = configuration
      IsDirty = False
    End Sub

#Region " LOAD DATA "

    ''' <summary>
    ''' Has an empty body; RefreshControls calls it on every refresh, after any default reset and
    ''' before the IsAbortAndClose check.
    ''' </summary>
    Private Sub LoadScreenData()
      '
      ' Usually used to load in items that may need to be in the control collection prior to setting values.
      '     Only call on first run
      '
    End Sub

#End Region

#Region "REFRESH CONTROLS [screen specific]"

    ''' <summary>
    ''' Runs in a fixed order because later lists depend on earlier selections: asset type feeds the
    ''' asset model, service contract, model group and gas regulator lookup; consignment client
    ''' feeds the service contract; the repatriation checkbox feeds the asset status list and the
    ''' owner label; the asset status feeds the two warranty and contract flags.
    ''' </summary>
    Public Sub RefreshControls()
      '
      ' Custom Refresh of the user controls. This is usually used when the process is multi thread. 

      With _cfg.Fields
        ' Raised for the whole population and lowered again both at the early abort return and at
        ' the end, so the assignments below run under the flag.
        WFSV.IsSuppressEvents = True

        '
        ' Set defaults when New or Save>Add New...
        '
        If Not _cfg.IsInitialised Then

          ' Runs only while the configuration is not initialised. Both IDs are cleared, so every
          ' later "StockLocationID Is Nothing" branch treats the screen as a new record. The Req
          ' flags are set to False, so the labels below lose their asterisk, and all controls are
          ' emptied before spawn defaults are applied.
          .StockCageStockLocationID = Nothing
          .StockLocationID = Nothing

          ' Clear ClientID as the normal Client combo will not be populated at this point.
          ' Note: No need to check this value anywhere else as it will throw an error specifying that there is no ClientID.
          ' Though a more in-depth error handling process could be set in place if necessary.
          .ClientID = Nothing

          ' Screen
          .IsAssetStatusReq = False
          .IsAssetTypeReq = False
          .IsConsignmentClientReq = False
          .IsFailureCategoryReq = False
          .IsServiceContractReq = False

          ' ComboBox
          .AssetTypeIDComboBox.SelectedValue = Nothing
          .ConsignmentClientIDComboBox.SelectedValue = Nothing

          ' CheckBox
          .IsInternalCheckBox.IsChecked = False
          .IsStockCageForeignAssetCheckBox.IsChecked = False
          .IsStockCageRepatriationCheckBox.IsChecked = False

          ' TextBox
          .LayerCountTextBox.Value = Nothing

          ' ComboBox
          .LocationIDComboBox.SelectedValue = Nothing
          .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing
          .StockCageOwnerClientIDComboBox.SelectedValue = Nothing
          .StockCageReturnReasonIDComboBox.SelectedValue = Nothing

          ' TextBox
          .ParentStockLocationNameTextBox.Value = Nothing

          ' Screen
          .IsGasRegulator = False

          ' ComboBox
          .StockCageAssetModelIDComboBox.SelectedValue = Nothing
          .StockCageAssetStatusIDComboBox.SelectedValue = Nothing
          .StockCageServiceContractIDComboBox.SelectedValue = Nothing

          ' Screen
          .IsAllCriticalFailWithWarranty = False
          .IsCheckedInServiceContractReq = False

          ' ComboBox
          .StockCageModelGroupIDComboBox.SelectedValue = Nothing
        End If

        ' Called after the reset so that defaults are in place before anything it might add to the
        ' controls.
        LoadScreenData()

        ' When the configuration asks to abort, the event flag is restored and no list is loaded;
        ' IsDirty is not cleared on this path.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        ' ***********************************************
        ' **  '**** START SCREEN DATA POPULATE *****  **
        ' ***********************************************
        '
        ' Explicitly populate the combos within this method
        ' to ensure correct Row Validation handling
        '
        If .StockLocationID IsNot Nothing Then
          ' For an existing record the cage's own location ID comes from the cached screen record;
          ' for a new record it stays as left by the reset.
          .StockCageStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.STOCKCAGESTOCKLOCATIONID, True)
        End If
        ' The Req flags are nullable, so Nothing and False both give the plain caption; only True
        ' appends " *". For example, after a reset IsAssetStatusReq is False and the label reads
        ' "Asset Status: ".
        If .IsAssetStatusReq IsNot Nothing AndAlso .IsAssetStatusReq Then
          .StockCageAssetStatusIDComboBox_Label.Caption = "Asset Status: *"
        Else
          .StockCageAssetStatusIDComboBox_Label.Caption = "Asset Status: "
        End If

        If .IsAssetTypeReq IsNot Nothing AndAlso .IsAssetTypeReq Then
          .AssetTypeIDComboBox_Label.Caption = "Asset Type: *"
        Else
          .AssetTypeIDComboBox_Label.Caption = "Asset Type: "
        End If

        If .IsConsignmentClientReq IsNot Nothing AndAlso .IsConsignmentClientReq Then
          .ConsignmentClientIDComboBox_Label.Caption = "Consignment Client: *"
        Else
          .ConsignmentClientIDComboBox_Label.Caption = "Consignment Client: "
        End If

        If .IsFailureCategoryReq IsNot Nothing AndAlso .IsFailureCategoryReq Then
          .StockCageFailureCategoryIDComboBox_Label.Caption = "Failure Category: *"
        Else
          .StockCageFailureCategoryIDComboBox_Label.Caption = "Failure Category: "
        End If

        If .IsServiceContractReq IsNot Nothing AndAlso .IsServiceContractReq Then
          .StockCageServiceContractIDComboBox_Label.Caption = "Service Contract: *"
        Else
          .StockCageServiceContractIDComboBox_Label.Caption = "Service Contract: "
        End If

        ' Same pattern for every list below: fetch, throw ScreenDataException if Success is False
        ' (which leaves the rest of the screen unpopulated), then hand the data to Initialize with
        ' the ID and name columns used as value and display.
        SCREENDATA.AssetTypeIDComboBox_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(CType(Nothing, Int32?), CType(Nothing, Int32?))
        If Not SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.AssetTypeIDComboBox_CACHEITEM, False, False)
        End If
        .AssetTypeIDComboBox.Initialize(SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)
        ' Selection precedence: an existing record takes the saved value. A new, uninitialised
        ' screen takes the spawn parameter. A new screen that is already initialised runs neither
        ' assignment.
        If .StockLocationID IsNot Nothing Then
          .AssetTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.ASSETTYPEID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .AssetTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
        End If
        ' For new records only, once an asset type is selected, the change handler and
        ' SetRequiredIf are run by hand; their messages are shown in an OK box but never stop the
        ' rest of the refresh.
        If .StockLocationID Is Nothing AndAlso .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.AssetTypeIDComboBox_SelectedValueChanged(.AssetTypeIDComboBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(.AssetTypeIDComboBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If


        ' The second argument is True for a new record and False for an existing one; for example
        ' StockLocationID = 42 passes False. The same "StockLocationID Is Nothing" argument is
        ' passed to most lists below.
        SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(CType(Nothing, Int32?), .StockLocationID Is Nothing, False, False, False, True, False, False, False, CType(Nothing, Int32?))
        If Not SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM, False, False)
        End If
        .ConsignmentClientIDComboBox.Initialize(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
        If .StockLocationID IsNot Nothing Then
          .ConsignmentClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.CONSIGNMENTCLIENTID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .ConsignmentClientIDComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
        End If
        If .StockLocationID Is Nothing AndAlso .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then
          ' SetClientID runs here for the consignment client and again later for the owner client,
          ' so on a new record with both selected, the owner call is the last one made.
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetClientID(.ConsignmentClientIDComboBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If
        If .StockLocationID IsNot Nothing Then
          ' Checkbox values are read as plain Boolean from the cached record, unlike the nullable
          ' Int32 used for combo IDs.
          .IsInternalCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(STOCKCAGESTOCKLOCATION.ISINTERNAL, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsInternalCheckBox.IsChecked = _cfg.SpawnParameters.IsInternal
        End If
        ' The test is only for Nothing, so on a new record SetRequiredIf runs whenever the
        ' checkbox holds any value, False included.
        If .StockLocationID Is Nothing AndAlso .IsInternalCheckBox.IsChecked IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(.IsInternalCheckBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If
        If .StockLocationID IsNot Nothing Then
          .IsStockCageForeignAssetCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(STOCKCAGESTOCKLOCATION.ISSTOCKCAGEFOREIGNASSET, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsStockCageForeignAssetCheckBox.IsChecked = _cfg.SpawnParameters.IsStockCageForeignAsset
        End If
        If .StockLocationID Is Nothing AndAlso .IsStockCageForeignAssetCheckBox.IsChecked IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(.IsStockCageForeignAssetCheckBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If
        If .StockLocationID IsNot Nothing Then
          .IsStockCageRepatriationCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(STOCKCAGESTOCKLOCATION.ISSTOCKCAGEREPATRIATION, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsStockCageRepatriationCheckBox.IsChecked = _cfg.SpawnParameters.IsStockCageRepatriation
        End If
        If .StockLocationID Is Nothing AndAlso .IsStockCageRepatriationCheckBox.IsChecked IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(.IsStockCageRepatriationCheckBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If

        ' The owner label's asterisk is taken straight from the repatriation checkbox, not from a
        ' Req flag: checked gives "Owner: *", unchecked or Nothing gives "Owner: ".
        If .IsStockCageRepatriationCheckBox.IsChecked IsNot Nothing AndAlso .IsStockCageRepatriationCheckBox.IsChecked Then
          .StockCageOwnerClientIDComboBox_Label.Caption = "Owner: *"
        Else
          .StockCageOwnerClientIDComboBox_Label.Caption = "Owner: "
        End If

        If .StockLocationID IsNot Nothing Then
          ' Layer count has no spawn default, so on a new screen it keeps the Nothing set by the
          ' reset, or whatever it held if already initialised.
          .LayerCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.LAYERCOUNT, True)
        End If
        ' The location list takes no new-record flag, and no custom method follows its selection.
        SCREENDATA.LocationIDComboBox_CACHEITEM = APSV.DataLayer.Location.Get(CType(Nothing, Int32?))
        If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM, False, False)
        End If
        .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONID, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONNAME)
        If .StockLocationID IsNot Nothing Then
          .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.LOCATIONID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
        End If


        ' Failure categories are filtered by the new-record flag; the two trailing arguments are
        ' passed as typed Nothing.
        SCREENDATA.StockCageFailureCategoryIDComboBox_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(CType(Nothing, Int32?), .StockLocationID Is Nothing, CType(Nothing, Int32?), CType(Nothing, String))
        If Not SCREENDATA.StockCageFailureCategoryIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.StockCageFailureCategoryIDComboBox_CACHEITEM, False, False)
        End If
        .StockCageFailureCategoryIDComboBox.Initialize(SCREENDATA.StockCageFailureCategoryIDComboBox_CACHEITEM.Data, FailureCategory_List.Fields.FAILURECATEGORYID, FailureCategory_List.Fields.FAILURECATEGORYNAME)
        If .StockLocationID IsNot Nothing Then
          .StockCageFailureCategoryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.STOCKCAGEFAILURECATEGORYID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .StockCageFailureCategoryIDComboBox.SelectedValue = _cfg.SpawnParameters.StockCageFailureCategoryID
        End If

        ' The owner list starts with the new-record flag, unlike the client list above, where it
        ' is the second argument.
        SCREENDATA.StockCageOwnerClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(.StockLocationID Is Nothing, False, CType(Nothing, Int32?), CType(Nothing, Int32?))
        If Not SCREENDATA.StockCageOwnerClientIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.StockCageOwnerClientIDComboBox_CACHEITEM, False, False)
        End If
        .StockCageOwnerClientIDComboBox.Initialize(SCREENDATA.StockCageOwnerClientIDComboBox_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)
        If .StockLocationID IsNot Nothing Then
          .StockCageOwnerClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.STOCKCAGEOWNERCLIENTID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .StockCageOwnerClientIDComboBox.SelectedValue = _cfg.SpawnParameters.StockCageOwnerClientID
        End If
        If .StockLocationID Is Nothing AndAlso .StockCageOwnerClientIDComboBox.SelectedValue IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetClientID(.StockCageOwnerClientIDComboBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If

        ' The return reason list takes only the new-record flag; no custom method follows its
        ' selection.
        SCREENDATA.StockCageReturnReasonIDComboBox_CACHEITEM = APSV.DataLayer.ReturnReason.Get(.StockLocationID Is Nothing)
        If Not SCREENDATA.StockCageReturnReasonIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.StockCageReturnReasonIDComboBox_CACHEITEM, False, False)
        End If
        .StockCageReturnReasonIDComboBox.Initialize(SCREENDATA.StockCageReturnReasonIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONID, GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)
        If .StockLocationID IsNot Nothing Then
          .StockCageReturnReasonIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.STOCKCAGERETURNREASONID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .StockCageReturnReasonIDComboBox.SelectedValue = _cfg.SpawnParameters.StockCageReturnReasonID
        End If
        If .StockLocationID Is Nothing AndAlso .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
          ' For new records the gas regulator flag is looked up from the selected asset type's own
          ' record; existing records never assign it here.
          .IsGasRegulator = APSV.DataLayer.AssetType.Get(.AssetTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetType.Fields.ISGASREGULATOR, True)
        End If

        ' The asset model combo depends on asset type: with a type it is allowed and loaded for
        ' that type, without one it is marked ExplicitDeny and its list is not loaded, though the
        ' selection lines after it still run.
        If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
          .StockCageAssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ExplicitAllow
          SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_InclUnknown.Get(.AssetTypeIDComboBox.SelectedValue, .StockLocationID Is Nothing, CType(Nothing, Int32?))
          If Not SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM.Success Then
            Throw New ScreenDataException(SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM, False, False)
          End If
          .StockCageAssetModelIDComboBox.Initialize(SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM.Data, AssetModel_InclUnknown.Fields.ASSETMODELID, AssetModel_InclUnknown.Fields.ASSETMODELNAME)
        Else
          .StockCageAssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ExplicitDeny
        End If
        If .StockLocationID IsNot Nothing Then
          .StockCageAssetModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.STOCKCAGEASSETMODELID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .StockCageAssetModelIDComboBox.SelectedValue = _cfg.SpawnParameters.StockCageAssetModelID
        End If
        ' Only Nothing denies the asset status combo; a False repatriation value still loads the
        ' list, and that value is passed as the last filter argument.
        If .IsStockCageRepatriationCheckBox.IsChecked IsNot Nothing Then
          .StockCageAssetStatusIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ExplicitAllow
          SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM = APSV.DataLayer.AssetStatus.Get(CType(Nothing, Int32?), False, False, True, True, False, False, .IsStockCageRepatriationCheckBox.IsChecked)
          If Not SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM.Success Then
            Throw New ScreenDataException(SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM, False, False)
          End If
          .StockCageAssetStatusIDComboBox.Initialize(SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM.Data, AssetStatus.Fields.ASSETSTATUSID, AssetStatus.Fields.ASSETSTATUSNAME)
        Else
          .StockCageAssetStatusIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ExplicitDeny
        End If
        If .StockLocationID IsNot Nothing Then
          .StockCageAssetStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.STOCKCAGEASSETSTATUSID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .StockCageAssetStatusIDComboBox.SelectedValue = _cfg.SpawnParameters.StockCageAssetStatusID
        End If
        ' As with the other combos, SetRequiredIf is run for a preselected asset status on new
        ' records only.
        If .StockLocationID Is Nothing AndAlso .StockCageAssetStatusIDComboBox.SelectedValue IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(.StockCageAssetStatusIDComboBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If

        ' The service contract list needs both an asset type and a consignment client, and is
        ' filtered by both; if either is missing the combo is denied.
        If .AssetTypeIDComboBox.SelectedValue IsNot Nothing And .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then
          .StockCageServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ExplicitAllow
          SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(CType(Nothing, Int32?), .AssetTypeIDComboBox.SelectedValue, CType(Nothing, Int32?), .ConsignmentClientIDComboBox.SelectedValue, (.StockLocationID Is Nothing), False, False, False)
          If Not SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM.Success Then
            Throw New ScreenDataException(SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM, False, False)
          End If
          .StockCageServiceContractIDComboBox.Initialize(SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
        Else
          .StockCageServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ExplicitDeny
        End If
        If .StockLocationID IsNot Nothing Then
          .StockCageServiceContractIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.STOCKCAGESERVICECONTRACTID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .StockCageServiceContractIDComboBox.SelectedValue = _cfg.SpawnParameters.StockCageServiceContractID
        End If
        If .StockLocationID Is Nothing AndAlso .StockCageServiceContractIDComboBox.SelectedValue IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(.StockCageServiceContractIDComboBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If
        If .StockLocationID IsNot Nothing Then
          ' An existing record reads the warranty flag from its cached row; a new record with an
          ' asset status derives it from that status's row, fetched with all filter flags False.
          .IsAllCriticalFailWithWarranty = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(STOCKCAGESTOCKLOCATION.ISALLCRITICALFAILWITHWARRANTY, True)
        End If
        If .StockLocationID Is Nothing AndAlso .StockCageAssetStatusIDComboBox.SelectedValue IsNot Nothing Then
          .IsAllCriticalFailWithWarranty = APSV.DataLayer.AssetStatus.Get(.StockCageAssetStatusIDComboBox.SelectedValue, False, False, False, False, False, False, False).GetSingleValue(Of Boolean)(AssetStatus.Fields.ISALLCRITICALFAILWITHWARRANTY, True)
        End If
        If .StockLocationID IsNot Nothing Then
          ' Derived the same way as the warranty flag above, from the cached row or from the
          ' selected asset status.
          .IsCheckedInServiceContractReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(STOCKCAGESTOCKLOCATION.ISCHECKEDINSERVICECONTRACTREQ, True)
        End If
        If .StockLocationID Is Nothing AndAlso .StockCageAssetStatusIDComboBox.SelectedValue IsNot Nothing Then
          .IsCheckedInServiceContractReq = APSV.DataLayer.AssetStatus.Get(.StockCageAssetStatusIDComboBox.SelectedValue, False, False, False, False, False, False, False).GetSingleValue(Of Boolean)(AssetStatus.Fields.ISCHECKEDINSERVICECONTRACTREQ, True)
        End If
        ' This method never gives ClientID a value, it only clears it for uninitialised screens,
        ' so the model group list loads only if ClientID was set elsewhere. The filter also takes
        ' the current service contract, foreign asset, service contract Req and repatriation
        ' values, so it reflects the selections made above.
        If .AssetTypeIDComboBox.SelectedValue IsNot Nothing And .ClientID IsNot Nothing Then
          .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ExplicitAllow
          SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM = APSV.DataLayer.ModelGroup.Get(CType(Nothing, Int32?), .StockCageServiceContractIDComboBox.SelectedValue, .AssetTypeIDComboBox.SelectedValue, .ClientID, .IsStockCageForeignAssetCheckBox.IsChecked, .IsServiceContractReq, .IsStockCageRepatriationCheckBox.IsChecked, (.StockLocationID Is Nothing))
          If Not SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Success Then
            Throw New ScreenDataException(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM, False, False)
          End If
          .StockCageModelGroupIDComboBox.Initialize(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
        Else
          .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ExplicitDeny
        End If
        If .StockLocationID IsNot Nothing Then
          .StockCageModelGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(STOCKCAGESTOCKLOCATION.STOCKCAGEMODELGROUPID, True)
        End If
        If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .StockCageModelGroupIDComboBox.SelectedValue = _cfg.SpawnParameters.StockCageModelGroupID
        End If
        '
        ' ***********************************************
        ' **  '**** END SCREEN DATA POPULATE *****  **
        ' ***********************************************

        WFSV.IsSuppressEvents = False

        ' Cleared last so the values written by the refresh are not counted as user edits.
        IsDirty = False
      End With
    End Sub

#End Region

    ''' <summary>
    ''' Has an empty body, so calling it has no effect.
    ''' </summary>
    Public Sub SetControlInitialValues()
      ' Compare controls with original data... 
    End Sub

#Region "PRE SAVE CODE"

    ''' <summary>
    ''' Returns True to allow the save and False to stop it. Only the layer count is checked, and an
    ''' empty value passes; for example, with MinValue 1 a value of 0 adds one error and returns
    ''' False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields

        ' Collects every failed check so they can be shown together in one message.
        Dim errListPost As New List(Of String)


        If .LayerCountTextBox.Value IsNot Nothing AndAlso .LayerCountTextBox.Value < .LayerCountTextBox.MinValue Then
          errListPost.Add($"* No of Layers is less than the minimum value ({.LayerCountTextBox.MinValue})")
        End If

        ' Joins all errors with CRLF into a single OK box; with no errors nothing is shown.
        If errListPost.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, errListPost), False)
        End If

        Return (errListPost.Count = 0)
      End With

    End Function

#End Region

#Region "SAVE"

    ''' <summary>
    ''' Returns True only when the stored procedure succeeds; on failure the user sees the error
    ''' message and the dirty flag is left unchanged.
    ''' </summary>
    Public Function Main_Save() As Boolean
      Dim procresult As ProcResult
      With _cfg.Fields
        ' The sixteen arguments are positional and must stay in the procedure's parameter order;
        ' the cage's StockCageStockLocationID is passed, not StockLocationID, and is Nothing for a
        ' new record.
        procresult = APSV.DataLayer.StockLocation_AddStockCage.Execute(.ConsignmentClientIDComboBox.SelectedValue, .LayerCountTextBox.Value, .LocationIDComboBox.SelectedValue, .IsInternalCheckBox.IsChecked, .IsStockCageForeignAssetCheckBox.IsChecked, .StockCageAssetModelIDComboBox.SelectedValue, .StockCageAssetStatusIDComboBox.SelectedValue, .StockCageFailureCategoryIDComboBox.SelectedValue, .StockCageModelGroupIDComboBox.SelectedValue, .StockCageServiceContractIDComboBox.SelectedValue, .StockCageStockLocationID, .ParentStockLocationNameTextBox.Value, .AssetTypeIDComboBox.SelectedValue, .IsStockCageRepatriationCheckBox.IsChecked, .StockCageOwnerClientIDComboBox.SelectedValue, .StockCageReturnReasonIDComboBox.SelectedValue)
        If procresult.Success Then
          ' Storing the returned ID makes the next RefreshControls treat the screen as an existing
          ' record and read it back from the cache.
          .StockLocationID = procresult.ReturnValue
          IsDirty = False
        Else
          ' Non-validation failures are logged with the file path and method name before the
          ' message; validation failures are only shown to the user.
          If procresult.IsNotValidation Then
            '  A System Error has occurred. Please notify support with what you were doing and the following system message.
            MainForm.LogScreenProcResultError(procresult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_StockCage\StockLocation_StockCage.Editor\DataBinder.vb", "Main_Save")
          End If
          MessageBoxHelper.ShowOK(procresult.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Copied on success and failure alike, so the configuration always reflects the latest
        ' save attempt.
        _cfg.HasRowVersionValidation = procresult.HasRowVersionValidation
        Return procresult.Success
      End With
    End Function

#End Region

  End Class

End Namespace
