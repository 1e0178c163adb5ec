' Builds every control a dispatch pallet detail screen needs, all inside one constructor: header
' labels, four tabs, action buttons, a filter combo box, the Main-tab field boxes with their
' labels, and four grids with their column definitions. Each control gets its caption, size and
' either a security group or a design permission, or both. Grid columns live in Shared properties
' of four nested structures. New fills each structure before it builds that grid from the
' structure's type, and some drop-down menu items point at columns filled earlier in the same
' block. The finished tabs are wrapped in a tab strip, and the stored configuration is passed to
' its key handling.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs
Imports Telerik.WinControls.UI



Namespace StockLocation_DispatchPallet.Details
''' <summary>
''' Exposes every screen control as a public property and implements the framework's fields
''' interface. Every control property stays Nothing until New has run, so nothing can read them
''' before construction.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    'Configuration reference
    Private ReadOnly _cfg As Configuration


#Region " Screen Fields "

#Region " Screen Header Fields "

    ''' <summary>
    ''' Created in New as a 14-point white label with the fixed caption "Dispatch Pallet Details";
    ''' no other code in this class changes it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Created as a 12-point yellow label with no caption, so its text has to come from outside
    ''' this class after construction.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Filled once in New from the current user, so its caption does not follow a later change of
    ''' user.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

#End Region

#Region " Screen Properties "

    ''' <summary>
    ''' Starts at a fixed screen identifier. The property is writable and nullable, so code reading
    ''' it cannot assume the starting value is still there.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5648

#End Region

#Region " Mapped Parameter Fields "

    ''' <summary>
    ''' The mapped parameters all start as Nothing. For these nullable types that stays distinct
    ''' from 0 or False, so a reader can tell a value never supplied from one set to zero or false.
    ''' Nothing in this class assigns any of them.
    ''' </summary>
    Public Property DispatchPalletStockLocationID As Integer? = Nothing
    ''' <summary>
    ''' IsClosed and IsNotClosed are independent properties. This class does not keep one the
    ''' negation of the other, so both can be Nothing, both True or both False unless whoever sets
    ''' them ensures otherwise.
    ''' </summary>
    Public Property IsClosed As Boolean? = Nothing
    Public Property IsComplete As Boolean? = Nothing
    Public Property IsEmpty As Boolean? = Nothing
    Public Property IsNotClosed As Boolean? = Nothing
    Public Property IsOnLoad As Boolean? = Nothing
    Public Property PrevIsActive As Boolean? = Nothing
    Public Property StockLocationID As Integer? = Nothing

#End Region

    'Screen Title Fields
    Public Property SubtitleText As String = Nothing
    ''' <summary>
    ''' Shares its name with a column in the layer grid and another in the asset grid, but it is a
    ''' separate nullable value that neither column reads or writes here.
    ''' </summary>
    Public Property TrafficLightID As Integer? = Nothing

#End Region

#Region " Main Tab Fields "

    ''' <summary>
    ''' Runs in a fixed order: header labels, tabs, top buttons, filter controls, Main-tab fields,
    ''' then for each grid its columns before the grid, and last the tab strip. The configuration is
    ''' stored first because the final step hands it to the tab strip's key handlers. The user info
    ''' label reads the current user's display name and role, so a current user has to exist before
    ''' this runs.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        'Set reference to Configuration
        Me._cfg = configuration

        'Set Screen Title
        Me.HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Drawing.Color.White, .Caption = "Dispatch Pallet Details"}
        ' No caption is set, and the SubtitleText property is never copied into this label
        ' anywhere in this class.
        Me.HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Drawing.Color.Yellow}
        ' The caption joins display name and role with " - ". A user shown as "Operator A" with
        ' role "Picker" gets "Operator A - Picker". AutoSize is off and the text is aligned top
        ' right, so the text sits against the right edge of whatever size the layout gives the
        ' label.
        Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, _
                                                                                                .AutoSize = False, _
                                                                                                .Font = StyleHelper.GetFont(8.25F, False, False), _
                                                                                                .ForeColor = Drawing.Color.White, _
                                                                                                .TextAlignment = Drawing.ContentAlignment.TopRight}

#Region " Initialize Layout "

        'Add Main Tab
        Me.MainTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Main", _
                                                                      .Caption = "Main Details"}
        ' All four tabs get the "Dispatch Pallets" security group and a Name. The "Main" name must
        ' match the default tab name passed to the tab strip at the end of New.
        Me.MainTab.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add Main Data Action Buttons / Controls
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Save is flagged as a data action and Cancel is not. Only Save gets a security group, and
        ' Cancel is left without one. Both are 29 high with DefaultTabStop set to False.
        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        'Add Asset Tab
        Me.AssetTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Asset",
                                                                       .Caption = "Assets"}

        ' The Asset tab, like the other three, takes the same group as Main, so a user's access to
        ' "Dispatch Pallets" governs all four tabs alike.
        Me.AssetTab.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        ''Add Movement_DispatchPallet Tab
        Me.Movement_DispatchPalletTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Movement_DispatchPallet",
                                                                                         .Caption = "Asset Movements"}

        Me.Movement_DispatchPalletTab.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        ''Add StockLocationMovement_DispatchPallet Tab
        Me.StockLocationMovement_DispatchPalletTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "StockLocationMovement_DispatchPallet",
                                                                                                      .Caption = "Dispatch Pallet Movements"}

        Me.StockLocationMovement_DispatchPalletTab.ControlPermissions.SecurityGroup = "Dispatch Pallets"



        'Add PrintLabel Action Button and Set Screen Actions with Control Permissions
        Me.PrintLabelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Print La&bel", .Name = "PrintLabel", .Height = 29, .IsDataAction = False}
        ' Print Label is not a data action, unlike Close, Complete All Layers and Move below. By
        ' the usual Windows Forms convention, the character after & is the access key. Across this
        ' class those keys are C, S, b, l, v, d and x, all different, so a new caption should
        ' avoid them.
        Me.PrintLabelButton.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        'Add CloseDispatchPallet Action Button and Set Screen Actions with Control Permissions
        Me.CloseDispatchPalletButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Close Dispatch Pallet", .Name = "CloseDispatchPallet", .Height = 29, .IsDataAction = True}
        ' Close Dispatch Pallet is the one top button under "Dispatch Pallet Close" instead of the
        ' shared "Dispatch Pallets" group, so its access is decided by a different group from the
        ' rest of the screen.
        Me.CloseDispatchPalletButton.ControlPermissions.SecurityGroup = "Dispatch Pallet Close"
        'Add Main_StockLocation_CompleteDispatchPallet Action Button and Set Screen Actions with Control Permissions
        Me.Main_StockLocation_CompleteDispatchPalletButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Comp&lete All Layers", .Name = "StockLocation_CompleteDispatchPallet", .Height = 23, .IsDataAction = True}
        ' Complete All Layers and the buttons that follow are 23 high, against 29 for Save,
        ' Cancel, Print Label and Close.
        Me.Main_StockLocation_CompleteDispatchPalletButton.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        ' Add move stock location button
        Me.Main_EditStockLocation_MoveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Mo&ve >>", .Name = "EditStockLocation_Move", .Height = 23, .IsDataAction = True}
        ' Move is a data action under the "Stock Location Move" group, and Load below sits under
        ' "Dispatch". These are two more groups besides "Dispatch Pallets" that a user needs for
        ' the full set of buttons.
        Me.Main_EditStockLocation_MoveButton.ControlPermissions.SecurityGroup = "Stock Location Move"

        'Add Main Join Action Buttons
        Me.Main_EditDispatchLoadButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Loa&d >>", .Name = "EditDispatchLoad", .Height = 23, .IsDataAction = False}
        ' Load >> is not a data action, matching Print Label and Export.
        Me.Main_EditDispatchLoadButton.ControlPermissions.SecurityGroup = "Dispatch"


        Me.Asset_ExportAssetReportToExcelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "E&xport Asset Report to Excel", .Name = "ExportAssetReportToExcel", .Height = 23, .IsDataAction = False}
        ' Export sits on the Asset tab's button set and uses the shared "Dispatch Pallets" group.
        Me.Asset_ExportAssetReportToExcelButton.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        ' Add Filter Controls
        Me.Asset_DispatchLayerStockLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "Asset_DispatchLayerStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}

        ' The filter combo box and its label get only a FullAccess design permission and no
        ' security group, unlike the field controls below, which all get "Dispatch Pallets".
        ' IsFilter and IsFilterLabel set them apart from ordinary fields.
        Me.Asset_DispatchLayerStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
        Me.Asset_DispatchLayerStockLocationIDFilterComboBox_Label = New Labels.Label() With {.IsFilterLabel = True, .Caption = "Dispatch Pallet Layer:"}
        Me.Asset_DispatchLayerStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

#Region " Tab Fields: Main "

        'Add AddedText Field
        Me.AddedTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "AddedTextTextBox", _
                                                                                                   .Height = 23}
        ' Each Main-tab field goes through the same four steps. Create the control with a Name
        ' equal to its property name, assign the "Dispatch Pallets" group, set a design
        ' permission, then create a caption label with the same group. The text boxes for names
        ' and audit text are ReadOnly. Only the Dispatch Load combo box, the Active check box and
        ' the layer count are FullAccess.
        Me.AddedTextTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        Me.AddedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ' Field labels get the security group but never a design permission; only the controls
        ' they caption do.
        Me.AddedTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Added:"}
        Me.AddedTextTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add ClosedText Field
        Me.ClosedTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ClosedTextTextBox", _
                                                                                                     .Height = 23}
        Me.ClosedTextTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        ' Closed text is read-only like Added, so it is displayed rather than typed in here.
        Me.ClosedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ClosedTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Closed:"}
        Me.ClosedTextTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add CompletedText Field
        Me.CompletedTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "CompletedTextTextBox", _
                                                                                                       .Height = 23}
        Me.CompletedTextTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        Me.CompletedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.CompletedTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Completed:"}
        Me.CompletedTextTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add DispatchLoadID Field
        Me.DispatchLoadIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "DispatchLoadIDComboBox", _
                                                                                                  .Height = 23}
        ' Dispatch Load is one of the three editable fields. It is a combo box and no items are
        ' added to it in this class.
        Me.DispatchLoadIDComboBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        Me.DispatchLoadIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
        Me.DispatchLoadIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Dispatch Load:"}
        Me.DispatchLoadIDComboBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add IsActive Field
        Me.IsActiveCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsActiveCheckBox",
                                                                                            .Height = 23}
        Me.IsActiveCheckBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        ' Active? is editable. PrevIsActive, declared above as a separate nullable property, is
        ' not linked to this box anywhere in this class.
        Me.IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
        Me.IsActiveCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Active?:"}
        Me.IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add LayerCount Field
        Me.LayerCountTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() With {.Name = "LayerCountTextBox",
                                                                                                                   .MaxLength = 9, _
                                                                                                                   .MinValue = 0, _
                                                                                                                   .MaxValue = 2000000000, _
                                                                                                                   .FormatString = "n0",
                                                                                                                   .Height = 23}
        ' The box above takes whole numbers from 0 up to 2,000,000,000 and displays them with
        ' "n0", so 12000 shows as 12,000. It is the only numeric field on the Main tab that is
        ' FullAccess.
        Me.LayerCountTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        Me.LayerCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
        Me.LayerCountTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "No of Layers:"}
        Me.LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add LocationNameText Field
        Me.LocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "LocationNameTextBox", _
                                                                                                      .Height = 23}
        Me.LocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        ' Location is read-only. Its caption "Location:" differs from the "Stock Location:" and
        ' "Dispatch Pallet Ref:" fields further down.
        Me.LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.LocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Location:"}
        Me.LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add SalesOrderLine_IsInStockCount Field
        Me.SalesOrderLine_IsInStockCountTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() With {.Name = "SalesOrderLine_IsInStockCountTextBox", _
                                                                                                                                        .FormatString = "n0",
                                                                                                                                        .Height = 23}
        ' The asset count box uses the same "n0" format as the layer count but sets no MaxLength,
        ' MinValue or MaxValue. Being ReadOnly, it only displays its value, under the caption "No
        ' of Assets:".
        Me.SalesOrderLine_IsInStockCountTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        Me.SalesOrderLine_IsInStockCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.SalesOrderLine_IsInStockCountTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "No of Assets:"}
        Me.SalesOrderLine_IsInStockCountTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add StockLocationNameText Field
        Me.StockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "StockLocationNameTextBox", _
                                                                                                           .Height = 23}
        Me.StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        Me.StockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ' StockLocationName is captioned "Dispatch Pallet Ref:", StockLocationStockLocationName
        ' "Stock Location:" and LocationName "Location:". Their property names are close, so keep
        ' the three apart when binding data.
        Me.StockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Dispatch Pallet Ref:"}
        Me.StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"


        'Add StockLocationStatusNameText Field
        Me.StockLocationStatusNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "StockLocationStatusNameTextBox", _
                                                                                                                  .Height = 23}
        Me.StockLocationStatusNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        ' Status is read-only like the other name fields; it has no edit path on this tab.
        Me.StockLocationStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.StockLocationStatusNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Status:"}
        Me.StockLocationStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        'Add StockLocation_StockLocationNameText Field
        Me.StockLocationStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "StockLocationStockLocationNameTextBox", _
                                                                                                                        .Height = 23}
        Me.StockLocationStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallets"
        Me.StockLocationStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.StockLocationStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Stock Location:"}
        Me.StockLocationStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallets"


#End Region


#End Region

#Region " StockLocation_DispatchLayer Grid Fields "

        'Initialize Columns
        StockLocation_DispatchLayerGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text)
        ' The six COLUMN_ entries repeat unchanged in all four grids. Each is a text column given
        ' only a name and type. The error button is the exception: it is pinned left and carries
        ' 21 in the slot where visible columns carry values such as 60 or 100.
        StockLocation_DispatchLayerGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text)
        StockLocation_DispatchLayerGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text)
        StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text)
        StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, , 21, PinnedColumnPosition.Left)
        StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text)
        ' Key and flag columns get an explicit Nothing for caption and the following slot, no
        ' pinning, and no permission or group. Every captioned data column that follows is
        ' ReadOnly under "Dispatch Pallets".
        StockLocation_DispatchLayerGrid_Columns.DispatchPalletStockLocationID = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.DISPATCHPALLETSTOCKLOCATIONID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None)
        ' IsDispatchLayerComplete and IsNotDispatchLayerComplete are two check-box columns read
        ' from separate list fields. The drop-down menu below passes one to each of its two
        ' completion items, so both have to be assigned before it.
        StockLocation_DispatchLayerGrid_Columns.IsDispatchLayerComplete = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.ISDISPATCHLAYERCOMPLETE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None)
        StockLocation_DispatchLayerGrid_Columns.IsNotDispatchLayerComplete = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.ISNOTDISPATCHLAYERCOMPLETE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None)
        StockLocation_DispatchLayerGrid_Columns.StockLocationID = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.STOCKLOCATIONID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None)
        StockLocation_DispatchLayerGrid_Columns.StockLocationNo = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.STOCKLOCATIONNO, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None)
        StockLocation_DispatchLayerGrid_Columns.TrafficLightID = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.TRAFFICLIGHTID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None)
        ' Captioned "Layer". The StockLocationNo column above has no caption, so the layer's name,
        ' not its number, is what carries this header.
        StockLocation_DispatchLayerGrid_Columns.StockLocationName = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.STOCKLOCATIONNAME, Grids.ColumnType.Text, "Layer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 75, , , "Dispatch Pallets")
        ' The header splits across two lines through vbNewLine. "n0" groups thousands and drops
        ' decimals, so 1500 shows as 1,500. The summary type is Sum.
        StockLocation_DispatchLayerGrid_Columns.AssetCount = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.ASSETCOUNT, Grids.ColumnType.Number, "No of" & vbNewLine & "Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "Dispatch Pallets", Grids.ColumnSummaryType.Sum, "n0", , , Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
        ' Asset Type and Completed By carry 25 in the same later slot where Layer carries 75 and
        ' Status 50.
        StockLocation_DispatchLayerGrid_Columns.AssetTypeName = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.ASSETTYPENAME, Grids.ColumnType.Text, "Asset Type", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")
        ' IsActive is a centred check box. It is also passed as the last argument of the drop-down
        ' column below, so it must be created first or Nothing would be passed.
        StockLocation_DispatchLayerGrid_Columns.IsActive = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.ISACTIVE, Grids.ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "Dispatch Pallets", , , , , Drawing.ContentAlignment.MiddleCenter)
        StockLocation_DispatchLayerGrid_Columns.DispatchLayerCompletedText = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.DISPATCHLAYERCOMPLETEDTEXT, Grids.ColumnType.Text, "Completed By", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")
        ' Status is the last data column before the pinned drop-down, all under the same group.
        StockLocation_DispatchLayerGrid_Columns.StockLocationStatusName = New Grids.GridColumn(StockLocation_DispatchLayerList.Fields.STOCKLOCATIONSTATUSNAME, Grids.ColumnType.Text, "Status", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        ' Three menu items: Assets >>, Mark as Complete and Mark as Not Complete. The complete
        ' item is tied to IsNotDispatchLayerComplete and the undo item to IsDispatchLayerComplete,
        ' a mirrored pairing. Both columns are read here, so they must be assigned earlier. The
        ' completion items use the groups "Stock Cage Layer Complete" and "Delivery Pallet Layer
        ' Complete". The column itself is pinned right under "Universal Full Access".
        StockLocation_DispatchLayerGrid_Columns.GridDropdownButton = New Grids.GridColumn("GridDropdownButton", Grids.ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.FullAccess, , , , , , , , "Universal Full Access", , , , , , , , _
                                                   New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem)({New Grids.DropDownButtonMenuItem("STOCKLOCATION_DISPATCHLAYERGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", "Assets >>", , "GridDropdownButton", "Dispatch Pallets", True), _
                                                                                                             New Grids.DropDownButtonMenuItem("STOCKLOCATION_DISPATCHLAYERGRID_STOCKLOCATION_COMPLETESTOCKLAYERBUTTON", "Mark as Complete", , "GridDropdownButton", "Stock Cage Layer Complete", False, True, , , StockLocation_DispatchLayerGrid_Columns.IsNotDispatchLayerComplete), _
                                                                                                             New Grids.DropDownButtonMenuItem("STOCKLOCATION_DISPATCHLAYERGRID_STOCKLOCATION_UNDOCOMPLETEDISPATCHLAYERBUTTON", "Mark as Not Complete", , "GridDropdownButton", "Delivery Pallet Layer Complete", False, True, , , StockLocation_DispatchLayerGrid_Columns.IsDispatchLayerComplete)}), , , StockLocation_DispatchLayerGrid_Columns.IsActive)

        'Initialize Grid
        Me.StockLocation_DispatchLayerGrid = New Grids.Grid("StockLocation_DispatchLayerGrid", GetType(StockLocation_DispatchLayerGrid_Columns), StockLocation_DispatchLayerList.Fields.STOCKLOCATIONID, , , , True, False, True, , "Dispatch Pallets")


#End Region

#Region " Asset_DispatchPallet Grid Fields "

        'Initialize Columns
        Asset_DispatchPalletGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text)
        ' The same six bookkeeping columns as the layer grid, each a new GridColumn object rather
        ' than one shared with that grid.
        Asset_DispatchPalletGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text)
        Asset_DispatchPalletGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text)
        Asset_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text)
        Asset_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, , 21, PinnedColumnPosition.Left)
        Asset_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text)
        ' AssetID is the key field handed to the grid below. The layer, pallet and TrafficLightID
        ' columns after it follow the same caption-less pattern as in the layer grid.
        Asset_DispatchPalletGrid_Columns.AssetID = New Grids.GridColumn(Asset_DispatchPalletList.Fields.ASSETID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None)
        Asset_DispatchPalletGrid_Columns.DispatchLayerStockLocationID = New Grids.GridColumn(Asset_DispatchPalletList.Fields.DISPATCHLAYERSTOCKLOCATIONID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None)
        Asset_DispatchPalletGrid_Columns.DispatchPalletStockLocationID = New Grids.GridColumn(Asset_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None)
        Asset_DispatchPalletGrid_Columns.TrafficLightID = New Grids.GridColumn(Asset_DispatchPalletList.Fields.TRAFFICLIGHTID, Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None)
        ' "################0" and "d0" both show the number without group separators, unlike the
        ' "n0" used for the layer grid's asset count. Layer 12345 shows as 12345, not 12,345, and
        ' 0 still shows one digit. Its summary type is set explicitly to None.
        Asset_DispatchPalletGrid_Columns.DispatchLayerStockLocationNo = New Grids.GridColumn(Asset_DispatchPalletList.Fields.DISPATCHLAYERSTOCKLOCATIONNO, Grids.ColumnType.Number, "Layer", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "Dispatch Pallets", Grids.ColumnSummaryType.None, , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
        Asset_DispatchPalletGrid_Columns.AssetSerialNo = New Grids.GridColumn(Asset_DispatchPalletList.Fields.ASSETSERIALNO, Grids.ColumnType.Text, "Serial No", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")
        ' Like the other two-word headers, the caption breaks onto a second line through
        ' vbNewLine.
        Asset_DispatchPalletGrid_Columns.ConsignmentClientName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.CONSIGNMENTCLIENTNAME, Grids.ColumnType.Text, "Consignment" & vbNewLine & "Client", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        ' Order numbers use the same separator-free formats and are right-aligned here. The
        ' matching column in the movement grid is left-aligned instead.
        Asset_DispatchPalletGrid_Columns.SalesOrderNo = New Grids.GridColumn(Asset_DispatchPalletList.Fields.SALESORDERNO, Grids.ColumnType.Number, "Consignment" & vbNewLine & "Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "Dispatch Pallets", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
        Asset_DispatchPalletGrid_Columns.DispatchOrderNo = New Grids.GridColumn(Asset_DispatchPalletList.Fields.DISPATCHORDERNO, Grids.ColumnType.Number, "Dispatch" & vbNewLine & "Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "Dispatch Pallets", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
        Asset_DispatchPalletGrid_Columns.OwnerClientName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.OWNERCLIENTNAME, Grids.ColumnType.Text, "Owner", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        Asset_DispatchPalletGrid_Columns.ServiceContractName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.SERVICECONTRACTNAME, Grids.ColumnType.Text, "Service Contract", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        Asset_DispatchPalletGrid_Columns.AssetTypeName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.ASSETTYPENAME, Grids.ColumnType.Text, "Asset Type", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")
        Asset_DispatchPalletGrid_Columns.AssetModelName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.ASSETMODELNAME, Grids.ColumnType.Text, "Model", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        Asset_DispatchPalletGrid_Columns.ModelGroupName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.MODELGROUPNAME, Grids.ColumnType.Text, "Model" & vbNewLine & "Group", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        ' Return Reason and Critical Failure Category sit beside the status columns as read-only
        ' text. None of the asset columns is editable.
        Asset_DispatchPalletGrid_Columns.ReturnReasonName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.RETURNREASONNAME, Grids.ColumnType.Text, "Return Reason", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")
        Asset_DispatchPalletGrid_Columns.CriticalFailureCategoryName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.CRITICALFAILURECATEGORYNAME, Grids.ColumnType.Text, "Critical Failure Category", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        Asset_DispatchPalletGrid_Columns.AssetStatusName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.ASSETSTATUSNAME, Grids.ColumnType.Text, "Asset Status", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        Asset_DispatchPalletGrid_Columns.DispatchApprovedStatusName = New Grids.GridColumn(Asset_DispatchPalletList.Fields.DISPATCHAPPROVEDSTATUSNAME, Grids.ColumnType.Text, "Dispatch Status", , PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")
        ' A button column captioned ">>", pinned right and FullAccess under the "Assets" group.
        ' Its name string follows the upper-case grid-prefix pattern of the drop-down item keys,
        ' not its property name.
        Asset_DispatchPalletGrid_Columns.EditAssetButton = New Grids.GridColumn("ASSET_DISPATCHPALLETGRID_EDITASSETBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.FullAccess, True, , , , , , , "Assets")

        'Initialize Grid
        Me.Asset_DispatchPalletGrid = New Grids.Grid("Asset_DispatchPalletGrid", GetType(Asset_DispatchPalletGrid_Columns), Asset_DispatchPalletList.Fields.ASSETID, , , , True, , , , "Dispatch Pallets")


#End Region

#Region " Movement_DispatchPallet Grid Fields "

        'Initialize Columns
        Movement_DispatchPalletGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text)
        Movement_DispatchPalletGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text)
        Movement_DispatchPalletGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text)
        Movement_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text)
        Movement_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, , 21, PinnedColumnPosition.Left)
        Movement_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text)
        ' FilterDispatchPalletStockLocationID and MovementID get only a name and type, with no
        ' caption, width, permission or group.
        Movement_DispatchPalletGrid_Columns.FilterDispatchPalletStockLocationID = New Grids.GridColumn(Movement_DispatchPalletList.Fields.FILTERDISPATCHPALLETSTOCKLOCATIONID, Grids.ColumnType.Number)
        Movement_DispatchPalletGrid_Columns.MovementID = New Grids.GridColumn(Movement_DispatchPalletList.Fields.MOVEMENTID, Grids.ColumnType.Number)
        ' The visible movement columns leave the pinning slot empty, where the other grids pass
        ' PinnedColumnPosition.None.
        Movement_DispatchPalletGrid_Columns.AssetSerialNo = New Grids.GridColumn(Movement_DispatchPalletList.Fields.ASSETSERIALNO, Grids.ColumnType.Text, "Serial No", , , PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")
        Movement_DispatchPalletGrid_Columns.MovementTypeName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.MOVEMENTTYPENAME, Grids.ColumnType.Text, "Movement" & vbNewLine & "Type", , , PermissionType.ReadOnly, , , , , 30, , , "Dispatch Pallets")
        ' From and To carry 154 in the slot where most text columns carry 25 to 50.
        Movement_DispatchPalletGrid_Columns.FromStockLocationFullName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.FROMSTOCKLOCATIONFULLNAME, Grids.ColumnType.Text, "From", , , PermissionType.ReadOnly, , , , , 154, , , "Dispatch Pallets")
        Movement_DispatchPalletGrid_Columns.ToStockLocationFullName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.TOSTOCKLOCATIONFULLNAME, Grids.ColumnType.Text, "To", , , PermissionType.ReadOnly, , , , , 154, , , "Dispatch Pallets")
        Movement_DispatchPalletGrid_Columns.AssetTypeName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.ASSETTYPENAME, Grids.ColumnType.Text, "Asset" & vbNewLine & "Type", , , PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")
        Movement_DispatchPalletGrid_Columns.AssetModelName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.ASSETMODELNAME, Grids.ColumnType.Text, "Model", , , PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        Movement_DispatchPalletGrid_Columns.ManufacturerName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.MANUFACTURERNAME, Grids.ColumnType.Text, "Manufacturer", , , PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        Movement_DispatchPalletGrid_Columns.OwnerClientName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.OWNERCLIENTNAME, Grids.ColumnType.Text, "Owner", , , PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        Movement_DispatchPalletGrid_Columns.ConsignmentClientName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.CONSIGNMENTCLIENTNAME, Grids.ColumnType.Text, "Consignment" & vbNewLine & "Client", , , PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        ' Left-aligned, unlike the right-aligned order numbers in the asset grid, and formatted
        ' without group separators.
        Movement_DispatchPalletGrid_Columns.SalesOrderNo = New Grids.GridColumn(Movement_DispatchPalletList.Fields.SALESORDERNO, Grids.ColumnType.Number, "Consignment" & vbNewLine & "Order No", 60, , PermissionType.ReadOnly, , , , , , , , "Dispatch Pallets", , , , , Drawing.ContentAlignment.MiddleLeft, , , , "################0", "d0")
        Movement_DispatchPalletGrid_Columns.ServiceContractName = New Grids.GridColumn(Movement_DispatchPalletList.Fields.SERVICECONTRACTNAME, Grids.ColumnType.Text, "Service" & vbNewLine & "Contract", , , PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        ' AddedText appears here as "Movement By", while the Main-tab field of the same name is
        ' captioned "Added:".
        Movement_DispatchPalletGrid_Columns.AddedText = New Grids.GridColumn(Movement_DispatchPalletList.Fields.ADDEDTEXT, Grids.ColumnType.Text, "Movement By", , , PermissionType.ReadOnly, , , , , 25, , , "Dispatch Pallets")

        'Initialize Grid
        Me.Movement_DispatchPalletGrid = New Grids.Grid("Movement_DispatchPalletGrid", GetType(Movement_DispatchPalletGrid_Columns), Movement_DispatchPalletList.Fields.MOVEMENTID, , , , , , , , "Dispatch Pallets")


#End Region

#Region " StockLocationMovement_ItemStockLocation Grid Fields "

        'Initialize Columns
        StockLocationMovementGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text)
        StockLocationMovementGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text)
        StockLocationMovementGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text)
        StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text)
        StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, , 21, PinnedColumnPosition.Left)
        StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text)
        ' HasPickListID and HasStocktakeID are check-box columns that the drop-down items below
        ' each receive, so they are assigned first.
        StockLocationMovementGrid_Columns.HasPickListID = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.HASPICKLISTID, Grids.ColumnType.CheckBox)
        StockLocationMovementGrid_Columns.HasStocktakeID = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.HASSTOCKTAKEID, Grids.ColumnType.CheckBox)
        ' ItemStockLocationID, MovementID, PickListID and StocktakeID are plain number columns
        ' with no caption. MovementID is the key the grid is built with.
        StockLocationMovementGrid_Columns.ItemStockLocationID = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.ITEMSTOCKLOCATIONID, Grids.ColumnType.Number)
        StockLocationMovementGrid_Columns.MovementID = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTID, Grids.ColumnType.Number)
        StockLocationMovementGrid_Columns.PickListID = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.PICKLISTID, Grids.ColumnType.Number)
        StockLocationMovementGrid_Columns.StocktakeID = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.STOCKTAKEID, Grids.ColumnType.Number)
        StockLocationMovementGrid_Columns.MovementTypeName = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTTYPENAME, Grids.ColumnType.Text, "Movement" & vbNewLine & "Type", , , PermissionType.ReadOnly, , , , , 30, , , "Dispatch Pallets")
        StockLocationMovementGrid_Columns.FromLocationName = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.FROMLOCATIONNAME, Grids.ColumnType.Text, "From" & vbNewLine & "Location", , , PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        StockLocationMovementGrid_Columns.FromStockLocationStockLocationName = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONNAME, Grids.ColumnType.Text, "From" & vbNewLine & "Stock Location", , , PermissionType.ReadOnly, , , , , 75, , , "Dispatch Pallets")
        StockLocationMovementGrid_Columns.ToLocationName = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.TOLOCATIONNAME, Grids.ColumnType.Text, "To" & vbNewLine & "Location", , , PermissionType.ReadOnly, , , , , 50, , , "Dispatch Pallets")
        StockLocationMovementGrid_Columns.ToStockLocationStockLocationName = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME, Grids.ColumnType.Text, "To" & vbNewLine & "Stock Location", , , PermissionType.ReadOnly, , , , , 75, , , "Dispatch Pallets")
        ' Two separator columns, 5 in the width slot, bracket the transfer list and stocktake
        ' reference columns. Their name strings match their property names as written.
        StockLocationMovementGrid_Columns.PreSeparator129361 = New Grids.GridColumn("PreSeparator129361", Grids.ColumnType.Separator, , 5, , PermissionType.ReadOnly)
        ' The PickListRef field is shown under the caption "Transfer List Ref".
        StockLocationMovementGrid_Columns.PickListRef = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.PICKLISTREF, Grids.ColumnType.Text, "Transfer List Ref", , , PermissionType.ReadOnly, , , , , 5, , , "Dispatch Pallets")
        StockLocationMovementGrid_Columns.StocktakeRef = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.STOCKTAKEREF, Grids.ColumnType.Text, "Stocktake Ref", , , PermissionType.ReadOnly, , , , , 5, , , "Dispatch Pallets")
        StockLocationMovementGrid_Columns.PostSeparator129369 = New Grids.GridColumn("PostSeparator129369", Grids.ColumnType.Separator, , 5, , PermissionType.ReadOnly)
        StockLocationMovementGrid_Columns.AddedText = New Grids.GridColumn(StockLocationMovement_ItemStockLocationList.Fields.ADDEDTEXT, Grids.ColumnType.Text, "Movement By", , , PermissionType.ReadOnly, , , , , 53, , , "Dispatch Pallets")
        ' Two items: Transfer List >>, tied to HasPickListID under "Transfer Lists", and Stocktake
        ' >>, tied to HasStocktakeID under "Stocktake". The column is pinned right under
        ' "Universal Full Access", like the layer grid's drop-down.
        StockLocationMovementGrid_Columns.GridDropdownButton = New Grids.GridColumn("GridDropdownButton", Grids.ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.FullAccess, , , , , , , , "Universal Full Access", , , , , , , , _
                                                   New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem)({New Grids.DropDownButtonMenuItem("STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON", "Transfer List >>", , "GridDropdownButton", "Transfer Lists", , , , , StockLocationMovementGrid_Columns.HasPickListID), _
                                                                                                             New Grids.DropDownButtonMenuItem("STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON", "Stocktake >>", , "GridDropdownButton", "Stocktake", , , , , StockLocationMovementGrid_Columns.HasStocktakeID)}))

        'Initialize Grid
        Me.StockLocationMovementGrid = New Grids.Grid("StockLocationMovementGrid", GetType(StockLocationMovementGrid_Columns), StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTID, , , , , , , , "Dispatch Pallets")


#End Region

        'Initialize Tabs: Pass in the previously created Tabs and Controls references into a collection of Tabs, and add it to this screen Layout
        Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({MainTab, AssetTab, Movement_DispatchPalletTab, StockLocationMovement_DispatchPalletTab}), "Main")

        'Allow the Tab Keyboard Switching for CTRL + PAGEUP and CTRL + PAGEDOWN to work, so the User can navigate through pages with the same shortcut
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)

    End Sub


    'Tab Strip
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    'Main Tab
    Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab

    'Asset Tab
    Public Property AssetTab As RalnoRo.WinForms.Layout.Tabs.Tab

    'Movement_DispatchPallet Tab
    Public Property Movement_DispatchPalletTab As RalnoRo.WinForms.Layout.Tabs.Tab

    'StockLocationMovement_DispatchPallet Tab
    Public Property StockLocationMovement_DispatchPalletTab As RalnoRo.WinForms.Layout.Tabs.Tab


    'Main Save Data Action Button
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

    'Main Cancel Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    'Print Label Button
    Public Property PrintLabelButton As RalnoRo.WinForms.Controls.Buttons.Button

    'CloseDispatchPallet Button
    Public Property CloseDispatchPalletButton As RalnoRo.WinForms.Controls.Buttons.Button

    'Main_StockLocation_CompleteDispatchPallet Button
    Public Property Main_StockLocation_CompleteDispatchPalletButton As RalnoRo.WinForms.Controls.Buttons.Button

    ' Main_EditStockLocation_Move Button
    Public Property Main_EditStockLocation_MoveButton As RalnoRo.WinForms.Controls.Buttons.Button

    'Main_EditDispatchLoad Button
    Public Property Main_EditDispatchLoadButton As RalnoRo.WinForms.Controls.Buttons.Button

    'Asset_ExportAssetReportToExcel Button
    Public Property Asset_ExportAssetReportToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button

    'Asset_DispatchLayerStockLocationIDFilterComboBox Filter
    Public Property Asset_DispatchLayerStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>
    ''' Assigned once in New with a FullAccess design permission. Replacing it later would drop that
    ''' setting, because the permission lives on the object created there.
    ''' </summary>
    Public Property Asset_DispatchLayerStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

#End Region

#Region " Tab Field Properties "

#Region " Main Tab Field Properties "

    'Add AddedText Field
    Public Property AddedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Each field property pairs a control with its label. Both are set in New with group and
    ''' permission, so assigning a new object afterwards loses those settings unless they are
    ''' applied again.
    ''' </summary>
    Public Property AddedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add ClosedText Field
    Public Property ClosedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ClosedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add CompletedText Field
    Public Property CompletedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property CompletedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add DispatchLoadID Field
    Public Property DispatchLoadIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>
    ''' Dispatch Load is a combo box rather than a text box, the only one among the Main-tab fields.
    ''' </summary>
    Public Property DispatchLoadIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add IsActive Field
    Public Property IsActiveCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsActiveCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add LayerCount Field
    Public Property LayerCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    ''' <summary>
    ''' Typed as a masked numeric box over Integer, so its limits and "n0" format come from the
    ''' constructor settings.
    ''' </summary>
    Public Property LayerCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add LocationNameText Field
    Public Property LocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property LocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add SalesOrderLine_IsInStockCount Field
    Public Property SalesOrderLine_IsInStockCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    ''' <summary>
    ''' Same masked numeric type as the layer count, but read-only and without limits.
    ''' </summary>
    Public Property SalesOrderLine_IsInStockCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add StockLocationNameText Field
    Public Property StockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add StockLocationStatusNameText Field
    Public Property StockLocationStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StockLocationStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    'Add StockLocation_StockLocationNameText Field
    Public Property StockLocationStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' The last of the Main-tab pairs. Its caption "Stock Location:" is distinct from "Dispatch
    ''' Pallet Ref:".
    ''' </summary>
    Public Property StockLocationStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

#End Region


#End Region

#Region " StockLocation_DispatchLayer Grid Column Properties "

    'StockLocation_DispatchLayerGrid
    Public Property StockLocation_DispatchLayerGrid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Holds the column definitions only as Shared properties, so a value of this structure carries
    ''' no data. Every Fields object reads and writes one common set, and each run of New overwrites
    ''' the column objects left by the previous run. The declaration order matches the order New
    ''' assigns them.
    ''' </summary>
    Friend Structure StockLocation_DispatchLayerGrid_Columns

        ''' <summary>
        ''' The six COLUMN_ properties repeat with the same names in all four structures. They are
        ''' separate per structure, so each grid gets its own objects.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

        Public Shared Property DispatchPalletStockLocationID As Grids.GridColumn
        Public Shared Property IsDispatchLayerComplete As Grids.GridColumn
        Public Shared Property IsNotDispatchLayerComplete As Grids.GridColumn
        Public Shared Property StockLocationID As Grids.GridColumn
        Public Shared Property StockLocationNo As Grids.GridColumn
        Public Shared Property TrafficLightID As Grids.GridColumn
        Public Shared Property StockLocationName As Grids.GridColumn
        ''' <summary>
        ''' AssetCount is the only column across the four grids with a Sum summary.
        ''' </summary>
        Public Shared Property AssetCount As Grids.GridColumn
        Public Shared Property AssetTypeName As Grids.GridColumn
        Public Shared Property IsActive As Grids.GridColumn
        Public Shared Property DispatchLayerCompletedText As Grids.GridColumn
        Public Shared Property StockLocationStatusName As Grids.GridColumn
        ''' <summary>
        ''' Shares the name GridDropdownButton with the property in the movement structure. The two
        ''' live in separate structures, so they do not clash, and both columns also use
        ''' "GridDropdownButton" as their name string.
        ''' </summary>
        Public Shared Property GridDropdownButton As Grids.GridColumn


    End Structure

#End Region

#Region " Asset_DispatchPallet Grid Column Properties "

    'Asset_DispatchPalletGrid
    Public Property Asset_DispatchPalletGrid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Same Shared-property pattern, with nineteen data and button columns after the six
    ''' bookkeeping ones.
    ''' </summary>
    Friend Structure Asset_DispatchPalletGrid_Columns

        Public Shared Property COLUMN_ISVALID As Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

        ''' <summary>
        ''' Key column for the asset grid; it has no caption.
        ''' </summary>
        Public Shared Property AssetID As Grids.GridColumn
        Public Shared Property DispatchLayerStockLocationID As Grids.GridColumn
        Public Shared Property DispatchPalletStockLocationID As Grids.GridColumn
        Public Shared Property TrafficLightID As Grids.GridColumn
        ''' <summary>
        ''' The layer number column with separator-free formatting and a summary type of None.
        ''' </summary>
        Public Shared Property DispatchLayerStockLocationNo As Grids.GridColumn
        Public Shared Property AssetSerialNo As Grids.GridColumn
        Public Shared Property ConsignmentClientName As Grids.GridColumn
        Public Shared Property SalesOrderNo As Grids.GridColumn
        Public Shared Property DispatchOrderNo As Grids.GridColumn
        Public Shared Property OwnerClientName As Grids.GridColumn
        Public Shared Property ServiceContractName As Grids.GridColumn
        Public Shared Property AssetTypeName As Grids.GridColumn
        Public Shared Property AssetModelName As Grids.GridColumn
        Public Shared Property ModelGroupName As Grids.GridColumn
        Public Shared Property ReturnReasonName As Grids.GridColumn
        Public Shared Property CriticalFailureCategoryName As Grids.GridColumn
        Public Shared Property AssetStatusName As Grids.GridColumn
        Public Shared Property DispatchApprovedStatusName As Grids.GridColumn
        ''' <summary>
        ''' Its column name string is the upper-case ASSET_DISPATCHPALLETGRID_EDITASSETBUTTON, not
        ''' the property name.
        ''' </summary>
        Public Shared Property EditAssetButton As Grids.GridColumn


    End Structure

#End Region

#Region " Movement_DispatchPallet Grid Column Properties "

    'Movement_DispatchPalletGrid
    Public Property Movement_DispatchPalletGrid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Has neither a drop-down nor a button column, unlike the other three structures.
    ''' </summary>
    Friend Structure Movement_DispatchPalletGrid_Columns

        Public Shared Property COLUMN_ISVALID As Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

        ''' <summary>
        ''' Paired in New with a name and type only, like MovementID below.
        ''' </summary>
        Public Shared Property FilterDispatchPalletStockLocationID As Grids.GridColumn
        ''' <summary>
        ''' MovementID is the key field the movement grid is built with.
        ''' </summary>
        Public Shared Property MovementID As Grids.GridColumn
        Public Shared Property AssetSerialNo As Grids.GridColumn
        Public Shared Property MovementTypeName As Grids.GridColumn
        Public Shared Property FromStockLocationFullName As Grids.GridColumn
        Public Shared Property ToStockLocationFullName As Grids.GridColumn
        Public Shared Property AssetTypeName As Grids.GridColumn
        Public Shared Property AssetModelName As Grids.GridColumn
        Public Shared Property ManufacturerName As Grids.GridColumn
        Public Shared Property OwnerClientName As Grids.GridColumn
        Public Shared Property ConsignmentClientName As Grids.GridColumn
        Public Shared Property SalesOrderNo As Grids.GridColumn
        Public Shared Property ServiceContractName As Grids.GridColumn
        ''' <summary>
        ''' The last column, captioned "Movement By".
        ''' </summary>
        Public Shared Property AddedText As Grids.GridColumn

    End Structure

#End Region

#Region " StockLocationMovement_ItemStockLocation Grid Column Properties "

    'StockLocationMovementGrid
    Public Property StockLocationMovementGrid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' The only structure with separator columns, placed around the two reference columns.
    ''' </summary>
    Friend Structure StockLocationMovementGrid_Columns

        Public Shared Property COLUMN_ISVALID As Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn


        ''' <summary>
        ''' Read by the drop-down items for Transfer List and Stocktake, so it must be assigned
        ''' before GridDropdownButton.
        ''' </summary>
        Public Shared Property HasPickListID As Grids.GridColumn
        Public Shared Property HasStocktakeID As Grids.GridColumn
        Public Shared Property ItemStockLocationID As Grids.GridColumn
        Public Shared Property MovementID As Grids.GridColumn
        Public Shared Property PickListID As Grids.GridColumn
        Public Shared Property StocktakeID As Grids.GridColumn
        Public Shared Property MovementTypeName As Grids.GridColumn
        Public Shared Property FromLocationName As Grids.GridColumn
        Public Shared Property FromStockLocationStockLocationName As Grids.GridColumn
        Public Shared Property ToLocationName As Grids.GridColumn
        Public Shared Property ToStockLocationStockLocationName As Grids.GridColumn
        ''' <summary>
        ''' The digits are part of the name as written, in both this property and its column's name
        ''' string.
        ''' </summary>
        Public Shared Property PreSeparator129361 As Grids.GridColumn
        Public Shared Property PickListRef As Grids.GridColumn
        Public Shared Property StocktakeRef As Grids.GridColumn
        Public Shared Property PostSeparator129369 As Grids.GridColumn
        Public Shared Property AddedText As Grids.GridColumn
        ''' <summary>
        ''' Carries the two-item menu built in New.
        ''' </summary>
        Public Shared Property GridDropdownButton As Grids.GridColumn


    End Structure

#End Region

End Class
End Namespace
