' Builds every control for a list screen in one constructor: header labels, a collapsible filter
' panel with two filter combo boxes and their captions, a validation label, and a tab strip with a
' single grid tab. The grid's columns are created first and stored in shared properties of the
' nested Grid_Columns structure. The Grid is then constructed from that structure's type, so the
' column assignments must come before it. The configuration passed in is kept only so the tab
' strip, built last, can set up its key handling. Nothing here wires events or loads data; the
' object just holds configured controls.
Namespace SalesOrderLine_ServiceContractReqSummary.List
''' <summary>
''' Once New returns without an exception, every control property below holds an instance, because
''' the constructor assigns each one. The setters are public, though, so other code can replace any
''' of them afterwards.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' This is set first in New and read only at the very end, by Tabs.UseCustomKeyHandlers.
    ''' Nothing here checks it for Nothing, so the tab strip gets whatever the caller passed in.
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
    ''' This nullable property starts at 5435 on every instance, and nothing in this class changes
    ''' it. Leave the value as it is unless the code that reads it changes too.
    ''' </summary>
    Public Property AppScreenID As Integer? =  5435 


    ''' <summary>
    ''' This strip is built from a list holding only GridTab, so the screen has exactly one tab.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' This grid is constructed after all Grid_Columns properties are filled, and it is given that
    ''' structure's type rather than a list of columns.
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' The order matters in three places. _cfg is stored before anything else because the last
    ''' statement needs it. The shared column properties are assigned before the Grid that receives
    ''' GetType(Grid_Columns) is created. GridTab and Grid exist before the TabStrip is built from
    ''' GridTab. Moving a later block above an earlier one would hand a constructor a Nothing
    ''' reference.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption uses the same literal as the grid tab caption, the tab's security
        ' group, the grid's group argument and the visible columns' group argument. Editing one
        ' literal leaves the others unchanged.
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
        .ForeColor = System.Drawing.Color.White,
        .Caption = "Service Contract Req"
    }


        ' No caption is set here, so the subtitle starts with whatever the Label type defaults to.
        ' Only its font size and colour are fixed here.
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
        .ForeColor = System.Drawing.Color.Yellow
    }


        ' The caption is built once, at construction, from the current user's display name and
        ' role, joined by " - ". A later change of user does not update it. WFSV.CurrentUser must
        ' already be set, otherwise reading DisplayName throws before the label exists. A Nothing
        ' name or role is treated as an empty string by VB string concatenation.
        Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName + " - " + RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
        .ForeColor = System.Drawing.Color.White,
        .TextAlignment = System.Drawing.ContentAlignment.TopRight
    }


        ' This is the expanded and the collapsed filter label share the caption, font and colour.
        ' They differ only in TextOrientation.
        Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Caption = "Filters",
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
        .ForeColor = System.Drawing.Color.White
    }


        ' The vertical orientation lets the same caption run down a narrow strip when the filter
        ' panel is collapsed. Everything else matches the expanded label above.
        Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Caption = "Filters",
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
        .ForeColor = System.Drawing.Color.White,
        .TextOrientation = System.Windows.Forms.Orientation.Vertical
    }


        ' All four filter panel buttons get Height 29. The navigation column's fourth argument,
        ' near the end of the column list, is also 29.
        Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
        .Caption = "<<",
        .Height = 29
    }


        Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
        .Caption = ">>",
        .Height = 29
    }


        Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
        .Caption = "&Filter",
        .Height = 29
    }


        Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
        .Caption = "C&lear",
        .Height = 29
    }


        ' The validation label starts with an empty caption and a custom colour. The
        ' three-argument FromArgb overload takes red, green and blue and makes the colour fully
        ' opaque.
        Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Caption = "",
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.0F, True, False),
        .ForeColor = System.Drawing.Color.FromArgb(255,247,91)
    }


        ' Design permissions are set only on these three filter labels, the two filter combo boxes
        ' and their two labels. The header labels and the filter panel buttons are left at their
        ' defaults. Each assignment relies on ControlPermissions already being present on a
        ' freshly constructed control.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' The tab's Name, "Grid", is the same string passed as the second argument when the
        ' TabStrip is built. That argument names the strip's only tab.
        Me.GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {
        .Name = "Grid",
        .Caption = "Service Contract Req"
    }


        ' The security group string equals the tab caption and the grid's group argument. It is
        ' set after the initializer, on the tab's ControlPermissions object.
        Me.GridTab.ControlPermissions.SecurityGroup = "Service Contract Req"
        ' The Name equals the property name. IsFilter, Height 23 and full design permission are
        ' applied after construction, not in the initializer. The asset type combo box below
        ' follows the same pattern.
        Me.ConsignmentClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
        .Name = "ConsignmentClientIDFilterComboBox"
    }


        Me.ConsignmentClientIDFilterComboBox.IsFilter = True

        Me.ConsignmentClientIDFilterComboBox.Height = 23

        Me.ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' The caption label is marked as a filter label and coloured white to match the other
        ' filter panel text. It also gets its own full design permission just below.
        Me.ConsignmentClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .IsFilterLabel = True,
        .ForeColor = System.Drawing.Color.White,
        .Caption = "Consignment Client:"
    }


        Me.ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' This repeats the consignment client combo box setup field for field, with only the name
        ' changed. Keep the two in step when editing one.
        Me.AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
        .Name = "AssetTypeIDFilterComboBox"
    }


        Me.AssetTypeIDFilterComboBox.IsFilter = True

        Me.AssetTypeIDFilterComboBox.Height = 23

        Me.AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' This label pairs with the asset type combo box the same way the consignment client label
        ' pairs with its combo box.
        Me.AssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .IsFilterLabel = True,
        .ForeColor = System.Drawing.Color.White,
        .Caption = "Asset Type:"
    }


        Me.AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

        ' Six bookkeeping columns come first, each named by a string literal rather than a silo
        ' field. All six are HiddenColumn, FullReadOnly, unpinned apart from the error button, and
        ' have no caption.
        Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      "COLUMN_ISVALID",
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenColumn,
                                      Nothing,
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.FullReadOnly,
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' This is identical to the column above except for its name.
        Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      "COLUMN_HASCHANGED",
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenColumn,
                                      Nothing,
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.FullReadOnly,
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' This differs from the neighbouring bookkeeping columns only in its name.
        Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      "COLUMN_ISDELETED",
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenColumn,
                                      Nothing,
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.FullReadOnly,
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' This matches the other hidden bookkeeping columns; only the name string changes.
        Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      "COLUMN_ERRORFLAG",
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenColumn,
                                      Nothing,
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.FullReadOnly,
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' Unlike the other five bookkeeping columns, this one passes 21 as the fourth argument
        ' instead of Nothing. It is also pinned to the left rather than left unpinned.
        Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      "COLUMN_ERRORBUTTON",
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenColumn,
                                      Nothing,
                                      21,
                                      Telerik.WinControls.UI.PinnedColumnPosition.Left,
                                      RalnoRo.WinForms.Security.PermissionType.FullReadOnly,
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' This has the same settings as the first four bookkeeping columns; only the name differs.
        Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      "COLUMN_ERRORTEXT",
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenColumn,
                                      Nothing,
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.FullReadOnly,
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' The data columns take their names from the
        ' SalesOrderLine_IsCheckedInServiceContractReqSummary silo's Fields constants. The two ID
        ' columns are AliasedColumn, FullReadOnly, with no caption and no group argument.
        Grid_Columns.AssetTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.Fields.ASSETTYPEID,
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.AliasedColumn,
                                      Nothing,
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.FullReadOnly,
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' This is configured exactly like AssetTypeID, apart from its field. The Grid constructor
        ' below passes the same CONSIGNMENTCLIENTID constant as its third argument.
        Grid_Columns.ConsignmentClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.Fields.CONSIGNMENTCLIENTID,
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.AliasedColumn,
                                      Nothing,
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.FullReadOnly,
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' The caption joins "Consignment" and "Client" with CrLf, so the header text splits over
        ' two lines. This name column is HiddenColumn with ReadOnly permission. It passes 50 in
        ' the eleventh position, where AssetTypeName passes 25 and the other columns pass Nothing.
        Grid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.Fields.CONSIGNMENTCLIENTNAME,
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenColumn,
                                      "Consignment" & ControlChars.CrLf + "Client",
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.[ReadOnly],
                                      False,
                                      False,
                                      False,
                                      False,
                                      50,
                                      Nothing,
                                      Nothing,
                                      "Service Contract Req",
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' This mirrors ConsignmentClientName, with a two-line "Asset"/"Type" caption and 25
        ' instead of 50 in the eleventh argument.
        Grid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.Fields.ASSETTYPENAME,
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenColumn,
                                      "Asset" & ControlChars.CrLf + "Type",
                                      Nothing,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.[ReadOnly],
                                      False,
                                      False,
                                      False,
                                      False,
                                      25,
                                      Nothing,
                                      Nothing,
                                      "Service Contract Req",
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' AssetCount is the only right-aligned column, and the only one given format strings. Both
        ' are "n0", the .NET numeric format with group separators and no decimals. Under an
        ' English culture a count of 1234 shows as 1,234, and 12 shows as 12.
        Grid_Columns.AssetCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.Fields.ASSETCOUNT,
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.AliasedColumn,
                                      "No of" & ControlChars.CrLf + "Assets",
                                      60,
                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                      RalnoRo.WinForms.Security.PermissionType.[ReadOnly],
                                      False,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      "Service Contract Req",
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleRight,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      "n0",
                                      "n0",
                                      Nothing
                                  )

        ' The navigation column's name is a literal that does not match its property name, so any
        ' code that finds it by name must use the uppercase string. It is the only column with
        ' Full permission and True in the seventh argument. It is pinned right, captioned ">>",
        ' and passes 29 as its fourth argument.
        Grid_Columns.ViewSalesOrderLine_ServiceContractReqButton = New RalnoRo.WinForms.Controls.Grids.GridColumn(
                                      "GRID_VIEWSALESORDERLINE_SERVICECONTRACTREQBUTTON",
                                      RalnoRo.WinForms.Controls.Grids.ColumnType.NavigationColumn,
                                      ">>",
                                      29,
                                      Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                      RalnoRo.WinForms.Security.PermissionType.Full,
                                      True,
                                      False,
                                      False,
                                      False,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      "Service Contract Req",
                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None,
                                      Nothing,
                                      False,
                                      Nothing,
                                      System.Drawing.ContentAlignment.MiddleLeft,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      Nothing
                                  )

        ' The grid receives the structure's type, not the column instances. The shared properties
        ' above must therefore already be set when this constructor runs. The third argument
        ' reuses the consignment client ID field constant. The group string matches the one given
        ' to every visible column.
        Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid",
                              GetType(Grid_Columns),
                              GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.Fields.CONSIGNMENTCLIENTID,
                              RalnoRo.WinForms.Security.PermissionType.Full,
                              False,
                              False,
                              False,
                              False,
                              False,
                              False,
                              "Service Contract Req",
                              False,
                              Nothing,
                              Nothing,
                              Nothing,
                              False,
                              False)


        ' The second argument, "Grid", matches GridTab.Name; GridTab is the only tab in the list.
        Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {Me.GridTab}, "Grid")

        ' This call comes last because it needs both the finished TabStrip and the configuration
        ' stored at the start of New.
        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' The column holders are Shared, so one set exists for the whole program rather than one per
    ''' Fields instance. Each construction of Fields replaces all twelve with new GridColumn
    ''' objects. Any grid built earlier from GetType(Grid_Columns) then sees the newer instances
    ''' through this type.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property ConsignmentClientID As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property AssetCount As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' This property is assigned the column whose name is the uppercase literal, not a silo
        ''' field constant.
        ''' </summary>
        Public Shared Property ViewSalesOrderLine_ServiceContractReqButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure

End Class
End Namespace
