' Creates and configures the controls of an asset pre check in screen: header labels, a
' collapsible filter panel, a single-tab strip with Save, Cancel and Add buttons, a required
' consignment client filter, and a two-level grid of check-in packets and their asset items.
' Everything is built in the constructor. The grid columns are stored in Shared properties of a
' nested structure, whose type is then handed to the Grid constructor, so the column assignments
' must come before the grid is created. Because those properties are Shared, each new Fields
' instance replaces the columns that any earlier instance assigned.
Namespace AssetPreCheckIn.Details

''' <summary>
''' Exposes each control as a public property so that code implementing or consuming the IFields
''' contract can find and place them. The constructor assigns every property except Tabs last, so
''' callers should only read them after construction.
''' </summary>
Public Class Fields

  Implements RalnoRo.WinForms.Interfaces.IFields

  ''' <summary>
  ''' Kept only to hand to the tab strip's custom key handlers at the end of the constructor; it is
  ''' assigned first so it is set by then.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' A nullable per-instance default; callers can overwrite it or set it to Nothing after
  ''' construction.
  ''' </summary>
  Public Property AppScreenID As Integer? = 6010

  'Tab Strip'
  Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
  Public Property AssetPreCheckInTab As RalnoRo.WinForms.Layout.Tabs.Tab
  Public Property AssetPreCheckInSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property AssetPreCheckInCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property AddAssetPreCheckInButton As RalnoRo.WinForms.Controls.Buttons.Button


  Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
  Public Property ConsignmentClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property AssetPreCheckInGrid As RalnoRo.WinForms.Controls.Grids.Grid

  ''' <summary>
  ''' Builds the controls in a fixed order: header, filter panel, tab and its buttons, filter combo
  ''' box, grid columns, grid, and finally the tab strip. The tab must exist before the strip that
  ''' wraps it, and the columns before the grid that is given their structure's type.
  ''' </summary>
  Public Sub New(ByVal configuration As Configuration)

    _cfg = configuration

    Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Asset Pre Check In"}

    Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

    ' The caption joins the current user's display name and role with " - " and is fixed when the
    ' constructor runs, so a later change of user is not reflected. AutoSize is off so the
    ' top-right alignment has a fixed box to align within.
    Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

    Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}

    ' Same caption and font as the expanded label but drawn vertically, so it still reads as
    ' "Filters" when the panel is narrowed by the collapse button.
    Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

    Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}

    Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}

    Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}

    Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}

    ' Starts with an empty caption and is styled bold at 8 points in an opaque RGB colour set
    ' through the three-argument FromArgb overload.
    Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

    ' Only the filter labels and the filter combo box get a design permission of FullControl; the
    ' header labels and panel buttons keep whatever the control defaults are.
    Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl
    Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl
    Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl

    ' The tab's Name matches the second argument given to the TabStrip constructor below, and its
    ' SecurityGroup text is the same string used by the Save and Add buttons, the grid and every
    ' visible grid column; renaming it in one place alone splits them into different groups.
    Me.AssetPreCheckInTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "AssetPreCheckIn", .Caption = "Asset Pre Check In"}
    Me.AssetPreCheckInTab.ControlPermissions.SecurityGroup = "Asset Pre Check In"

    ' Only the Cancel button lacks IsDataAction and a SecurityGroup, unlike Save and Add; none of
    ' the three takes part in default tab order except Add, which leaves DefaultTabStop unset.
    Me.AssetPreCheckInCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

    Me.AssetPreCheckInSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    Me.AssetPreCheckInSaveButton.ControlPermissions.SecurityGroup = "Asset Pre Check In"

    ' IsDataAction is set on a separate line rather than in the initializer, with the same result
    ' as setting it inline as the Save button does.
    Me.AddAssetPreCheckInButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Add Packet", .Name = "AddAssetPreCheckIn", .Height = 29}
    Me.AddAssetPreCheckInButton.IsDataAction = True
    Me.AddAssetPreCheckInButton.ControlPermissions.SecurityGroup = "Asset Pre Check In"

    ' Marked both required and a filter; its label's caption ends in "*" to match the IsRequired
    ' flag, so the two should be changed together.
    Me.ConsignmentClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
    Me.ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl
    Me.ConsignmentClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client: *"}
    Me.ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl

    ' The first six columns carry literal names rather than data field constants, are typed Text
    ' with no caption, and use the Hidden permission, so they hold per-row state flags and error
    ' details rather than displayed data.
    AssetPreCheckInGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Differs from the other hidden state columns only in passing 21 as the fourth argument and
    ' pinning it to the left, so it stays in place when the grid scrolls horizontally.
    AssetPreCheckInGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Key columns bind to field constants from the parent list and are hidden; the grid below uses
    ' the same ASSETPRECHECKINID constant as its parent key.
    AssetPreCheckInGrid_Columns.AssetPreCheckInID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckIn_List.Fields.ASSETPRECHECKINID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.ConsignmentClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckIn_List.Fields.CONSIGNMENTCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Child columns bind to field constants of the item list. AssetPreCheckInID and
    ' ConsignmentClientID exist in both the parent and Child sets but come from different list
    ' classes, so each level reads its own field.
    AssetPreCheckInGrid_Columns.Child.AssetPreCheckInID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckInItem_List.Fields.ASSETPRECHECKINID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.Child.AssetPreCheckInItemID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckInItem_List.Fields.ASSETPRECHECKINITEMID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.Child.ConsignmentClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckInItem_List.Fields.CONSIGNMENTCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Visible data columns switch to ReadOnly permission, supply a header caption, pass a number
    ' in the eleventh argument (50, 28 and 25 here) and name the "Asset Pre Check In" group in the
    ' fourteenth.
    AssetPreCheckInGrid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckIn_List.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Consignment Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.TrackingCode = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckIn_List.Fields.TRACKINGCODE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Tracking Code", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 28, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.ReturnReasonName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckIn_List.Fields.RETURNREASONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Return Reason", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The only column with a Sum summary and right alignment. The "n0" standard .NET format shows
    ' whole numbers with group separators and no decimals, so counts of 1200 and 34 would show as
    ' 1,234 in an en-US culture. The vbCrLf puts the header on two lines.
    AssetPreCheckInGrid_Columns.AssetPreCheckInItemCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckIn_List.Fields.ASSETPRECHECKINITEMCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, "No of" & vbCrLf & "Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
    ' A child column, so it appears under each packet row rather than in the packet row itself.
    AssetPreCheckInGrid_Columns.Child.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckInItem_List.Fields.ASSETSERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The vbCrLf splits the caption into two header lines.
    AssetPreCheckInGrid_Columns.Child.WorkReqAtCheckInYNAnswer = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckInItem_List.Fields.WORKREQATCHECKINYNANSWER, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Needs Work" & vbCrLf & "at Check In?", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Button columns use a literal name prefixed with the grid's name, the Button column type,
    ' FullControl permission and right pinning so they stay visible while data columns scroll.
    AssetPreCheckInGrid_Columns.AddAssetPreCheckInItemButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("ASSETPRECHECKINGRID_ADDASSETPRECHECKINITEMBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Add Asset", 75, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.FullControl, False, True, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Unlike the Add and Delete button columns, this one passes True in the seventh argument and
    ' False in the eighth; the other buttons have the reverse.
    AssetPreCheckInGrid_Columns.EditAssetPreCheckInButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("ASSETPRECHECKINGRID_EDITASSETPRECHECKINBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.FullControl, True, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    AssetPreCheckInGrid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("ASSETPRECHECKINGRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.FullControl, False, True, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The per-item delete button belongs to the Child set and mirrors the parent DeleteButton
    ' arguments, with the same "X" caption and the number 22.
    AssetPreCheckInGrid_Columns.Child.DeleteAssetPreCheckInItemButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("ASSETPRECHECKINGRID_DELETEASSETPRECHECKINITEMBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.FullControl, False, True, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The grid receives the column structure's type rather than column instances, so the Shared
    ' properties assigned above must already hold their columns. The key arguments pair the parent
    ' list's ASSETPRECHECKINID with the item list's ASSETPRECHECKINITEMID, then the parent
    ' ASSETPRECHECKINID with the item list's ASSETPRECHECKINID, which match the key columns
    ' defined in the parent and Child sets.
    Me.AssetPreCheckInGrid = New RalnoRo.WinForms.Controls.Grids.Grid(
    NameOf(Me.AssetPreCheckInGrid),
    GetType(AssetPreCheckInGrid_Columns),
    Common.DAL.Silos.AssetPreCheckIn_List.Fields.ASSETPRECHECKINID,
    RalnoRo.WinForms.Security.PermissionType.FullControl,
    False,
    True,
    False,
    False,
    False,
    False,
    "Asset Pre Check In",
    False,
    Common.DAL.Silos.AssetPreCheckInItem_List.Fields.ASSETPRECHECKINITEMID,
    Common.DAL.Silos.AssetPreCheckIn_List.Fields.ASSETPRECHECKINID,
    Common.DAL.Silos.AssetPreCheckInItem_List.Fields.ASSETPRECHECKINID,
    False,
    False)

    ' Wraps the single tab in a new list; the second argument matches that tab's Name.
    Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({Me.AssetPreCheckInTab}), "AssetPreCheckIn")
    ' Needs the configuration saved in _cfg, which is why that field is assigned at the start of
    ' the constructor.
    Me.Tabs.UseCustomKeyHandlers(_cfg)

  End Sub

  ''' <summary>
  ''' Holds every column of the grid as Shared properties, so there is one set per application
  ''' rather than per Fields instance; each construction of Fields reassigns them all.
  ''' </summary>
  Friend Structure AssetPreCheckInGrid_Columns

    ''' <summary>
    ''' These six state columns are assigned by the constructor before any data column, and all are
    ''' hidden.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AssetPreCheckInID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ConsignmentClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TrackingCode As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ReturnReasonName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AssetPreCheckInItemCount As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AddAssetPreCheckInItemButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property EditAssetPreCheckInButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    ''' <summary>
    ''' Holds the columns for item rows nested under each packet row; like the parent set, its
    ''' properties are Shared and are assigned by the Fields constructor.
    ''' </summary>
    Public Structure Child

      ''' <summary>
      ''' Carries the parent packet ID at item level, the item list's side of the parent-child key
      ''' pair given to the grid.
      ''' </summary>
      Public Shared Property AssetPreCheckInID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property AssetPreCheckInItemID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property ConsignmentClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property WorkReqAtCheckInYNAnswer As RalnoRo.WinForms.Controls.Grids.GridColumn
      ''' <summary>
      ''' Pinned right like the parent button columns, so each item row keeps its delete button in
      ''' view.
      ''' </summary>
      Public Shared Property DeleteAssetPreCheckInItemButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure

  End Structure

End Class
End Namespace
