Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers

Namespace SalesOrderLine_CheckIn.Details

  ''' <summary>
  ''' The Screen Fields.
  ''' </summary>
  Public Class Fields
    Implements IFields

    ' All Screen Fields will come *BEFORE* the declaration of the Grid Columns structure.

    Private ReadOnly _cfg As Configuration 'Backer for the Framework configuration file.

    Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' Screen Title.
      Me.HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(10 + 4),
                .ForeColor = Color.White,
                .Caption = "Asset Check In"
            }

      ' Assign the screen sub title.
      Me.HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(10 + 2),
                .ForeColor = Color.Yellow
            }

      'Display the current user information in the header panel.
      Me.HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }
      'Filter Panel - Expanded Filter Label
      Me.FilterPanelExpandedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(10 + 4),
                .ForeColor = Color.White
            }
      'Filter Panel - Collapsed Filter Label
      Me.FilterPanelCollapsedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(10 + 4),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }
      'Filter Panel - Collapse Button
      Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}

      'Filter Panel - Expand Button
      Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}

      'Filter Panel - Filter Button
      Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}

      'Filter Panel - Clear Button
      Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}


      'Validation Label at the Top of the Filter Panel
      Me.Filter_ValidationLabel = New Label() With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

      Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
      Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
      Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Full


      'Tabs
      Me.MainTab = New Tab() With {
                    .Name = "Main",
                    .Caption = "Asset Check In"
            }
      Me.MainTab.ControlPermissions.SecurityGroup = "Check In"


      Me.AddSalesOrderLine_CheckInButton = New Button() With {.Caption = "Chec&k In Asset (F1)", .Name = "AddSalesOrderLine_CheckIn", .Height = 29, .IsDataAction = True}
      Me.AddSalesOrderLine_CheckInButton.ControlPermissions.SecurityGroup = "Check In"
      Me.StockLocation_DeliveryPalletCheckInButton = New Button() With {.Caption = "Complete P&allet (F2)", .Name = "StockLocation_DeliveryPalletCheckIn", .Height = 29, .IsDataAction = True}
      Me.StockLocation_DeliveryPalletCheckInButton.ControlPermissions.SecurityGroup = "Check In"
      Me.UpdateSalesOrderMode_IsTriageCheckInAndProcessButton = New Button() With {.Caption = "Auto &Process: OFF (F3)", .Name = "UpdateSalesOrderMode_IsTriageCheckInAndProcess", .Height = 29, .IsDataAction = True}
      Me.UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.SecurityGroup = "Check In"
      ' Hidden on the live instance.
      If GALROREN.Common.Helpers.APSV.AppInstance = DBAppInstance.Live Then Me.UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
      Me.UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton = New Button() With {.Caption = "Auto &Destroy: OFF (F6)", .Name = "UpdateSalesOrderMode_IsDisposalCheckInAndDestroy", .Height = 29, .IsDataAction = True}
      Me.UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.SecurityGroup = "Check In"
      ' Hidden on the live instance.
      If GALROREN.Common.Helpers.APSV.AppInstance = DBAppInstance.Live Then Me.UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
      Me.UpdateSalesOrderMode_IsNotCheckInPhotoReqButton = New Button() With {.Caption = "Check I&n Photo: ON (F9)", .Name = "UpdateSalesOrderMode_IsNotCheckInPhotoReq", .Height = 29, .IsDataAction = False}
      Me.UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.ControlPermissions.SecurityGroup = "Check In"
      Me.UpdateSalesOrderMode_IsGasRegulatorCheckInButton = New Button() With {.Caption = "Gas Regulator Check In: OFF (F10)", .Name = "UpdateSalesOrderMode_IsGasRegulatorCheckIn", .Height = 29, .IsDataAction = True}
      Me.UpdateSalesOrderMode_IsGasRegulatorCheckInButton.ControlPermissions.SecurityGroup = "Check In"


      Me.DeliveryPalletStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "DeliveryPalletStockLocationNameFilterTextBox", .IsRequired = True, .IsFilter = True, .Height = 23}
      Me.DeliveryPalletStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full
      Me.DeliveryPalletStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Delivery Pallet: *"}
      Me.DeliveryPalletStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
      Me.IsRecentFilterCheckBox = New CheckBox() With {.Name = "IsRecentFilterCheckBox", .IsFilter = True, .Height = 23}
      Me.IsRecentFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
      Me.IsRecentFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Show Last 10 Assets Only?:"}
      Me.IsRecentFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
      Me.IsCurrentUserFilterCheckBox = New CheckBox() With {.Name = "IsCurrentUserFilterCheckBox", .IsFilter = True, .Height = 23}
      Me.IsCurrentUserFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
      Me.IsCurrentUserFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Show My Assets Only?:"}
      Me.IsCurrentUserFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full


      'Grid Columns

      ' Hidden - must have parameter
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden)

      ' Hidden - must have parameter
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden)

      ' Hidden - must have parameter
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden)

      ' Hidden - must have parameter
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden)

      ' Hidden, FrozenLeft - must have parameter
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden)

      ' Hidden - must have parameter
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden)

      ' CanBeProcessed
      Grid_Columns.CanBeProcessed = New GridColumn(SalesOrderLine_CheckedInList.Fields.CANBEPROCESSED, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False)

      ' DeliveryPalletStockLocationName
      Grid_Columns.DeliveryPalletStockLocationName = New GridColumn(SalesOrderLine_CheckedInList.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden)

      ' IsAllInStock
      Grid_Columns.IsAllInStock = New GridColumn(SalesOrderLine_CheckedInList.Fields.ISALLINSTOCK, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False)

      ' IsCurrentUser
      Grid_Columns.IsCurrentUser = New GridColumn(SalesOrderLine_CheckedInList.Fields.ISCURRENTUSER, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False)

      ' IsRecent
      Grid_Columns.IsRecent = New GridColumn(SalesOrderLine_CheckedInList.Fields.ISRECENT, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False)

      ' SalesOrderID
      Grid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_CheckedInList.Fields.SALESORDERID, ColumnType.RadDropDownList, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False)

      ' SalesOrderLineID - must match the DataViewID of the class
      Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_CheckedInList.Fields.SALESORDERLINEID, ColumnType.RadDropDownList, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False)

      ' TrafficLightID
      Grid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_CheckedInList.Fields.TRAFFICLIGHTID, ColumnType.RadDropDownList, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False)

      ' AssetSerialNo
      Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_CheckedInList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Check In")

      ' StockLocationFullName
      Grid_Columns.StockLocationFullName = New GridColumn(SalesOrderLine_CheckedInList.Fields.STOCKLOCATIONFULLNAME, ColumnType.Text, "Stock Cage" & vbCrLf & "Ref & Layer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "Check In")

      Grid_Columns.PostSeparator103478 = New GridColumn("PostSeparator103478", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False)

      ' ServiceContractName
      Grid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_CheckedInList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In")

      ' ServiceTypeName
      Grid_Columns.ServiceTypeName = New GridColumn(SalesOrderLine_CheckedInList.Fields.SERVICETYPENAME, ColumnType.Text, "Service" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Check In")

      ' AssetMatchTypeName
      Grid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_CheckedInList.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Check In")

      ' AssetStatusName
      Grid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_CheckedInList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In")

      Grid_Columns.PreSeparator103494 = New GridColumn("PreSeparator103494", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False)

      ' CompositeOwnerClientName
      Grid_Columns.CompositeOwnerClientName = New GridColumn(SalesOrderLine_CheckedInList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbCrLf & "(or Suggested)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In")

      ' AssetTypeName
      Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_CheckedInList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Check In")

      ' AssetModelName
      Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_CheckedInList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In")

      ' ModelGroupName
      Grid_Columns.ModelGroupName = New GridColumn(SalesOrderLine_CheckedInList.Fields.MODELGROUPNAME, ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In")

      Grid_Columns.EditSalesOrderLine_StockLayerStockLocationIDButton = New GridColumn("GRID_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON", ColumnType.Button, "Move >>", 62, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Assets", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.IsAllInStock)

      ' ViewAssetServiceItemButton
      Grid_Columns.ViewAssetServiceItemButton = New GridColumn("GRID_VIEWASSETSERVICEITEMBUTTON", ColumnType.Button, "Process >>", 82, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "Asset Processing", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.CanBeProcessed)


      'Grid
      Me.Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrderLine_CheckedInList.Fields.SALESORDERLINEID, PermissionType.Full, False, False, True, False, False, False, "Check In", False)
      Me.Tabs = New TabStrip(New List(Of Tab)({Me.MainTab}), "Main")
      Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#Region "IFields Interface"

    'Screen Title
    Public Property HeaderPanelTitleLabel As Label

    'Screen Sub Title
    Public Property HeaderPanelSubTitleLabel As Label

    'User Info
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label


    Public Property AppScreenID As Integer? = 4076

    Public Property Tabs As TabStrip

    'Tabs
    Public Property MainTab As Tab

#End Region
#Region "Fields"

    Public Property AddSalesOrderLine_CheckInButton As Button ' Check in an asset.

    Public Property StockLocation_DeliveryPalletCheckInButton As Button ' Complete the pallet.

    Public Property UpdateSalesOrderMode_IsTriageCheckInAndProcessButton As Button ' Update The SALES ORDER.

    Public Property UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton As Button ' Update The SALES ORDER.

    Public Property UpdateSalesOrderMode_IsNotCheckInPhotoReqButton As Button ' Update The SALES ORDER.

    Public Property UpdateSalesOrderMode_IsGasRegulatorCheckInButton As Button ' Update The SALES ORDER.

#End Region

#Region "Filters"

    Public Property DeliveryPalletStockLocationNameFilterTextBox As NonMaskedTextBox
    Public Property DeliveryPalletStockLocationNameFilterTextBox_Label As Label
    Public Property IsRecentFilterCheckBox As CheckBox
    Public Property IsRecentFilterCheckBox_Label As Label
    Public Property IsCurrentUserFilterCheckBox As CheckBox
    Public Property IsCurrentUserFilterCheckBox_Label As Label

    Public Property DeliveryPalletStockLocationID As Integer? = Nothing

    Public Property HasNoUserDefaultLocation As Boolean? = Nothing


    Public Property IsActive As Boolean? = Nothing

    Public Property IsDeliveryPalletCheckedIn As Boolean? = Nothing

    Public Property IsDifferentDeliveryPalletLocation As Boolean? = Nothing

    Public Property IsDisposalCheckInAndDestroy As Boolean? = Nothing

    Public Property IsGasRegulatorCheckIn As Boolean? = Nothing

    Public Property IsNotCheckInPhotoReq As Boolean? = Nothing

    Public Property IsSalesOrderCheckedIn As Boolean? = Nothing

    Public Property IsTriageCheckInAndProcess As Boolean? = Nothing

#End Region

#Region "Fields From Filters"

    Public Property SalesOrderID As Integer? = Nothing

    Public Property ConsignmentClientName As String = Nothing

#End Region

#Region "Grid Columns"

    Public Property Grid As Grid

    Friend Structure Grid_Columns

#Region "Request Id Columns"

      Public Shared Property COLUMN_ISVALID As GridColumn

      Public Shared Property COLUMN_HASCHANGED As GridColumn

      Public Shared Property COLUMN_ISDELETED As GridColumn

      Public Shared Property COLUMN_ERRORFLAG As GridColumn

      Public Shared Property COLUMN_ERRORBUTTON As GridColumn

      Public Shared Property COLUMN_ERRORTEXT As GridColumn

#End Region
#Region "Request and General Columns"

      Public Shared Property CanBeProcessed As GridColumn

      Public Shared Property DeliveryPalletStockLocationName As GridColumn

      Public Shared Property IsAllInStock As GridColumn

      Public Shared Property IsCurrentUser As GridColumn

      Public Shared Property IsRecent As GridColumn

      Public Shared Property SalesOrderID As GridColumn

      Public Shared Property SalesOrderLineID As GridColumn

      Public Shared Property TrafficLightID As GridColumn

#End Region
#Region "View Columns"

      Public Shared Property AssetSerialNo As GridColumn

      Public Shared Property StockLocationFullName As GridColumn

      Public Shared Property PostSeparator103478 As GridColumn

      Public Shared Property ServiceContractName As GridColumn

      Public Shared Property ServiceTypeName As GridColumn

      Public Shared Property AssetMatchTypeName As GridColumn

      Public Shared Property AssetStatusName As GridColumn

      Public Shared Property PreSeparator103494 As GridColumn

      Public Shared Property CompositeOwnerClientName As GridColumn

      Public Shared Property AssetTypeName As GridColumn

      Public Shared Property AssetModelName As GridColumn

      Public Shared Property ModelGroupName As GridColumn

      Public Shared Property EditSalesOrderLine_StockLayerStockLocationIDButton As GridColumn

      Public Shared Property ViewAssetServiceItemButton As GridColumn

#End Region

    End Structure

#End Region

  End Class
End Namespace
