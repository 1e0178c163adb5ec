' Loads a sales order line and its lookup lists into the editor's fields, and writes the edited
' values back through the data layer. RefreshControls resets the fields on a first load and calls
' LoadScreenData to put the record in SCREENDATA.CacheItem. It then fills each combo box from a
' lookup query and selects the record's stored value. Combo boxes are filled in dependency order:
' asset models are filtered by the selected asset type, manufacturers by the selected model, and
' service contracts by type, order and model. Main_PreSave reports whether saving may go ahead,
' and Main_Save sends every field in one call and keeps the returned line ID.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine.Editor

  Public Class DataBinder

    ''' <summary>
    ''' Shared editor configuration holding the field controls, spawn parameters and the
    ''' initialisation and abort flags that every method here reads or writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after RefreshControls and after a successful save; nothing in this class sets it
    ''' True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#Region "Screen Level"

    ''' <summary>
    ''' Fetches the line only when an ID is present. A failed query, or a result that is not a
    ''' single row, raises ScreenDataException, whose second flag is True only for the row-count
    ''' case. With no ID the cache is cleared so a new line starts blank.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .SalesOrderLineID.HasValue Then
          Dim item As CacheItem = APSV.DataLayer.SalesOrderLine.Get(.SalesOrderLineID, Nothing)
          If Not item.Success Then Throw New ScreenDataException(item, False, False)
          If Not item.IsSingleRow Then Throw New ScreenDataException(item, True, False)
          SCREENDATA.CacheItem = item
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        ' Suppresses events while controls are filled so that these assignments don't run change
        ' handlers; both normal exits set it back to False.
        WFSV.IsSuppressEvents = True
        ' Only on the first load are all fields cleared and the line ID taken from the spawn
        ' parameters. Later refreshes keep the current ID, such as the one Main_Save stored.
        If Not _cfg.IsInitialised Then
          .AssetID = Nothing
          .SalesOrderID = Nothing
          .SalesOrderLineID = Nothing
          .AssetSerialNoTextBox.Value = Nothing
          .ClientPalletRefTextBox.Value = Nothing
          .OriginalAssetTypeIDComboBox.SelectedValue = Nothing
          .OriginalManufactureYearComboBox.SelectedValue = Nothing
          .SuggestedOwnerClientIDComboBox.SelectedValue = Nothing
          .OriginalAssetModelIDComboBox.SelectedValue = Nothing
          .OriginalManufacturerIDComboBox.SelectedValue = Nothing
          .OriginalServiceContractIDComboBox.SelectedValue = Nothing
          .IsRepatriation = False
          .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
        End If
        LoadScreenData()
        ' Checked after loading; when set, the method stops before any control is filled.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If
        If .SalesOrderLineID.HasValue Then .AssetID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.AssetID, True)
        If .SalesOrderLineID.HasValue Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.SalesOrderID, True)
        ' A new line takes its sales order from the spawn parameters, and only on first load; an
        ' existing line takes it from the record.
        If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
        If .SalesOrderLineID.HasValue Then .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.AssetSerialNo, True)
        If .SalesOrderLineID.HasValue Then .ClientPalletRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.ClientPalletRef, True)
        ' Each lookup below follows one pattern: query, throw ScreenDataException on failure, bind
        ' the list by value and display field, then select the stored value when editing an
        ' existing line.
        SCREENDATA.OriginalAssetTypeIDComboBox_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
        If Not SCREENDATA.OriginalAssetTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.OriginalAssetTypeIDComboBox_CACHEITEM, False, False)
        .OriginalAssetTypeIDComboBox.Initialize(SCREENDATA.OriginalAssetTypeIDComboBox_CACHEITEM.Data, Silos.AssetType_SimpleList.Fields.AssetTypeID, Silos.AssetType_SimpleList.Fields.AssetTypeName)
        If .SalesOrderLineID.HasValue Then .OriginalAssetTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.OriginalAssetTypeID, True)
        SCREENDATA.OriginalManufactureYearComboBox_CACHEITEM = APSV.DataLayer.ManufactureYear.Get(True)
        If Not SCREENDATA.OriginalManufactureYearComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.OriginalManufactureYearComboBox_CACHEITEM, False, False)
        .OriginalManufactureYearComboBox.Initialize(SCREENDATA.OriginalManufactureYearComboBox_CACHEITEM.Data, Silos.ManufactureYear.Fields.ManufactureYear, Silos.ManufactureYear.Fields.ManufactureYearText)
        If .SalesOrderLineID.HasValue Then .OriginalManufactureYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.OriginalManufactureYear, True)
        ' The first argument is True for a new line, so the owner list is queried differently when
        ' adding than when editing.
        SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(Not .SalesOrderLineID.HasValue, True, Nothing, Nothing)
        If Not SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM, False, False)
        .SuggestedOwnerClientIDComboBox.Initialize(SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM.Data, Silos.Client_OwnerList.Fields.ClientID, Silos.Client_OwnerList.Fields.ClientName)
        If .SalesOrderLineID.HasValue Then .SuggestedOwnerClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.SuggestedOwnerClientID, True)
        .OriginalAssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DisplayOnly
        ' Filtered by the asset type selected just above, so the type combo must be filled and
        ' selected before this call; the last argument is True for a new line.
        SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .OriginalAssetTypeIDComboBox.SelectedValue, Not .SalesOrderLineID.HasValue)
        If Not SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM, False, False)
        .OriginalAssetModelIDComboBox.Initialize(SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM.Data, Silos.AssetModel_SimpleList.Fields.AssetModelID, Silos.AssetModel_SimpleList.Fields.AssetModelName)
        If .SalesOrderLineID.HasValue Then .OriginalAssetModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.OriginalAssetModelID, True)
        .OriginalManufacturerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DisplayOnly
        ' Uses the model selected just above, so it must run after the model combo is filled and
        ' set.
        SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM = APSV.DataLayer.Manufacturer_ByAssetModel.Get(.OriginalAssetModelIDComboBox.SelectedValue)
        If Not SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM, False, False)
        .OriginalManufacturerIDComboBox.Initialize(SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM.Data, Silos.Manufacturer_ByAssetModel.Fields.ManufacturerID, Silos.Manufacturer_ByAssetModel.Fields.ManufacturerName)
        If .SalesOrderLineID.HasValue Then .OriginalManufacturerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.OriginalManufacturerID, True)
        ' Service contracts are listed per sales order. With no order ID the combo is hidden and
        ' left unbound, but an existing line still has its stored value assigned below.
        If .SalesOrderID.HasValue Then
          .OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DisplayOnly
          SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_BySalesOrderID.Get(.OriginalAssetTypeIDComboBox.SelectedValue, .SalesOrderID, .OriginalAssetModelIDComboBox.SelectedValue)
          If Not SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM, False, False)
          .OriginalServiceContractIDComboBox.Initialize(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Data, Silos.ServiceContract_BySalesOrderID.Fields.ServiceContractID, Silos.ServiceContract_BySalesOrderID.Fields.ServiceContractName)
        Else
          .OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
        End If
        If .SalesOrderLineID.HasValue Then .OriginalServiceContractIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.OriginalServiceContractID, True)
        ' For an existing line the stored flag is used as is.
        If .SalesOrderLineID.HasValue Then .IsRepatriation = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.IsRepatriation, True)
        If Not .SalesOrderLineID.HasValue Then
          ' For a new line the flag is copied from the selected service contract; with no contract
          ' selected it keeps its current value.
          If .OriginalServiceContractIDComboBox.SelectedValue.HasValue Then .IsRepatriation = APSV.DataLayer.ServiceContract.Get(.OriginalServiceContractIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.IsRepatriation, True)
        End If
        WFSV.IsSuppressEvents = False
        ' Filling controls is not a user edit, so the screen starts clean.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Main"

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        ' Messages collected here are shown joined by line breaks, and any message makes the
        ' method return False, which refuses the save.
        Dim messages As New List(Of String)
        If messages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)
        Return (messages.Count = 0)
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' Sends every field in one call. For a new line SalesOrderLineID is Nothing, and on
        ' success the returned value becomes the ID so later saves update the same row.
        Dim result As ProcResult = APSV.DataLayer.SalesOrderLine.Save(CStr(.AssetSerialNoTextBox.Value), .SalesOrderID, .SalesOrderLineID, .OriginalAssetModelIDComboBox.SelectedValue, .OriginalAssetTypeIDComboBox.SelectedValue, .OriginalManufacturerIDComboBox.SelectedValue, .OriginalManufactureYearComboBox.SelectedValue, CStr(.ClientPalletRefTextBox.Value), .OriginalServiceContractIDComboBox.SelectedValue, .SuggestedOwnerClientIDComboBox.SelectedValue)
        If result.Success Then
          .SalesOrderLineID = result.ReturnValue
          IsDirty = False
        Else
          ' Only failures that are not validation failures are logged; every failure shows the
          ' user message.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine\SalesOrderLine.Editor\DataBinder.vb", NameOf(Main_Save))
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Copied on both success and failure so the configuration reflects the result of the
        ' latest save.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
      End With
    End Function

#End Region

  End Class

End Namespace
