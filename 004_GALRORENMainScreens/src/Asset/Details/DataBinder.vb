' Fills and saves an asset details screen. RefreshControls resets state on first use, has
' LoadScreenData fetch the asset row into SCREENDATA.CacheItem, then copies values into
' _cfg.Fields and its controls, loading each combo's list before setting its selection. The tab
' filter and grid refreshers read the AssetID that RefreshControls or Main_Save leaves in Fields.
' AssetStorageGrid_Save parks failed rows in the grid's ErrorData, and the next
' Refresh_AssetStorageGrid merges them back over the reloaded rows. Grid and tab filter refreshers
' turn failures into an abort on the shared configuration, which then reports a critical error to
' the main form.
Imports System.Data.DataRowExtensions
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Asset.Details
  ''' <summary>
  ''' Holds no asset data itself apart from the dirty flag; everything it reads and writes lives on
  ''' the configuration passed in, its Fields, or shared holders such as SCREENDATA and the per-grid
  ''' DATA holders.
  ''' </summary>
  Public Class DataBinder

    ''' <summary>
    ''' Configuration shared with the rest of the screen: its Fields carry the controls and asset
    ''' state, its spawn parameters seed the first load, and its abort flag is how failures here
    ''' stop the screen.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' True would mean the header controls hold unsaved edits. The constructor, the end of
    ''' RefreshControls and a successful Main_Save all set it False; nothing in this class sets it
    ''' True.
    ''' </summary>
    Public Property IsDirty As Boolean = False
#Enable Warning IDE1006 ' Naming Styles

    Public Sub New(ByVal configuration As Configuration)
      Me._cfg = configuration
      ' Starts clean; no data is loaded until RefreshControls runs.
      Me.IsDirty = False
    End Sub

#Region " REFRESH CONTROLS "

    ''' <summary>
    ''' Fetches the single editor row for the current AssetID into SCREENDATA.CacheItem, which every
    ''' guarded read in RefreshControls then uses. A failed fetch, a result that is not exactly one
    ''' row, or a row whose AssetID column is NULL throws ScreenDataException. With no AssetID the
    ''' cache is cleared, so callers must not read it in that case.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .AssetID IsNot Nothing Then
          Dim cacheItem = APSV.DataLayer.Asset_Editor.Get( .AssetID )
          If Not cacheItem.Success Then
            Throw New ScreenDataException( cacheItem, False, False )
          ElseIf Not cacheItem.IsSingleRow Then
            Throw New ScreenDataException( cacheItem, True, False )
          ElseIf cacheItem.Data.Rows( 0 ).Field( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetID ) Is Nothing Then
            Throw New ScreenDataException( String.Format( "{0} filtering results for 'SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox': 'AssetID' is NULL", "An error occurred while" ), False, True, Nothing, cacheItem.ParameterText )
          ElseIf cacheItem.Data.Rows( 0 ).Field( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetID ) Is Nothing Then
            Throw New ScreenDataException( String.Format( "{0} filtering results for 'Movement_SalesOrderLineIDFilterComboBox': 'AssetID' is NULL", "An error occurred while" ), False, True, Nothing, cacheItem.ParameterText )
          ElseIf cacheItem.Data.Rows( 0 ).Field( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetID ) Is Nothing Then
            Throw New ScreenDataException( String.Format( "{0} filtering results for 'AssetStorage_SalesOrderLineIDFilterComboBox': 'AssetID' is NULL", "An error occurred while" ), False, True, Nothing, cacheItem.ParameterText )
          End If
          ' Stored only after every check has passed, so a rejected result never replaces the
          ' cache item already held.
          SCREENDATA.CacheItem = cacheItem
        Else
          ' A new asset has no row to show; the AssetID guards in RefreshControls keep every read
          ' away from this Nothing.
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Rebuilds the header from the database. It has no exception handler of its own, so a
    ''' ScreenDataException from LoadScreenData or from any lookup list load reaches the caller and
    ''' stops the remaining steps. Values written here are a baseline rather than user edits, which
    ''' is why the dirty flag is cleared at the end.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        ' Suppressed so that the many value and selection writes below do not fire the screen's
        ' change handlers; it is switched back off both on the early abort exit and at the normal
        ' end.
        WFSV.IsSuppressEvents = True

        ' First run only: wipes every plain field and control value so nothing from an earlier
        ' asset survives, then seeds AssetID from the spawn parameters. Later runs keep the
        ' current AssetID, which is how a refresh after Main_Save reloads the asset that was just
        ' saved.
        If Not _cfg.IsInitialised Then
          .AssetFullName = Nothing
          .AssetID = Nothing
          .AssetMatchTypeTrafficLightID = Nothing
          .AssetTypeID = Nothing
          .DispatchPalletStockLocationID = Nothing
          .HandlingUnitStockLocationID = Nothing
          .HasDispatchedSalesOrderLine = False
          .IsAllInStock = False
          .IsConveyor = False
          .IsDestroyed = False
          .IsDestructionApproved = False
          .IsDestructionLocked = False
          .IsInHandlingUnit = False
          .IsNotConveyor = False
          ' The Prev values keep the model, badge client and label client as loaded, separately
          ' from the combo boxes the user may change.
          .PrevAssetModelID = Nothing
          .PrevBadgeClientID = Nothing
          .PrevLabelClientID = Nothing
          .SalesOrderLineID = Nothing
          .ServiceContractID = Nothing
          .StockCageStockLocationID = Nothing
          .TrafficLightID = Nothing
          .WorkflowTypeTrafficLightID = Nothing

          .AssetMatchTypeNameTextBox.Value = Nothing
          .AssetSerialNoTextBox.Value = Nothing
          .AssetStatusNameTextBox.Value = Nothing
          .AssetTypeNameTextBox.Value = Nothing
          .BadgeClientIDComboBox.SelectedValue = Nothing
          .CompositeDeliveryDateTextBox.Value = Nothing
          .ConsignmentClientNameTextBox.Value = Nothing
          .ConveyorStockLocationNameTextBox.Value = Nothing
          .CriticalFailureCategoryNameTextBox.Value = Nothing
          .DispatchLayerStockLocationFullNameTextBox.Value = Nothing
          .HandlingUnitStockLocationNameTextBox.Value = Nothing
          .LabelClientIDComboBox.SelectedValue = Nothing
          .LocationNameTextBox.Value = Nothing
          .ManufacturerIDComboBox.SelectedValue = Nothing
          .ManufacturerSerialNoTextBox.Value = Nothing
          .ManufactureYearComboBox.SelectedValue = Nothing
          .ModelGroupNameTextBox.Value = Nothing
          .ModuleSerialNoTextBox.Value = Nothing
          .OwnerClientNameTextBox.Value = Nothing
          .SalesOrderNoTextBox.Value = Nothing
          .ServiceContractNameTextBox.Value = Nothing
          .StockLayerStockLocationFullNameTextBox.Value = Nothing
          .StockLocationStockLocationNameTextBox.Value = Nothing
          .SuggestedOwnerClientNameTextBox.Value = Nothing
          .WorkflowTypeNameTextBox.Value = Nothing

          ' Reset here alongside the rest, although they are filled only near the end of this
          ' method, after the model list has been loaded.
          .AssetModelIDComboBox.SelectedValue = Nothing
          .HasModuleSerialNo = False
          .SalesOrderID = Nothing

          ' Nothing here means a new asset: every guarded read below is skipped, and the screen
          ' shows only the lookup lists.
          .AssetID = _cfg.SpawnParameters.AssetID
        End If

        ' Runs after the reset so the cache always matches the AssetID chosen above; it throws
        ' rather than returning a status.
        Me.LoadScreenData()

        ' When the configuration is already flagged to abort, no values are read or controls
        ' filled; suppression is lifted before leaving so later events are not silently swallowed.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each read is guarded because SCREENDATA.CacheItem is Nothing for a new asset; in that
        ' case these fields keep the values the reset gave them, or whatever they held before on a
        ' later refresh.
        If .AssetID IsNot Nothing Then .AssetFullName = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetFullName, True )
        If .AssetID IsNot Nothing Then .AssetMatchTypeTrafficLightID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetMatchTypeTrafficLightID, True )
        If .AssetID IsNot Nothing Then .AssetTypeID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetTypeID, True )
        If .AssetID IsNot Nothing Then .DispatchPalletStockLocationID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.DispatchPalletStockLocationID, True )
        If .AssetID IsNot Nothing Then .HandlingUnitStockLocationID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.HandlingUnitStockLocationID, True )
        If .AssetID IsNot Nothing Then .HasDispatchedSalesOrderLine = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.HasDispatchedSalesOrderLine, True )
        If .AssetID IsNot Nothing Then .IsAllInStock = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.IsAllInStock, True )
        If .AssetID IsNot Nothing Then .IsConveyor = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.IsConveyor, True )
        If .AssetID IsNot Nothing Then .IsDestroyed = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.IsDestroyed, True )
        If .AssetID IsNot Nothing Then .IsDestructionApproved = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.IsDestructionApproved, True )
        If .AssetID IsNot Nothing Then .IsDestructionLocked = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.IsDestructionLocked, True )
        If .AssetID IsNot Nothing Then .IsInHandlingUnit = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.IsInHandlingUnit, True )
        If .AssetID IsNot Nothing Then .IsNotConveyor = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.IsNotConveyor, True )
        ' Read from the same AssetModelID, BadgeClientID and LabelClientID columns that later set
        ' the combo selections, so the Prev values and the selections start out equal.
        If .AssetID IsNot Nothing Then .PrevAssetModelID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetModelID, True )
        If .AssetID IsNot Nothing Then .PrevBadgeClientID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.BadgeClientID, True )
        If .AssetID IsNot Nothing Then .PrevLabelClientID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.LabelClientID, True )
        If .AssetID IsNot Nothing Then .SalesOrderLineID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.SalesOrderLineID, True )
        If .AssetID IsNot Nothing Then .ServiceContractID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ServiceContractID, True )
        If .AssetID IsNot Nothing Then .StockCageStockLocationID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.StockCageStockLocationID, True )
        If .AssetID IsNot Nothing Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.TrafficLightID, True )
        If .AssetID IsNot Nothing Then .WorkflowTypeTrafficLightID = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.WorkflowTypeTrafficLightID, True )


        ' Display-only text copied straight from the editor row; none of these textboxes is passed
        ' to Main_Save.
        If .AssetID IsNot Nothing Then .AssetMatchTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetMatchTypeName, True )
        If .AssetID IsNot Nothing Then .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetSerialNo, True )
        If .AssetID IsNot Nothing Then .AssetStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetStatusName, True )
        If .AssetID IsNot Nothing Then .AssetTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetTypeName, True )

        ' Each lookup combo loads its list just before its selection is set, so the stored ID is
        ' applied to a list that is already bound. The first argument carries whether the screen
        ' holds a new asset. A failed load throws and abandons the rest of the refresh.
        SCREENDATA.BadgeClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get( .AssetID Is Nothing, True, Nothing, Nothing )
        If Not SCREENDATA.BadgeClientIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException( SCREENDATA.BadgeClientIDComboBox_CACHEITEM, False, False )
        End If
        .BadgeClientIDComboBox.Initialize( SCREENDATA.BadgeClientIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.ClientID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.ClientName )
        If .AssetID IsNot Nothing Then .BadgeClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.BadgeClientID, True )
        If .AssetID IsNot Nothing Then .CompositeDeliveryDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of Date? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.CompositeDeliveryDate, True )
        If .AssetID IsNot Nothing Then .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ConsignmentClientName, True )
        If .AssetID IsNot Nothing Then .ConveyorStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ConveyorStockLocationName, True )
        If .AssetID IsNot Nothing Then .CriticalFailureCategoryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.CriticalFailureCategoryName, True )
        If .AssetID IsNot Nothing Then .DispatchLayerStockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.DispatchLayerStockLocationFullName, True )
        If .AssetID IsNot Nothing Then .HandlingUnitStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.HandlingUnitStockLocationName, True )
        ' The label client combo loads its own list with the same arguments instead of reusing the
        ' badge client's cache item.
        SCREENDATA.LabelClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get( .AssetID Is Nothing, True, Nothing, Nothing )
        If Not SCREENDATA.LabelClientIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException( SCREENDATA.LabelClientIDComboBox_CACHEITEM, False, False )
        End If
        .LabelClientIDComboBox.Initialize( SCREENDATA.LabelClientIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.ClientID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.ClientName )
        If .AssetID IsNot Nothing Then .LabelClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.LabelClientID, True )
        If .AssetID IsNot Nothing Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.LocationName, True )
        ' The manufacturer list takes no arguments, so it loads the same way whether or not an
        ' asset is shown.
        SCREENDATA.ManufacturerIDComboBox_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
        If Not SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException( SCREENDATA.ManufacturerIDComboBox_CACHEITEM, False, False )
        End If
        .ManufacturerIDComboBox.Initialize( SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.ManufacturerID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.ManufacturerName )
        If .AssetID IsNot Nothing Then .ManufacturerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ManufacturerID, True )
        If .AssetID IsNot Nothing Then .ManufacturerSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ManufacturerSerialNo, True )
        ' Values are the ManufactureYear column while the displayed text comes from
        ' ManufactureYearText, so the selection below is matched by year number.
        SCREENDATA.ManufactureYearComboBox_CACHEITEM = APSV.DataLayer.ManufactureYear.Get( True )
        If Not SCREENDATA.ManufactureYearComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException( SCREENDATA.ManufactureYearComboBox_CACHEITEM, False, False )
        End If
        .ManufactureYearComboBox.Initialize( SCREENDATA.ManufactureYearComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.ManufactureYear, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.ManufactureYearText )
        If .AssetID IsNot Nothing Then .ManufactureYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ManufactureYear, True )
        If .AssetID IsNot Nothing Then .ModelGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ModelGroupName, True )
        If .AssetID IsNot Nothing Then .ModuleSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ModuleSerialNo, True )
        If .AssetID IsNot Nothing Then .OwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.OwnerClientName, True )
        ' SalesOrderNo is read as a nullable integer and put into a textbox value; for an
        ' order-less asset it is Nothing.
        If .AssetID IsNot Nothing Then .SalesOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.SalesOrderNo, True )
        If .AssetID IsNot Nothing Then .ServiceContractNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.ServiceContractName, True )
        If .AssetID IsNot Nothing Then .StockLayerStockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.StockLayerStockLocationFullName, True )
        If .AssetID IsNot Nothing Then .StockLocationStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.StockLocationStockLocationName, True )
        If .AssetID IsNot Nothing Then .SuggestedOwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.SuggestedOwnerClientName, True )
        If .AssetID IsNot Nothing Then .WorkflowTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( Of String )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.WorkflowTypeName, True )


        ' For a new asset only, SalesOrderID is derived from the line picked in the audit trail
        ' filter by looking that line up by its ID; for an existing asset SalesOrderID is left as
        ' the reset or RefreshTabDataChildFilters set it.
        If .AssetID Is Nothing AndAlso .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue IsNot Nothing Then
          .SalesOrderID = APSV.DataLayer.SalesOrderLine_SimpleList.Get( Nothing, .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue, Nothing ).GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.Fields.SalesOrderID, True )
        End If

        ' The model list depends on the asset type. With a type, the combo becomes writable and
        ' loads that type's models; without one it is made read only and its list is not reloaded.
        ' Example: an existing asset of type 7 calls AssetModel_SimpleList.Get(Nothing, 7, False),
        ' the third argument being False because an asset is loaded.
        If .AssetTypeID IsNot Nothing Then
          .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete
          SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get( Nothing, .AssetTypeID, .AssetID Is Nothing )
          If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then
            Throw New ScreenDataException( SCREENDATA.AssetModelIDComboBox_CACHEITEM, False, False )
          End If
          .AssetModelIDComboBox.Initialize( SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.AssetModelID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.AssetModelName )
        Else
          .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        End If
        ' Set only after the list load above, so the stored model ID is matched against the list
        ' for the current type.
        If .AssetID IsNot Nothing Then .AssetModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.AssetModelID, True )
        If .AssetID IsNot Nothing Then .HasModuleSerialNo = SCREENDATA.CacheItem.GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.Asset_Editor.Fields.HasModuleSerialNo, True )

        ' For a new asset with a model already chosen, HasModuleSerialNo comes from that model's
        ' own list row, looked up by model ID, instead of from the editor row.
        If .AssetID Is Nothing AndAlso .AssetModelIDComboBox.SelectedValue IsNot Nothing Then
          .HasModuleSerialNo = APSV.DataLayer.AssetModel_SimpleList.Get( .AssetModelIDComboBox.SelectedValue, Nothing, False ).GetSingleValue( Of Boolean )( GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.HasModuleSerialNo, True )
        End If

        WFSV.IsSuppressEvents = False
        ' Everything just written came from the database, so the screen starts with no pending
        ' edits.
        Me.IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region " TAB GRID REFRESHES "

    ''' <summary>
    ''' Reloads the sales order lines of the current asset into its grid and merges back any rows
    ''' that failed on an earlier save. Without an AssetID the grid gets no data and its design
    ''' permission becomes None. Every exception is turned into an abort on the configuration
    ''' instead of propagating.
    ''' </summary>
    Public Sub Refresh_SalesOrderLine_ByAssetIDGrid()
      With _cfg.Fields
        Try
          If .AssetID IsNot Nothing Then
            SalesOrderLine_ByAssetIDGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_ByAssetID.Get( .AssetID )
            If Not SalesOrderLine_ByAssetIDGrid_DATA.CacheItem.Success Then
              Throw New ScreenDataException( SalesOrderLine_ByAssetIDGrid_DATA.CacheItem, False, False )
            End If
         
         
            .SalesOrderLine_ByAssetIDGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWriteDelete
            
            Dim gridData As DataTable = SalesOrderLine_ByAssetIDGrid_DATA.CacheItem.Data
            
            ' Bookkeeping columns appended to the loaded table: ISVALID defaults True, the
            ' deleted, changed and error flags default False and the error text is empty. The
            ' merge below copies error rows by position through ItemArray, so error rows line up
            ' only when ErrorData has this same column layout.
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ISVALID.ColumnName, GetType( Boolean ) ) With { .DefaultValue = True } )
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType( String ) ) With { .DefaultValue = "" } )

            ' ErrorData holds rows that failed on the last save. A keyed row replaces the freshly
            ' loaded row with the same key, keeping the user's values and error text; a keyless
            ' row is inserted at the top; a keyed row whose match no longer exists is collected
            ' for one message box.
            If .SalesOrderLine_ByAssetIDGrid.ErrorData IsNot Nothing Then
              Dim listOfErrors As New List( Of String )

              For Each errorRow As DataRow In .SalesOrderLine_ByAssetIDGrid.ErrorData.Rows

                Dim errorSalesOrderLineID As Integer? = errorRow.Field( Of Integer? )( Fields.SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderLineID.ColumnName )
                If errorSalesOrderLineID.HasValue Then
                  ' Linear search for the first loaded row whose SalesOrderLineID equals the error
                  ' row's key; Nothing when that row is gone.
                  Dim row As DataRow = gridData.Rows.Cast( Of Object )() _
                                                    .Select( Function( tRow ) DirectCast( tRow, DataRow ) ) _
                                                    .Where( Function( r ) r.Field( Of Integer? )( Fields.SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderLineID.ColumnName ) = errorSalesOrderLineID ) _
                                                    .Select( Function( tRow ) tRow ).FirstOrDefault()

                  If row Is Nothing Then
                    Dim errorText As String = errorRow.Field( Of String )( Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORTEXT.ColumnName )
                    ' Each message entry is the key column name and value, then the error text
                    ' from its first asterisk onward.
                    listOfErrors.Add( $"{Fields.SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderLineID.ColumnName}: {errorSalesOrderLineID}{vbCrLf}{errorText.Substring( errorText.IndexOf( "*"c ) )}{vbCrLf}" )
                  Else
                    ' The whole row is overwritten by position, so its flags, including ERRORFLAG
                    ' and ERRORTEXT, now come from the error row.
                    gridData.Rows( gridData.Rows.IndexOf( row ) ).ItemArray = errorRow.ItemArray
                  End If
                Else
                  ' A row with no key was never stored, so it cannot be matched and is added back
                  ' at index 0.
                  Dim newrow As DataRow = gridData.NewRow()
                  newrow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt( newrow, 0 )
                End If
              Next

              If listOfErrors.Count > 0 Then
                MessageBoxHelper.ShowOK( $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join( vbCrLf, listOfErrors.ToArray() )}", False )
              End If

              ' The error button gets ReadOnly when at least one error row reached the grid,
              ' otherwise None. Example: 3 error rows with 1 unmatched gives 3 > 1, so ReadOnly; 2
              ' error rows that are both unmatched gives 2 > 2, false, so None.
              If .SalesOrderLine_ByAssetIDGrid.ErrorData.Rows.Count > listOfErrors.Count Then
                Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
              Else
                Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
              End If
              ' The restored failures are still unsaved, so the grid is marked dirty to keep them
              ' pending for the next save.
              .SalesOrderLine_ByAssetIDGrid.IsDirty = True
            Else
              Fields.SalesOrderLine_ByAssetIDGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
              .SalesOrderLine_ByAssetIDGrid.IsDirty = False
            End If

            ' Cleared before binding so the same errors are not merged into the next refresh a
            ' second time.
            .SalesOrderLine_ByAssetIDGrid.ErrorData = Nothing
            .SalesOrderLine_ByAssetIDGrid.RefreshGrid( gridData, Nothing )
            .SalesOrderLine_ByAssetIDGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWriteDelete
          Else
            .SalesOrderLine_ByAssetIDGrid.ControlPermissions.DesignPermissionType = PermissionType.None
          End If

          ' Applied on both paths, so a grid without an asset also takes on its None permission.
          .SalesOrderLine_ByAssetIDGrid.ControlPermissions.ApplyPermissionType()
        Catch ex As ScreenDataException
          ' A ScreenDataException passes its own message, parameter text and user message; any
          ' other exception passes only itself.
          _cfg.SetAbortAndClose( ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Refresh_SalesOrderLine_ByAssetIDGrid" )
        Catch ex As Exception
          _cfg.SetAbortAndClose( ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Refresh_SalesOrderLine_ByAssetIDGrid" )
        Finally
          ' Runs on success too: whenever the configuration is flagged to abort, including by code
          ' that ran before this call, the main form is told of a critical error.
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError( _cfg )
        End Try
      End With
    End Sub
    
    ''' <summary>
    ''' Same flow as Refresh_SalesOrderLine_ByAssetIDGrid, keyed by SalesOrderLineID. The rows are
    ''' fetched with the audit trail filter's selected line and the AssetID, so an empty filter
    ''' passes Nothing as the line.
    ''' </summary>
    Public Sub Refresh_SalesOrderLine_AuditTrailGrid()
      With _cfg.Fields
        Try
          If .AssetID IsNot Nothing Then
  
            SalesOrderLine_AuditTrailGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_AuditTrail.Get(.SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue,  .AssetID )
            If Not SalesOrderLine_AuditTrailGrid_DATA.CacheItem.Success Then
              Throw New ScreenDataException( SalesOrderLine_AuditTrailGrid_DATA.CacheItem, False, False )
            End If
         
         
            .SalesOrderLine_AuditTrailGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWriteDelete
            
            Dim gridData As DataTable = SalesOrderLine_AuditTrailGrid_DATA.CacheItem.Data
            
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ISVALID.ColumnName, GetType( Boolean ) ) With { .DefaultValue = True } )
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType( String ) ) With { .DefaultValue = "" } )

            If .SalesOrderLine_AuditTrailGrid.ErrorData IsNot Nothing Then
              Dim listOfErrors As New List( Of String )

              For Each errorRow As DataRow In .SalesOrderLine_AuditTrailGrid.ErrorData.Rows

                Dim errorSalesOrderLineID As Integer? = errorRow.Field( Of Integer? )( Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID.ColumnName )
                If errorSalesOrderLineID.HasValue Then
                  ' Linear search by SalesOrderLineID, the key of this grid; the first match wins.
                  Dim row As DataRow = gridData.Rows.Cast( Of Object )() _
                                                    .Select( Function( tRow ) DirectCast( tRow, DataRow ) ) _
                                                    .Where( Function( r ) r.Field( Of Integer? )( Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID.ColumnName ) = errorSalesOrderLineID ) _
                                                    .Select( Function( tRow ) tRow ).FirstOrDefault()

                  If row Is Nothing Then
                    Dim errorText As String = errorRow.Field( Of String )( Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORTEXT.ColumnName )
                    ' An error row whose line is no longer returned is reported by
                    ' SalesOrderLineID rather than dropped without notice.
                    listOfErrors.Add( $"{Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID.ColumnName}: {errorSalesOrderLineID}{vbCrLf}{errorText.Substring( errorText.IndexOf( "*"c ) )}{vbCrLf}" )
                  Else
                    gridData.Rows( gridData.Rows.IndexOf( row ) ).ItemArray = errorRow.ItemArray
                  End If
                Else
                  Dim newrow As DataRow = gridData.NewRow()
                  newrow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt( newrow, 0 )
                End If
              Next

              If listOfErrors.Count > 0 Then
                MessageBoxHelper.ShowOK( $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join( vbCrLf, listOfErrors.ToArray() )}", False )
              End If

              If .SalesOrderLine_AuditTrailGrid.ErrorData.Rows.Count > listOfErrors.Count Then
                Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
              Else
                Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
              End If
              .SalesOrderLine_AuditTrailGrid.IsDirty = True
            Else
              Fields.SalesOrderLine_AuditTrailGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
              .SalesOrderLine_AuditTrailGrid.IsDirty = False
            End If

            .SalesOrderLine_AuditTrailGrid.ErrorData = Nothing
            .SalesOrderLine_AuditTrailGrid.RefreshGrid( gridData, Nothing )
            .SalesOrderLine_AuditTrailGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWriteDelete
          Else
            .SalesOrderLine_AuditTrailGrid.ControlPermissions.DesignPermissionType = PermissionType.None
          End If

          .SalesOrderLine_AuditTrailGrid.ControlPermissions.ApplyPermissionType()
        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose( ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Refresh_SalesOrderLine_AuditTrailGrid" )
        Catch ex As Exception
          _cfg.SetAbortAndClose( ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Refresh_SalesOrderLine_AuditTrailGrid" )
        Finally
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError( _cfg )
        End Try
      End With
    End Sub
    
    ''' <summary>
    ''' Same flow again, keyed by MovementID, fetching with the AssetID and the movement tab's
    ''' selected sales order line.
    ''' </summary>
    Public Sub Refresh_MovementGrid()
      With _cfg.Fields
        Try
          If .AssetID IsNot Nothing Then
  
            MovementGrid_DATA.CacheItem = APSV.DataLayer.Movement_AssetList.Get(.AssetID ,.Movement_SalesOrderLineIDFilterComboBox.SelectedValue)
            If Not MovementGrid_DATA.CacheItem.Success Then
              Throw New ScreenDataException( MovementGrid_DATA.CacheItem, False, False )
            End If
         
         
            .MovementGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWriteDelete
            
            Dim gridData As DataTable = MovementGrid_DATA.CacheItem.Data
            
            gridData.Columns.Add( New DataColumn( Fields.MovementGrid_Columns.COLUMN_ISVALID.ColumnName, GetType( Boolean ) ) With { .DefaultValue = True } )
            gridData.Columns.Add( New DataColumn( Fields.MovementGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.MovementGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.MovementGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.MovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType( String ) ) With { .DefaultValue = "" } )

            If .MovementGrid.ErrorData IsNot Nothing Then
              Dim listOfErrors As New List( Of String )

              For Each errorRow As DataRow In .MovementGrid.ErrorData.Rows

                Dim errorMovementID As Integer? = errorRow.Field( Of Integer? )( Fields.MovementGrid_Columns.MovementID.ColumnName )
                If errorMovementID.HasValue Then
                  ' Matching uses MovementID, so error rows from this grid must carry that column
                  ' to be placed back.
                  Dim row As DataRow = gridData.Rows.Cast( Of Object )() _
                                                    .Select( Function( tRow ) DirectCast( tRow, DataRow ) ) _
                                                    .Where( Function( r ) r.Field( Of Integer? )( Fields.MovementGrid_Columns.MovementID.ColumnName ) = errorMovementID ) _
                                                    .Select( Function( tRow ) tRow ).FirstOrDefault()

                  If row Is Nothing Then
                    Dim errorText As String = errorRow.Field( Of String )( Fields.MovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName )
                    listOfErrors.Add( $"{Fields.MovementGrid_Columns.MovementID.ColumnName}: {errorMovementID}{vbCrLf}{errorText.Substring( errorText.IndexOf( "*"c ) )}{vbCrLf}" )
                  Else
                    gridData.Rows( gridData.Rows.IndexOf( row ) ).ItemArray = errorRow.ItemArray
                  End If
                Else
                  Dim newrow As DataRow = gridData.NewRow()
                  newrow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt( newrow, 0 )
                End If
              Next

              If listOfErrors.Count > 0 Then
                MessageBoxHelper.ShowOK( $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join( vbCrLf, listOfErrors.ToArray() )}", False )
              End If

              If .MovementGrid.ErrorData.Rows.Count > listOfErrors.Count Then
                Fields.MovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
              Else
                Fields.MovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
              End If
              .MovementGrid.IsDirty = True
            Else
              Fields.MovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
              .MovementGrid.IsDirty = False
            End If

            .MovementGrid.ErrorData = Nothing
            .MovementGrid.RefreshGrid( gridData, Nothing )
            .MovementGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWriteDelete
          Else
            .MovementGrid.ControlPermissions.DesignPermissionType = PermissionType.None
          End If

          .MovementGrid.ControlPermissions.ApplyPermissionType()
        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose( ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Refresh_MovementGrid" )
        Catch ex As Exception
          _cfg.SetAbortAndClose( ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Refresh_MovementGrid" )
        Finally
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError( _cfg )
        End Try
      End With
    End Sub
    
    ''' <summary>
    ''' Same flow, keyed by AssetStorageID, with the data fetched by the storage tab's selected
    ''' sales order line alone, not by AssetID; AssetStorageTabFilters_IsValid reports False while
    ''' that filter is empty. AssetStorageGrid_Save writes this grid, and its failures come back
    ''' through ErrorData here.
    ''' </summary>
    Public Sub Refresh_AssetStorageGrid()
      With _cfg.Fields
        Try
          If .AssetID IsNot Nothing Then
  
            AssetStorageGrid_DATA.CacheItem = APSV.DataLayer.AssetStorage.Get(.AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValue )
            If Not AssetStorageGrid_DATA.CacheItem.Success Then
              Throw New ScreenDataException( AssetStorageGrid_DATA.CacheItem, False, False )
            End If
         
         
            .AssetStorageGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWriteDelete
            
            Dim gridData As DataTable = AssetStorageGrid_DATA.CacheItem.Data
            
            gridData.Columns.Add( New DataColumn( Fields.AssetStorageGrid_Columns.COLUMN_ISVALID.ColumnName, GetType( Boolean ) ) With { .DefaultValue = True } )
            gridData.Columns.Add( New DataColumn( Fields.AssetStorageGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.AssetStorageGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.AssetStorageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType( Boolean ) ) With { .DefaultValue = False } )
            gridData.Columns.Add( New DataColumn( Fields.AssetStorageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType( String ) ) With { .DefaultValue = "" } )

            If .AssetStorageGrid.ErrorData IsNot Nothing Then
              Dim listOfErrors As New List( Of String )

              For Each errorRow As DataRow In .AssetStorageGrid.ErrorData.Rows

                Dim errorAssetStorageID As Integer? = errorRow.Field( Of Integer? )( Fields.AssetStorageGrid_Columns.AssetStorageID.ColumnName )
                If errorAssetStorageID.HasValue Then
                  ' Linear search by AssetStorageID; error rows for new storage records have no ID
                  ' and take the insert branch instead.
                  Dim row As DataRow = gridData.Rows.Cast( Of Object )() _
                                                    .Select( Function( tRow ) DirectCast( tRow, DataRow ) ) _
                                                    .Where( Function( r ) r.Field( Of Integer? )( Fields.AssetStorageGrid_Columns.AssetStorageID.ColumnName ) = errorAssetStorageID ) _
                                                    .Select( Function( tRow ) tRow ).FirstOrDefault()

                  If row Is Nothing Then
                    Dim errorText As String = errorRow.Field( Of String )( Fields.AssetStorageGrid_Columns.COLUMN_ERRORTEXT.ColumnName )
                    listOfErrors.Add( $"{Fields.AssetStorageGrid_Columns.AssetStorageID.ColumnName}: {errorAssetStorageID}{vbCrLf}{errorText.Substring( errorText.IndexOf( "*"c ) )}{vbCrLf}" )
                  Else
                    gridData.Rows( gridData.Rows.IndexOf( row ) ).ItemArray = errorRow.ItemArray
                  End If
                Else
                  Dim newrow As DataRow = gridData.NewRow()
                  newrow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt( newrow, 0 )
                End If
              Next

              If listOfErrors.Count > 0 Then
                MessageBoxHelper.ShowOK( $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join( vbCrLf, listOfErrors.ToArray() )}", False )
              End If

              If .AssetStorageGrid.ErrorData.Rows.Count > listOfErrors.Count Then
                Fields.AssetStorageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
              Else
                Fields.AssetStorageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
              End If
              ' While failed rows are shown, the grid does not allow inserting; a reload with no
              ' errors allows it again.
              .AssetStorageGrid.IsInsertable = False
              .AssetStorageGrid.IsDirty = True
            Else
              Fields.AssetStorageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
              .AssetStorageGrid.IsInsertable = True
              .AssetStorageGrid.IsDirty = False
            End If

            .AssetStorageGrid.ErrorData = Nothing
            .AssetStorageGrid.RefreshGrid( gridData, Nothing )
            .AssetStorageGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWriteDelete
          Else
            .AssetStorageGrid.ControlPermissions.DesignPermissionType = PermissionType.None
          End If

          .AssetStorageGrid.ControlPermissions.ApplyPermissionType()
        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose( ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Refresh_AssetStorageGrid" )
        Catch ex As Exception
          _cfg.SetAbortAndClose( ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Refresh_AssetStorageGrid" )
        Finally
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError( _cfg )
        End Try
      End With
    End Sub
    
#End Region


#Region " TAB FILTER REFRESHES "

    ''' <summary>
    ''' Loads the current asset's sales order lines into the audit trail filter and, while the tab
    ''' is not yet initialised, selects the line named in the spawn parameters. Failures take the
    ''' same abort path as the grid refreshes.
    ''' </summary>
    Public Sub RefreshTabFilters_SalesOrderLine_AuditTrailTab()
      Try
        With _cfg.Fields
          TAB_SALESORDERLINE_AUDITTRAIL_FILTER_DATA.SalesOrderLineID_CACHEITEM = APSV.DataLayer.SalesOrderLine_SimpleList.Get( .AssetID, Nothing, Nothing )
          If Not TAB_SALESORDERLINE_AUDITTRAIL_FILTER_DATA.SalesOrderLineID_CACHEITEM.Success Then
            Throw New ScreenDataException( TAB_SALESORDERLINE_AUDITTRAIL_FILTER_DATA.SalesOrderLineID_CACHEITEM, False, False )
          End If

          ' The list is rebound with events suppressed so the filter's change handler does not
          ' react to the rebind itself.
          WFSV.IsSuppressEvents = True
          .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.Initialize( TAB_SALESORDERLINE_AUDITTRAIL_FILTER_DATA.SalesOrderLineID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.Fields.SalesOrderLineID, GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.Fields.SalesOrderLineText )
          WFSV.IsSuppressEvents = False
          
          ' Set after suppression ends, so this selection raises the usual change events. Later
          ' visits keep the user's own choice because the tab by then counts as initialised.
          If _cfg.SpawnParameters.SalesOrderLine_AuditTrail_SalesOrderLineID IsNot Nothing AndAlso Not _cfg.SalesOrderLine_AuditTrailTab_IsInitialised Then
            .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SalesOrderLine_AuditTrail_SalesOrderLineID
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose( ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "RefreshTabFilters_SalesOrderLine_AuditTrailTab" )
      Catch ex As Exception
        _cfg.SetAbortAndClose( ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "RefreshTabFilters_SalesOrderLine_AuditTrailTab" )
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError( _cfg )
      End Try
    End Sub
    
    ''' <summary>
    ''' Same filter load for the movement tab, without any preselection from the spawn parameters.
    ''' </summary>
    Public Sub RefreshTabFilters_MovementTab()
      Try
        With _cfg.Fields
            
          TAB_MOVEMENT_FILTER_DATA.SalesOrderLineID_CACHEITEM = APSV.DataLayer.SalesOrderLine_SimpleList.Get( .AssetID, Nothing, Nothing )
          If Not TAB_MOVEMENT_FILTER_DATA.SalesOrderLineID_CACHEITEM.Success Then
            Throw New ScreenDataException( TAB_MOVEMENT_FILTER_DATA.SalesOrderLineID_CACHEITEM, False, False )
          End If

          WFSV.IsSuppressEvents = True
          .Movement_SalesOrderLineIDFilterComboBox.Initialize( TAB_MOVEMENT_FILTER_DATA.SalesOrderLineID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.Fields.SalesOrderLineID, GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.Fields.SalesOrderLineText )
          WFSV.IsSuppressEvents = False
          
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose( ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "RefreshTabFilters_MovementTab" )
      Catch ex As Exception
        _cfg.SetAbortAndClose( ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "RefreshTabFilters_MovementTab" )
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError( _cfg )
      End Try
    End Sub
    
    ''' <summary>
    ''' Same filter load for the storage tab; Refresh_AssetStorageGrid uses this selection as its
    ''' only query argument.
    ''' </summary>
    Public Sub RefreshTabFilters_AssetStorageTab()
      Try
        With _cfg.Fields
            
          TAB_ASSETSTORAGE_FILTER_DATA.SalesOrderLineID_CACHEITEM = APSV.DataLayer.SalesOrderLine_SimpleList.Get( .AssetID, Nothing, Nothing )
          If Not TAB_ASSETSTORAGE_FILTER_DATA.SalesOrderLineID_CACHEITEM.Success Then
            Throw New ScreenDataException( TAB_ASSETSTORAGE_FILTER_DATA.SalesOrderLineID_CACHEITEM, False, False )
          End If

          WFSV.IsSuppressEvents = True
          .AssetStorage_SalesOrderLineIDFilterComboBox.Initialize( TAB_ASSETSTORAGE_FILTER_DATA.SalesOrderLineID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.Fields.SalesOrderLineID, GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.Fields.SalesOrderLineText )
          WFSV.IsSuppressEvents = False
          
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose( ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "RefreshTabFilters_AssetStorageTab" )
      Catch ex As Exception
        _cfg.SetAbortAndClose( ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "RefreshTabFilters_AssetStorageTab" )
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError( _cfg )
      End Try
    End Sub
    
#End Region

#Region " TAB DATA CHILD FILTER REFRESHES "

    ''' <summary>
    ''' Updates SalesOrderID from the audit trail filter's selected line. With no selection
    ''' SalesOrderID keeps its previous value. It has no handler, so a lookup failure reaches the
    ''' caller.
    ''' </summary>
    Public Sub RefreshTabDataChildFilters_SalesOrderLine_AuditTrailTab()

      With _cfg.Fields
        WFSV.IsSuppressEvents = True
        
        If .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue IsNot Nothing Then
          .SalesOrderID = APSV.DataLayer.SalesOrderLine_SimpleList.Get( Nothing, .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue, Nothing ).GetSingleValue( Of Integer? )( GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.Fields.SalesOrderID, True )
        End If

        WFSV.IsSuppressEvents = False
      End With
    End Sub
    
#End Region

#Region " TAB IS VALID "

    ''' <summary>
    ''' Returns True whatever the filter state, so the audit trail tab can load with no line
    ''' selected; the grid query then receives Nothing for the line.
    ''' </summary>
    Public Function SalesOrderLine_AuditTrailTabFilters_IsValid() As Boolean
     With _cfg.Fields
        Return True
      End With
    End Function
    
    ''' <summary>
    ''' Also True in every case; the movement grid query passes an empty line filter as Nothing.
    ''' </summary>
    Public Function MovementTabFilters_IsValid() As Boolean
     With _cfg.Fields
        Return True
      End With
    End Function
    
    ''' <summary>
    ''' A storage tab with no selected line is invalid, since the storage grid is queried by that
    ''' selection alone.
    ''' </summary>
    Public Function AssetStorageTabFilters_IsValid() As Boolean
     With _cfg.Fields
        If .AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValue Is Nothing Then
          Return False
        End If
        Return True
      End With
    End Function
    
#End Region

#Region " TAB SUBTEXTS "


#End Region

    ''' <summary>
    ''' Supplies the asset's full name as the screen subtitle; Nothing for a new asset, whose name
    ''' is reset and never read.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      With _cfg.Fields
        Return .AssetFullName
      End With
    End Function

#Region " VALIDATION CHECKING "

    ''' <summary>
    ''' Gathers messages into errors, shows them together in one box, and returns True only when
    ''' none were added.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errors As New List( Of String )

        If errors.Count > 0 Then MessageBoxHelper.ShowOK( String.Join( vbCrLf, errors ), False )
        Return ( errors.Count = 0 )
      End With
    End Function

#End Region

#Region " SAVE / DELETE "

    ''' <summary>
    ''' Writes the header's editable values: model, manufacture year, module serial, manufacturer
    ''' serial, manufacturer, badge client and label client. AssetID is passed as it stands, Nothing
    ''' for a new asset, and is replaced by the returned value on success so later refreshes load
    ''' the saved row. Non-validation failures are logged, and every failure shows its user message.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim RESULT = APSV.DataLayer.Asset.Save( .AssetID, .AssetModelIDComboBox.SelectedValue, .ManufactureYearComboBox.SelectedValue, .ModuleSerialNoTextBox.Value, .ManufacturerSerialNoTextBox.Value, .ManufacturerIDComboBox.SelectedValue, .BadgeClientIDComboBox.SelectedValue, .LabelClientIDComboBox.SelectedValue )
        If RESULT.Success Then
          .AssetID = RESULT.ReturnValue
          Me.IsDirty = False
        Else
          If RESULT.IsNotValidation Then MainForm.LogScreenProcResultError( RESULT, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Main_Save" )
          MessageBoxHelper.ShowOK( RESULT.UserErrorMessage, False )
        End If

        ' Copied after success and failure alike, so the configuration holds the row-version
        ' outcome of the latest save.
        _cfg.HasRowVersionValidation = RESULT.HasRowVersionValidation
        Return RESULT.Success
      End With
    End Function

    ''' <summary>
    ''' Does nothing unless the grid is dirty; otherwise it deletes first, then saves rows marked
    ''' changed but not deleted. Counts are reset and then updated row by row before the grid's
    ''' IsSuccess is returned. Each failure is copied into ErrorData, created on the first failure
    ''' as an empty clone of the grid table so column positions match, for the next
    ''' Refresh_AssetStorageGrid to merge back.
    ''' </summary>
    Public Function AssetStorageGrid_Save() As Boolean
      With _cfg.Fields
        If .AssetStorageGrid.IsDirty Then
          .AssetStorageGrid.ResetCounts()

          ' A missing or NULL delete flag counts as False through GetValueOrDefault.
          For Each DELETERow As DataRow In ( From deletedRow In .AssetStorageGrid.Data
                                             Where deletedRow.Field( Of Boolean? )( Fields.AssetStorageGrid_Columns.COLUMN_ISDELETED.ColumnName ).GetValueOrDefault()
                                             Select deletedRow )
            Dim RESULT = APSV.DataLayer.AssetStorage.Delete( DELETERow.Field( Of Integer? )( GALROREN.Common.DAL.Silos.AssetStorage.Fields.AssetStorageID ) )
            If Not RESULT.Success Then
              If RESULT.IsNotValidation Then MainForm.LogScreenProcResultError( RESULT, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "AssetStorageGrid_Save" )
              ' Error text and flag are set on the grid row before the import, so the imported
              ' copy carries them into ErrorData.
              DELETERow.SetField( Of String )( Fields.AssetStorageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, RESULT.UserErrorMessage )
              DELETERow.SetField( Of Boolean )( Fields.AssetStorageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True )
              If .AssetStorageGrid.ErrorData Is Nothing Then .AssetStorageGrid.ErrorData = .AssetStorageGrid.Data.Clone
              .AssetStorageGrid.ErrorData.ImportRow( DELETERow )
              .AssetStorageGrid.ErrorCount += 1
            Else
              .AssetStorageGrid.SuccessCount += 1
            End If
          Next

          ' A NULL flag makes the condition Nothing, which the query treats as no match, so only
          ' rows with HASCHANGED True and ISDELETED False are saved. Example: HASCHANGED True with
          ' ISDELETED NULL gives True AndAlso Nothing, which is Nothing, so the row is skipped.
          For Each ROW As DataRow In ( From changedRow In .AssetStorageGrid.Data
                                       Where changedRow.Field( Of Boolean? )( Fields.AssetStorageGrid_Columns.COLUMN_HASCHANGED.ColumnName ) AndAlso
                                             Not changedRow.Field( Of Boolean? )( Fields.AssetStorageGrid_Columns.COLUMN_ISDELETED.ColumnName )
                                       Select changedRow )


            ' Passes the row's AssetStorageID, Nothing when the row has no key yet, with its end
            ' date, sales order line and start date.
            Dim RESULT = APSV.DataLayer.AssetStorage.Save( ROW.Field( Of Integer? )( GALROREN.Common.DAL.Silos.AssetStorage.Fields.AssetStorageID ),
              ROW.Field( Of Date? )( GALROREN.Common.DAL.Silos.AssetStorage.Fields.EndDate ),
              ROW.Field( Of Integer? )( GALROREN.Common.DAL.Silos.AssetStorage.Fields.SalesOrderLineID ),
              ROW.Field( Of Date? )( GALROREN.Common.DAL.Silos.AssetStorage.Fields.StartDate ) )
            If Not RESULT.Success Then
              If RESULT.IsNotValidation Then MainForm.LogScreenProcResultError( RESULT, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "AssetStorageGrid_Save" )
              ROW.SetField( Of String )( Fields.AssetStorageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, RESULT.UserErrorMessage )
              ROW.SetField( Of Boolean )( Fields.AssetStorageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True )
              If .AssetStorageGrid.ErrorData Is Nothing Then .AssetStorageGrid.ErrorData = .AssetStorageGrid.Data.Clone
              .AssetStorageGrid.ErrorData.ImportRow( ROW )
              .AssetStorageGrid.ErrorCount += 1
            Else
              .AssetStorageGrid.SuccessCount += 1
            End If
          Next

        End If
        Return .AssetStorageGrid.IsSuccess
      End With
    End Function

    ''' <summary>
    ''' Deletes the current asset by AssetID and returns whether that worked; on failure it logs
    ''' non-validation errors and shows the user message.
    ''' </summary>
    Public Function Delete() As Boolean


      With _cfg.Fields
        Dim RESULT = APSV.DataLayer.Asset.Delete( .AssetID )
        If RESULT.Success Then
          Return True
        Else
          If RESULT.IsNotValidation Then MainForm.LogScreenProcResultError( RESULT, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.Details\DataBinder.vb", "Delete" )
          MessageBoxHelper.ShowOK( RESULT.UserErrorMessage, False )
          Return False
        End If
      End With
    End Function

#End Region

  End Class

End Namespace
