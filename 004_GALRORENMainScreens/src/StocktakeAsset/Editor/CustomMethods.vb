' Drives a stocktake asset editing screen, where scanning a serial number looks up an asset at the
' current stocktake stock location and then a stock cage or dispatch pallet is suggested for
' re-sorting it. Every method reads and writes the screen state held in the shared configuration's
' Fields, then hands off to its BusinessLogic to refresh state, permissions and the traffic light.
' The serial number validation fills the asset fields and then calls the suggestion routine and
' caption update, so those later steps rely on the asset fields being set first. Creating a
' location, taking a photo and saving all refresh the suggestion again. Closing the screen
' recalculates stocktake and dispatch order totals.
Imports RalnoRo.Reporting.Interfaces

Namespace StocktakeAsset.Editor
 ''' <summary>
 ''' Each public entry point returns an ICustomMethodResult: success, cancel, or an error built from
 ''' a failed data call. A failed data call aborts the method at that point, so any steps after it
 ''' do not run.
 ''' </summary>
 Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Initialisation"
  ''' <summary>
  ''' Shared screen configuration set once by the constructor; every method reaches its fields, data
  ''' binder and business logic through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Friend Sub New(config As Configuration)
   _cfg = config
  End Sub
#End Region

#Region "Post Initialise Method"
  ''' <summary>
  ''' Wires keyboard navigation and sets the initial captions. The whole method can be run more than
  ''' once without stacking handlers.
  ''' </summary>
  Friend Function PostInitialise() As Common.Structures.ICustomMethodResult
   With _cfg.Fields
    'Add ENTERPRESS
    '-----------------------------------------------------------------------------------------------------------------------------------------------
    RemoveHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    AddHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress

    RemoveHandler .AssetModelIDComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    AddHandler .AssetModelIDComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress

    RemoveHandler .ManufacturerIDComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    AddHandler .ManufacturerIDComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress

    RemoveHandler .BadgeClientIDComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    AddHandler .BadgeClientIDComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress

    RemoveHandler .LabelClientIDComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    AddHandler .LabelClientIDComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress

    RemoveHandler .ModuleSerialNoTextBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    AddHandler .ModuleSerialNoTextBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress

    RemoveHandler .ManufactureYearComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    AddHandler .ManufactureYearComboBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress

    RemoveHandler .ReSortParentStockLocationNameTextBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    AddHandler .ReSortParentStockLocationNameTextBox.EnterKeyPressed, AddressOf My.Forms.MainForm.SendTabKeyPress
    '-----------------------------------------------------------------------------------------------------------------------------------------------

    RemoveHandler .ReSortStockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
    AddHandler .ReSortStockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
   End With

   ' Captions depend on the dispatch pallet and stock cage flags, so they are set once here and
   ' set again after every asset lookup.
   UpdateCaptions()

   Return New Common.Structures.CustomMethodSuccess
  End Function
#End Region

#Region "AssetSerialNoTextBox_Validated Method"
  ''' <summary>
  ''' Resolves the scanned serial to a single asset row and loads it into the screen. The outcome
  ''' depends on how many rows the search finds: none, exactly one, or several, and with several the
  ''' user picks one in a selector dialog. The Not-Found path returns early, which skips the caption
  ''' update, the location suggestion and the permission refresh that the other paths run.
  ''' </summary>
  Friend Function AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
   With _cfg.Fields
    ' Resets every asset-derived field and requirement flag first. This keeps a previous scan's
    ' values from surviving when the new serial is empty, not found, or cancelled.
    .AssetID = Nothing
    .StocktakeItemStatusID = Nothing
    .AssetStatusID = Nothing
    .LocationID = Nothing
    .IsStockLayerRequired = False
    .AssetTypeID = Nothing
    .HasCheckInPhoto = False
    .HasModuleSerialNo = False
    .IsAssetModelReq = False
    .IsBadgeClientReq = False
    .IsCompositeModuleSerialNoReq = False
    .IsLabelClientReq = False
    .IsManufacturerSerialNoReq = False
    .IsModuleSerialNoReq = False

    .AssetModelIDComboBox.SelectedValue = Nothing
    .AssetStatusNameTextBox.Value = Nothing
    .ModelGroupNameTextBox.Value = Nothing
    .CriticalFailureCategoryNameTextBox.Value = Nothing
    .BadgeClientIDComboBox.SelectedValue = Nothing
    .ConsignmentClientNameTextBox.Value = Nothing
    .ParentStockLocationFullNameTextBox.Value = Nothing
    .LabelClientIDComboBox.SelectedValue = Nothing
    .ManufacturerIDComboBox.SelectedValue = Nothing
    .ManufacturerSerialNoTextBox.Value = Nothing
    .ManufactureYearComboBox.SelectedValue = Nothing
    .ModuleSerialNoTextBox.Value = Nothing
    .CompositeOwnerClientNameTextBox.Value = Nothing
    .WorkflowTypeNameTextBox.Value = Nothing
    .ServiceContractID = Nothing
    .ServiceContractNameTextBox.Value = Nothing
    .StockLocationFullNameTextBox.Value = Nothing
    .ReSortParentStockLocationNameTextBox.Value = Nothing
    .ReSortStockLayerStockLocationNameTextBox.Value = Nothing
    .IsDispatchLayer = False
    .IsStockLayer = False
    .IsInternalStockCageReq = False

    ' An empty serial skips the search but still reaches the business logic refresh below, so the
    ' cleared state is shown.
    If .AssetSerialNoTextBox.Value IsNot Nothing Then
     Dim _tab As DataTable

     ' The search is scoped to the current stocktake stock location, so the same serial held
     ' elsewhere does not match here.
     Dim _res_search As GALROREN.Common.DAL.Framework.CacheItem = Helpers.APSV.DataLayer.Asset_StockTakeSearch.Get(.StocktakeStockLocationID, .AssetSerialNoTextBox.Value, Nothing)
     If _res_search.Success = False Then
      Return New Common.Structures.CustomMethodError(_res_search)
     ElseIf _res_search.IsEmpty Then

      ' Besides the status, the only other value set on this path is the traffic light, and the
      ' method returns before the shared refresh calls further down.
      .StocktakeItemStatusID = 4 'Not-Found

      _cfg.BusinessLogic.StocktakeItemStatusID_TextChanged(sender, e)
      _cfg.BusinessLogic.ApplyTrafficLight()

      Return New Common.Structures.CustomMethodSuccess
     ElseIf _res_search.IsSingleRow = False Then

      ' Several matches open the selector dialog, pre-filled with the same search text and
      ' location, so the user can choose which asset was scanned.
      Dim _res_open As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
       GetType(Asset_StocktakeSimple.Selector.Configuration),
       New Asset_StocktakeSimple.Selector.SpawnParameters With {
        .Search = _cfg.Fields.AssetSerialNoTextBox.Value,
        .StocktakeStockLocationID = _cfg.Fields.StocktakeStockLocationID
        }
      )

      Dim _fld_selector As Asset_StocktakeSimple.Selector.Fields = _res_open.Fields

      ' A dialog result of 2 abandons the lookup with Cancel, leaving the fields cleared. Any
      ' other result takes the selected AssetID.
      If _res_open.Result <> 2 Then
       .AssetID = _fld_selector.AssetID
      Else
       Return New Common.Structures.CustomMethodCancel
      End If

      ' Narrows the original search rows to the chosen asset. Anything other than exactly one
      ' surviving row returns a single-row error rather than guessing.
      _tab = Helpers.GeneralHelpers.Filter(_res_search.Data, GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ASSETID, .AssetID)
      If Helpers.GeneralHelpers.IsSingleRow(_tab) Then 'Successfully filtered result - only one row that matches the selected AssetID.
       ' Jumps past the next assignment so that _tab keeps the filtered rows instead of being
       ' overwritten with the full result.
       GoTo FillData
      Else
       Return New Common.Structures.CustomMethodSingleRowDataError(_res_search)
      End If
     End If

     ' Reached only when the search returned exactly one row, so row 0 is that asset.
     _tab = _res_search.Data
FillData:
     .AssetID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ASSETID)
     .StocktakeItemStatusID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.STOCKTAKEITEMSTATUSID)
     .AssetStatusID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ASSETSTATUSID)
     .LocationID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.LOCATIONID)
     .AssetTypeID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ASSETTYPEID)
     .AssetTypeNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ASSETTYPENAME)
     .AssetStatusNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ASSETSTATUSNAME)
     .ModelGroupNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.MODELGROUPNAME)
     .CriticalFailureCategoryNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.CRITICALFAILURECATEGORYNAME)
     .BadgeClientIDComboBox.SelectedValue = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.BADGECLIENTID)
     .ConsignmentClientID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.CONSIGNMENTCLIENTID)
     .ConsignmentClientNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.CONSIGNMENTCLIENTNAME)
     .ParentStockLocationFullNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.PARENTSTOCKLOCATIONFULLNAME)
     .LabelClientIDComboBox.SelectedValue = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.LABELCLIENTID)
     .ManufacturerIDComboBox.SelectedValue = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.MANUFACTURERID)
     .ManufacturerSerialNoTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.MANUFACTURERSERIALNO)
     .ManufactureYearComboBox.SelectedValue = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.MANUFACTUREYEAR)
     .ModuleSerialNoTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.MODULESERIALNO)
     .CompositeOwnerClientNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.COMPOSITEOWNERCLIENTNAME)
     .WorkflowTypeNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.WORKFLOWTYPENAME)
     .WorkflowTypeTrafficlightID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.WORKFLOWTYPETRAFFICLIGHTID)
     .ServiceContractID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.SERVICECONTRACTID)
     .ServiceContractNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.SERVICECONTRACTNAME)
     .StockLocationFullNameTextBox.Value = _tab.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.STOCKLOCATIONFULLNAME)
     .HasCheckInPhoto = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.HASCHECKINPHOTO)
     .DispatchOrderID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.DISPATCHORDERID)
     .DispatchOrderNoTextBox.Value = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.DISPATCHORDERNO)
     .DispatchOrderAvailableToProcessByUID = _tab.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.DISPATCHORDERAVAILABLETOPROCESSBYUID)
     .IsGasRegulator = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISGASREGULATOR)
     .IsAllFoundInAssetAudit = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISALLFOUNDINASSETAUDIT)
     .IsAllInvalidAsset = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISALLINVALIDASSET)
     .IsForeignAsset = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISFOREIGNASSET)
     .IsDispatchLayer = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISDISPATCHLAYER)
     .IsInternalStockCageReq = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISINTERNALSTOCKCAGEREQ)

     ' The asset type handler runs before the model combo is assigned from the search data.
     _cfg.BusinessLogic.AssetTypeID_TextChanged(sender, e)
     .AssetModelIDComboBox.SelectedValue = _res_search.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ASSETMODELID)

     ' Requirement flags are loaded only when the status has a value other than 4 or 5. Otherwise
     ' they keep the False values from the reset, so for status 4 IsStockLayerRequired stays False
     ' and no field becomes mandatory.
     If .StocktakeItemStatusID.HasValue AndAlso .StocktakeItemStatusID <> 4 AndAlso Not .StocktakeItemStatusID = 5 Then
      .IsStockLayerRequired = True

      .HasModuleSerialNo = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.HASMODULESERIALNO)
      .IsAssetModelReq = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISASSETMODELREQ)
      .IsBadgeClientReq = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISBADGECLIENTREQ)
      .IsCompositeModuleSerialNoReq = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISCOMPOSITEMODULESERIALNOREQ)
      .IsLabelClientReq = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISLABELCLIENTREQ)
      .IsManufacturerSerialNoReq = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISMANUFACTURERSERIALNOREQ)
      .IsModuleSerialNoReq = _tab.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.Fields.ISMODULESERIALNOREQ)
     End If
    End If

    ' These handlers run on both the empty-serial path and the found-asset path, so control states
    ' always follow the freshly set flags.
    _cfg.BusinessLogic.StocktakeItemStatusID_TextChanged(sender, e)
    _cfg.BusinessLogic.AssetStatusID_TextChanged(sender, e)
    _cfg.BusinessLogic.IsStockLayerRequired_TextChanged(sender, e)
    _cfg.BusinessLogic.IsAssetModelReq_TextChanged(sender, e)
    _cfg.BusinessLogic.IsBadgeClientReq_TextChanged(sender, e)
    _cfg.BusinessLogic.IsLabelClientReq_TextChanged(sender, e)
    _cfg.BusinessLogic.IsManufacturerSerialNoReq_TextChanged(sender, e)
    _cfg.BusinessLogic.IsCompositeModuleSerialNoReq_TextChanged(sender, e)
    _cfg.BusinessLogic.IsAllFoundInAssetAudit_TextChanged(sender, e)
   End With

   UpdateCaptions()
   _cfg.BusinessLogic.ApplyTrafficLight()

   ' The result of the suggestion refresh is not checked here, so a failed lookup there still lets
   ' validation finish with success.
   SetSuggestedStockLocationName(Nothing, Nothing)

   _cfg.BusinessLogic.RefreshState()
   _cfg.BusinessLogic.Main_RefreshControlPermissions(Nothing, Nothing)

   With _cfg.Fields
    ' `<> True` also matches an unset checkbox value. The photo capture is therefore started
    ' automatically for asset audit items that have no photo yet.
    If .IsAllFoundInAssetAudit = True AndAlso .HasStocktakeAssetFileCheckBox.IsChecked <> True Then
     .Main_AddPhotoButton.ButtonControl.PerformClick()
    End If
   End With

   Return New Common.Structures.CustomMethodSuccess
  End Function
#End Region

#Region "Main_PostSave Method"
  ''' <summary>
  ''' After a save, checks whether the last audit or invalid asset has been re-sorted from this
  ''' location, and may close the screen. It then marks the asset's dispatch order as updated.
  ''' </summary>
  Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As Common.Structures.ICustomMethodResult
   With _cfg.Fields
    ' The counts are re-read after the save, so they already reflect the item just re-sorted.
    If .IsAllFoundInAssetAudit = True Then
     Dim _res_stocktakeStockLocation As GALROREN.Common.DAL.Framework.CacheItem = Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.Get(.StocktakeStockLocationID)
     If _res_stocktakeStockLocation.Success = False Then
      Return New Common.Structures.CustomMethodError(_res_stocktakeStockLocation)
     ElseIf _res_stocktakeStockLocation.IsSingleRow = False Then
      Return New Common.Structures.CustomMethodSingleRowDataError(_res_stocktakeStockLocation)
     End If

     ' The prompt appears only when no audit assets remain pending but other assets do. For
     ' example, with audit pending 0 and total pending 3 the user is asked, and answering No
     ' closes the screen. With total pending 0, nothing is asked.
     If _res_stocktakeStockLocation.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGINASSETAUDITCOUNT) = 0 AndAlso
      _res_stocktakeStockLocation.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGCOUNT) > 0 AndAlso
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo($"All Audit Assets have been re-sorted from this Stock Cage.{vbCrLf}{vbCrLf}Do you want to continue re-sorting the remaining Asset(s)?", False) = vbNo Then

      RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
     End If
    End If

    ' Same check as above for invalid assets. If both flags are set, both prompts can appear one
    ' after the other.
    If .IsAllInvalidAsset = True Then
     Dim _res_stocktakeStockLocation As GALROREN.Common.DAL.Framework.CacheItem = Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.Get(.StocktakeStockLocationID)
     If _res_stocktakeStockLocation.Success = False Then
      Return New Common.Structures.CustomMethodError(_res_stocktakeStockLocation)
     ElseIf _res_stocktakeStockLocation.IsSingleRow = False Then
      Return New Common.Structures.CustomMethodSingleRowDataError(_res_stocktakeStockLocation)
     End If

     If _res_stocktakeStockLocation.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGINVALIDASSETCOUNT) = 0 AndAlso
      _res_stocktakeStockLocation.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.Fields.PENDINGCOUNT) > 0 AndAlso
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo($"All Invalid Assets have been re-sorted from this Dispatch Pallet.{vbCrLf}{vbCrLf}Do you want to continue re-sorting the remaining Asset(s)?", False) = vbNo Then

      RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
     End If
    End If

    ' Runs only when the loaded asset belongs to a dispatch order. A failure here is returned as
    ' an error even though the save itself has already happened.
    If .DispatchOrderID IsNot Nothing Then
     Dim _res_dispatchOrder_IsUpdated As GALROREN.Common.DAL.Framework.ProcResult = Helpers.APSV.DataLayer.DispatchOrder_IsUpdated.Execute(.DispatchOrderID)
     If _res_dispatchOrder_IsUpdated.Success = False Then Return New Common.Structures.CustomMethodError(_res_dispatchOrder_IsUpdated)
    End If

   End With
   Return New Common.Structures.CustomMethodSuccess
  End Function
#End Region

#Region "AssetModelIDComboBox_SelectedValueChanged Method"
  ''' <summary>
  ''' Recomputes whether a composite module serial is required, looks up the model group for the
  ''' chosen model, and refreshes the suggested location, since that suggestion depends on the
  ''' model.
  ''' </summary>
  Friend Function AssetModelIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
   With _cfg.Fields

    ' Composite is required only when a module serial is required and the asset has one. For
    ' example, required True with has False gives False, and required False always gives False.
    If .IsModuleSerialNoReq = True Then
     If .HasModuleSerialNo = True Then
      .IsCompositeModuleSerialNoReq = True
     Else
      .IsCompositeModuleSerialNoReq = False
     End If
    Else
     .IsCompositeModuleSerialNoReq = False
    End If
    _cfg.BusinessLogic.IsCompositeModuleSerialNoReq_TextChanged(sender, e)

    If .AssetModelIDComboBox.SelectedValue IsNot Nothing Then
     ' The model group is resolved using the asset's contract, consignment client and foreign
     ' flag. Both an empty result and a multi-row result clear the group name instead of raising
     ' an error.
     Dim _res_modelGroup As GALROREN.Common.DAL.Framework.CacheItem = Helpers.APSV.DataLayer.ModelGroup.Get(.AssetModelIDComboBox.SelectedValue, .ServiceContractID, Nothing, .ConsignmentClientID, .IsForeignAsset, False, False, False)
     If _res_modelGroup.Success = False Then
      Return New Common.Structures.CustomMethodError(_res_modelGroup)
     ElseIf _res_modelGroup.IsSingleRow Then
      .ModelGroupNameTextBox.Value = _res_modelGroup.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.ModelGroup.Fields.MODELGROUPNAME)
     Else
      .ModelGroupNameTextBox.Value = Nothing
     End If
    Else
     .ModelGroupNameTextBox.Value = Nothing
    End If

    SetSuggestedStockLocationName(sender, e)

    _cfg.BusinessLogic.RefreshState()
    _cfg.BusinessLogic.Main_RefreshControlPermissions(Nothing, Nothing)
   End With
   Return New Common.Structures.CustomMethodSuccess
  End Function
#End Region

#Region "Main_AddStockLocationButton_Click Method"
  ''' <summary>
  ''' Creates a new stock cage or dispatch pallet, but only when no suggestion exists. With a
  ''' suggested location already set, the method does nothing and returns success.
  ''' </summary>
  Friend Function Main_AddStockLocationButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
   With _cfg.Fields
    Dim _errorMsg As String = Nothing
    ' Dispatch pallet wording and procedures apply only when the re-sort flag is set and a
    ' processing user is present. The same test picks the procedure and the printed label below.
    Dim _stockLocationTypeText As String = If((.IsDispatchPalletAssetWithReSort = True AndAlso .DispatchOrderAvailableToProcessByUID IsNot Nothing), "Dispatch Pallet", "Stock Cage")

    If .SuggestedStockLocationID Is Nothing Then

     ' Builds a list of the missing inputs. If both are missing, the message names the parent
     ' location label and then 'No of Layers', each on its own line.
     If .SuggestedParentStockLocationFullNameTextBox.Value Is Nothing Then _errorMsg = $"* '{.SuggestedParentStockLocationFullNameTextBox_Label.Caption}'{vbCrLf}"
     If .LayerCountTextBox.Value Is Nothing Then _errorMsg &= "* 'No of Layers'"

     If _errorMsg IsNot Nothing Then
      _errorMsg = $"Please enter the following information for the new {_stockLocationTypeText}:{vbCrLf}" & _errorMsg
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_errorMsg, False)
      Return New Common.Structures.CustomMethodCancel
     Else
      Dim _res_AddStockLocation As GALROREN.Common.DAL.Framework.ProcResult

      If .IsDispatchPalletAssetWithReSort = True AndAlso .DispatchOrderAvailableToProcessByUID IsNot Nothing Then
       _res_AddStockLocation = Helpers.APSV.DataLayer.StockLocation_AddDispatchPallet.Execute(.DispatchOrderID, .LayerCountTextBox.Value, .LocationID, .SuggestedParentStockLocationFullNameTextBox.Value, Nothing, Nothing)
      Else
       _res_AddStockLocation = Helpers.APSV.DataLayer.StockLocation_GenerateStockCage.Execute(.AssetID, Nothing, .AssetModelIDComboBox.SelectedValue, Nothing, Nothing, .HasCheckInPhoto, .LayerCountTextBox.Value, .LocationID, .SuggestedParentStockLocationFullNameTextBox.Value, Nothing, Nothing, Nothing, Nothing, Nothing)
      End If

      ' The suggestion is refreshed before the create result is examined. On success this picks up
      ' the new location's ID for the label print; on a duplicate-key failure it shows whether an
      ' existing match now fills the suggestion. A failure in this refresh is returned even when
      ' the create succeeded.
      Dim _suggestedNameResult As Common.Structures.ICustomMethodResult = SetSuggestedStockLocationName(sender, e)
      If (_suggestedNameResult.Success = False) Then Return _suggestedNameResult

      If _res_AddStockLocation.Success = False Then
       ' A duplicate-key error is detected by text inside the database message. A change to that
       ' message or to the index name would send it to the generic error branch instead.
       If _res_AddStockLocation.ErrorMessage.Contains("Cannot insert duplicate key row in object 'dbo.StockLocation' with unique index 'IX_StockLocation'") Then
        If .SuggestedStockLocationID Is Nothing Then
         _errorMsg = $"An error occurred while creating a new {_stockLocationTypeText}. Please try again"
         Return New Common.Structures.CustomMethodError(_errorMsg)
        Else
         _errorMsg = $"An existing {_stockLocationTypeText} was found which matches your requirements. Please use this Suggested {_stockLocationTypeText} instead"
         Return New Common.Structures.CustomMethodError(_errorMsg)
        End If
       Else
        Return New Common.Structures.CustomMethodError(_res_AddStockLocation)
       End If
      Else
       ' A label is printed only when the refreshed suggestion found the location. Otherwise the
       ' create still succeeds but nothing is printed.
       If .SuggestedStockLocationID IsNot Nothing Then

        If .IsDispatchPalletAssetWithReSort = True AndAlso .DispatchOrderAvailableToProcessByUID IsNot Nothing Then
         PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_DispatchPallet.Custom.Report(.SuggestedStockLocationID, Nothing), Nothing)
        Else
         PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_StockCage.Custom.Report(.SuggestedStockLocationID, Nothing), Nothing)
        End If
       End If
      End If
     End If
    End If
   End With

   Return New Common.Structures.CustomMethodSuccess
  End Function
#End Region

#Region "Main_AddPhotoButton_Click Method"
  ''' <summary>
  ''' Captures a photo, uploads it, marks the item as having a photo, and moves focus to the view
  ''' button.
  ''' </summary>
  Friend Function Main_AddPhotoButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
   With _cfg.Fields
    ' Both photo buttons are denied while the camera is open, which keeps the capture from being
    ' started again. They are re-enabled on error, on cancel, and after a successful upload.
    SetPhotoButtonRuntimePermission(True)
    Dim _res As CameraHelper.CameraCaptureResult = CameraHelper.CameraCapture(CameraHelper.CaptureType.Photo)
    If Not _res.Success Then
     SetPhotoButtonRuntimePermission(False)
     Return New Common.Structures.CustomMethodError(_res.ErrorMessage)
    End If
    If _res.IsCancelled Then
     SetPhotoButtonRuntimePermission(False)
     Return New Common.Structures.CustomMethodCancel
    End If

    ' The returned FileRefID is kept in the fields, and the checkbox is ticked. That tick is what
    ' stops the automatic capture during serial validation from firing again for this item.
    Dim _res_UploadFile As Common.Helpers.FileUploadHelperResult = Common.Helpers.FileUploadHelper.UploadFile(_res.FilePath, 10, Nothing, "Stocktake Asset Photo", Nothing, True, Nothing)
    If _res_UploadFile.IsCriticalError Then
     Return New Common.Structures.CustomMethodError($"An error occurred while uploading the file, please try again.")
    Else
     .FileRefID = _res_UploadFile.FileRefID
     .HasStocktakeAssetFileCheckBox.IsChecked = True
     SetPhotoButtonRuntimePermission(False)

     ' The suggestion is refreshed because the stock cage lookup takes HasCheckInPhoto as an
     ' input, which may change with the new photo.
     Dim _suggestedNameResult As Common.Structures.ICustomMethodResult = SetSuggestedStockLocationName(sender, e)
     If (_suggestedNameResult.Success = False) Then Return _suggestedNameResult

     _cfg.BusinessLogic.RefreshState()
     _cfg.SelectNextControl(_cfg.Fields.Main_ViewPhotoButton, True)

     Return New Common.Structures.CustomMethodSuccess
    End If
   End With
  End Function
#End Region

#Region "ReSortParentStockLocationNameTextBox_Validated Method"
  ''' <summary>
  ''' For gas regulators only, looks up the entered stock cage. A non-internal cage gets layer 1 and
  ''' is saved straight away, while an internal cage leaves the layer for the user to enter.
  ''' </summary>
  Friend Function ReSortParentStockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
   With _cfg.Fields
    If .IsGasRegulator = True AndAlso .ReSortParentStockLocationNameTextBox.Value IsNot Nothing Then
     Dim _res_stockLocation_StockCageSearch As GALROREN.Common.DAL.Framework.CacheItem = Helpers.APSV.DataLayer.StockLocation_StockCageSearch.Get(.ReSortParentStockLocationNameTextBox.Value, Nothing)
     If _res_stockLocation_StockCageSearch.Success = False Then Return New Common.Structures.CustomMethodError(_res_stockLocation_StockCageSearch)
     ' No match leaves everything unchanged, and several matches return a single-row error. Only a
     ' unique match is used.
     If _res_stockLocation_StockCageSearch.IsEmpty = False AndAlso _res_stockLocation_StockCageSearch.IsSingleRow = False Then
      Return New Common.Structures.CustomMethodSingleRowDataError(_res_stockLocation_StockCageSearch)
     ElseIf _res_stockLocation_StockCageSearch.IsEmpty = False Then
      .ReSortParentStockLocationName_IsInternal = _res_stockLocation_StockCageSearch.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_StockCageSearch.Fields.ISINTERNAL)

      _cfg.BusinessLogic.RefreshState()

      If .ReSortParentStockLocationName_IsInternal = False Then
       .ReSortStockLayerStockLocationNameTextBox.Value = 1
       ' Setting the layer to 1 before saving means the save carries a layer value without the
       ' user typing one.
       _cfg.BusinessLogic.MainSaveButton_Click(sender, e)
      Else
       .ReSortStockLayerStockLocationNameTextBox.Value = Nothing
      End If
     End If
    End If

    Return New Common.Structures.CustomMethodSuccess
   End With
  End Function
#End Region

#Region "SetSuggestedStockLocationName Method"
  ''' <summary>
  ''' Fills the suggested location ID, name, parent and layer count from one of three lookups: the
  ''' stocktake location's temporary cage, a dispatch pallet for the order, or a stock cage matched
  ''' to the asset. It then refreshes state.
  ''' </summary>
  Private Function SetSuggestedStockLocationName(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
   With _cfg.Fields
    ' When an internal stock cage is required, the suggestion fields keep their current values,
    ' and even the state refresh at the end is skipped.
    If .IsInternalStockCageReq = True Then
     Return New Common.Structures.CustomMethodSuccess
    End If

    ' Without re-sort, the temporary cage for this stocktake location must exist as exactly one
    ' row. Its name also pre-fills the re-sort cage field.
    If .IsStockCageAssetWithoutReSort = True Then
     Dim _res_stocktakeStockLocation_TempStockCageStockLocationID As GALROREN.Common.DAL.Framework.CacheItem = Helpers.APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.Get(.StocktakeStockLocationID)
     If _res_stocktakeStockLocation_TempStockCageStockLocationID.Success = False Then
      Return New Common.Structures.CustomMethodError(_res_stocktakeStockLocation_TempStockCageStockLocationID)
     ElseIf _res_stocktakeStockLocation_TempStockCageStockLocationID.IsSingleRow = False Then
      Return New Common.Structures.CustomMethodSingleRowDataError(_res_stocktakeStockLocation_TempStockCageStockLocationID)
     End If

     .SuggestedStockLocationID = _res_stocktakeStockLocation_TempStockCageStockLocationID.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.Fields.STOCKCAGESTOCKLOCATIONID)
     .SuggestedStockLocationNameTextBox.Value = _res_stocktakeStockLocation_TempStockCageStockLocationID.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.Fields.STOCKCAGESTOCKLOCATIONNAME)
     .SuggestedParentStockLocationFullNameTextBox.Value = _res_stocktakeStockLocation_TempStockCageStockLocationID.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.Fields.PARENTSTOCKLOCATIONFULLNAME)
     .LayerCountTextBox.Value = _res_stocktakeStockLocation_TempStockCageStockLocationID.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.Fields.LAYERCOUNT)

     .ReSortParentStockLocationNameTextBox.Value = _res_stocktakeStockLocation_TempStockCageStockLocationID.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.Fields.STOCKCAGESTOCKLOCATIONNAME)
    Else
     Dim _res_suggested As GALROREN.Common.DAL.Framework.CacheItem

     If .IsDispatchPalletAssetWithReSort = True AndAlso .DispatchOrderAvailableToProcessByUID IsNot Nothing Then
      _res_suggested = Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.Get(.AssetID, .DispatchOrderID, Nothing, Nothing)
     Else
      _res_suggested = Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.Get(.AssetID, .HasCheckInPhoto, .AssetModelIDComboBox.SelectedValue, Nothing)
     End If

     If _res_suggested.Success Then
      ' Several suggestions are an error, while no suggestion clears the fields so the user can
      ' create a new location.
      If _res_suggested.IsEmpty = False AndAlso _res_suggested.IsSingleRow = False Then
       Return New Common.Structures.CustomMethodSingleRowDataError(_res_suggested)
      ElseIf _res_suggested.IsEmpty = False Then

       If .IsDispatchPalletAssetWithReSort = True AndAlso .DispatchOrderAvailableToProcessByUID IsNot Nothing Then
        .SuggestedStockLocationID = _res_suggested.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_SuggestedDispatchPallet.Fields.DISPATCHPALLETSTOCKLOCATIONID)
        .SuggestedStockLocationNameTextBox.Value = _res_suggested.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StockLocation_SuggestedDispatchPallet.Fields.DISPATCHPALLETSTOCKLOCATIONNAME)
        .SuggestedParentStockLocationFullNameTextBox.Value = _res_suggested.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StockLocation_SuggestedDispatchPallet.Fields.PARENTSTOCKLOCATIONFULLNAME)
        .LayerCountTextBox.Value = _res_suggested.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_SuggestedDispatchPallet.Fields.LAYERCOUNT)
       Else
        .SuggestedStockLocationID = _res_suggested.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONID)
        .SuggestedStockLocationNameTextBox.Value = _res_suggested.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONNAME)
        .SuggestedParentStockLocationFullNameTextBox.Value = _res_suggested.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.PARENTSTOCKLOCATIONFULLNAME)
        .LayerCountTextBox.Value = _res_suggested.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.LAYERCOUNT)
       End If
      Else
       .SuggestedStockLocationID = Nothing
       .SuggestedStockLocationNameTextBox.Value = Nothing
       .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
       .ReSortParentStockLocationNameTextBox.Value = Nothing
       ' With no suggestion, layer count defaults to 1 for gas regulators and for the dispatch
       ' pallet path, and is cleared otherwise. For example, a gas regulator with nothing
       ' suggested gets 1.
       If .IsGasRegulator <> True AndAlso Not (.IsDispatchPalletAssetWithReSort = True AndAlso .DispatchOrderAvailableToProcessByUID IsNot Nothing) Then
        .LayerCountTextBox.Value = Nothing
       Else
        .LayerCountTextBox.Value = 1
       End If
      End If
     Else
      Return New Common.Structures.CustomMethodError(_res_suggested)
     End If
    End If

    _cfg.BusinessLogic.RefreshState()
    Return New Common.Structures.CustomMethodSuccess
   End With
  End Function
#End Region

#Region "SaveButtonClick Method"
  ''' <summary>
  ''' Its KeyEventArgs signature matches the EnterKeyPressed handler wired in PostInitialise. It
  ''' clicks Save only when there are unsaved changes, so Enter on a clean form does nothing.
  ''' </summary>
  Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
   With _cfg.Fields
    If _cfg.DataBinder.IsDirty Then
     .MainSaveButton.ButtonControl.PerformClick()
    End If
   End With
  End Sub
#End Region

#Region "ScreenClosed Method"
  ''' <summary>
  ''' Recalculates totals when the screen closes. With no StocktakeID it does no work and returns
  ''' Cancel.
  ''' </summary>
  Friend Function ScreenClosed() As Common.Structures.ICustomMethodResult
   With _cfg.Fields

    If .StocktakeID IsNot Nothing Then
     ' Stocktake totals run first, and a failure there stops the method before the dispatch order
     ' totals are calculated.
     Dim _res_stocktake_CalcTotals As GALROREN.Common.DAL.Framework.ProcResult = Helpers.APSV.DataLayer.Stocktake_CalcTotals.Execute(.StocktakeID, False, Nothing)
     If _res_stocktake_CalcTotals.Success = False Then
      Return New Common.Structures.CustomMethodError(_res_stocktake_CalcTotals)
     End If

     ' Called with no order ID, so it is not tied to any one dispatch order, unlike the per-order
     ' update done after a save.
     Dim _res_dispatchOrder_CalcTotals As GALROREN.Common.DAL.Framework.ProcResult = Helpers.APSV.DataLayer.DispatchOrder_CalcTotals.Execute(Nothing, True, Nothing)
     If _res_dispatchOrder_CalcTotals.Success = False Then
      Return New Common.Structures.CustomMethodError(_res_dispatchOrder_CalcTotals)
     End If
     Return New Common.Structures.CustomMethodSuccess
    End If

    Return New Common.Structures.CustomMethodCancel
   End With
  End Function
#End Region

#Region "SetPhotoButtonRuntimePermission Method"
  ''' <summary>
  ''' Sets both photo buttons together. True denies access, and False, the default, grants full
  ''' control. Both always share the same state.
  ''' </summary>
  Private Sub SetPhotoButtonRuntimePermission(Optional isAccessDenied As Boolean = False)
   With _cfg.Fields
    ' A runtime permission is used here rather than a change to Enabled, so the permission refresh
    ' applies it together with the screen's other rules.
    Dim _permissionType As RalnoRo.WinForms.Security.PermissionType = If(isAccessDenied, RalnoRo.WinForms.Security.PermissionType.AccessDenied, RalnoRo.WinForms.Security.PermissionType.FullControl)

    .Main_AddPhotoButton.ControlPermissions.RuntimePermissionType = _permissionType
    .Main_ViewPhotoButton.ControlPermissions.RuntimePermissionType = _permissionType

   End With
  End Sub
#End Region

#Region "UpdateCaptions Method"
  ''' <summary>
  ''' Sets label and button text for either the dispatch pallet or the stock cage variant of the
  ''' screen.
  ''' </summary>
  Private Sub UpdateCaptions()
   With _cfg.Fields

    ' This label tests only the re-sort flag, while the block below also needs a processing user.
    ' With the flag set and no user, the label reads "Stocktake Dispatch Pallet Ref:" but the
    ' button reads "Create New Stock Cage".
    If .IsDispatchPalletAssetWithReSort = True Then
     .StockLocationNameTextBox_Label.Caption = "Stocktake Dispatch Pallet Ref:"
    Else
     .StockLocationNameTextBox_Label.Caption = "Stocktake Stock Cage Ref:"
    End If

    If .IsDispatchLayer = True Then
     .StockLocationFullNameTextBox_Label.Caption = "Expected Dispatch Pallet Ref & Layer:"
    Else
     .StockLocationFullNameTextBox_Label.Caption = "Expected Stock Cage Ref & Layer:"
    End If

    If Not (.IsDispatchPalletAssetWithReSort = True AndAlso .DispatchOrderAvailableToProcessByUID IsNot Nothing) Then
     .Main_AddStockLocationButton.Caption = "Create New Stock Cage"
     .ReSortParentStockLocationNameTextBox_Label.Caption = "Stock Cage Ref: *"
     .SuggestedParentStockLocationFullNameTextBox_Label.Caption = "Stock Location/Handling Unit:"

     ' Within the stock cage variant, the suggested label shows whether the suggestion came from
     ' the temporary cage or from a re-sort match.
     If .IsStockCageAssetWithoutReSort = True Then
      .SuggestedStockLocationNameTextBox_Label.Caption = "Temporary Stock Cage Ref:"
     Else
      .SuggestedStockLocationNameTextBox_Label.Caption = "Suggested Re-Sort Stock Cage Ref:"
     End If
    Else
     .Main_AddStockLocationButton.Caption = "Create New Dispatch Pallet"
     .ReSortParentStockLocationNameTextBox_Label.Caption = "Dispatch Pallet Ref: *"
     .SuggestedParentStockLocationFullNameTextBox_Label.Caption = "Stock Location:"
     .SuggestedStockLocationNameTextBox_Label.Caption = "Suggested Re-Sort Dispatch Pallet Ref:"
    End If

   End With
  End Sub
#End Region

 End Class
End Namespace
