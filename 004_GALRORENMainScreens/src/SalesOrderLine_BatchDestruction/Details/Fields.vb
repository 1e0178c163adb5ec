' Builds every control and grid column for a batch asset destruction screen in a single
' constructor pass, and exposes them as public properties for whatever hosts this IFields
' implementation. The pieces are a header, a collapsible filter panel with two required filter
' inputs (a destroyed date and a handling unit or stock cage name), one tab holding a "Destroy
' All" data-action button, and a grid. The grid's columns live in shared properties of the nested
' Grid_Columns structure, and the Grid is built from that structure's type, so every column must
' be assigned before the Grid is created. The tab strip is assembled last around MainTab and takes
' its key handling from the Configuration passed to the constructor.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLine_BatchDestruction.Details
    ''' <summary>
    ''' Holds only UI definitions and no event handling or data access. Every control is created in
    ''' the constructor, so the properties are non-null once an instance exists unless a caller
    ''' replaces them.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' The configuration is kept for the class's lifetime. Within this class it is read only
        ''' once, when the tab strip's custom key handlers are wired at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Order matters inside this constructor. Grid_Columns.IsDestructionApproved must be
        ''' assigned before the dropdown column that references it. All columns must exist before
        ''' the Grid reads GetType(Grid_Columns). MainTab must exist before the TabStrip wraps it.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            'Header Title & user info
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False), .ForeColor = System.Drawing.Color.White, .Caption = "Batch Asset Destruction"}
            ' The subtitle gets only a font and a yellow colour here and no caption, so it shows
            ' nothing until its Caption is set from outside this class.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False), .ForeColor = System.Drawing.Color.Yellow}
            ' The caption is a snapshot of the current user's display name and role joined by " -
            ' ", taken when the screen is constructed. A later change to WFSV.CurrentUser is not
            ' reflected. AutoSize is off so the top-right alignment applies within whatever width
            ' the layout gives it.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                       .AutoSize = False,
                                                       .Font = StyleHelper.GetFont(8.25, False),
                                                       .ForeColor = Drawing.Color.White,
                                                       .TextAlignment = Drawing.ContentAlignment.TopRight}

            'Filters panel
            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False), .ForeColor = System.Drawing.Color.White}
            ' This is the same "Filters" caption as the expanded label, drawn vertically. One of
            ' the pair is shown for the expanded panel and the other for the collapsed panel.
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False), .ForeColor = System.Drawing.Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons share the 29-pixel height of the filter and clear
            ' buttons, so the filter-panel buttons line up.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' The ampersand marks the access-key letter in the WinForms caption convention: F for
            ' Filter, and L for Clear on the next line.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' The colour is assembled component by component. Red comes from FromArgb(255, 0, 0).R
            ' = 255, green from FromArgb(255, 247, 91).G = 247, and blue from the same colour's B
            ' = 91. The result is RGB(255, 247, 91). The caption starts empty, so the label is
            ' blank until validation text is written to it.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Drawing.Color.FromArgb(System.Drawing.Color.FromArgb(255, 0, 0).R, System.Drawing.Color.FromArgb(255, 247, 91).G, System.Drawing.Color.FromArgb(255, 247, 91).B)}

            ' The filter labels get the Universal_FullAccess design permission. The tab and the
            ' destroy button below are tied to the "Batch Asset Destruction" security group
            ' instead.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal_FullAccess
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal_FullAccess
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal_FullAccess


            ' The tab's Name "Main" is the same string passed as the TabStrip's second argument at
            ' the end of the constructor. Renaming one without the other breaks that match.
            MainTab = New Tab With {.Name = "Main", .Caption = "Batch Asset Destruction"}
            ' The same security-group literal is repeated on the destroy button, on every secured
            ' grid column and in the grid constructor. A rename has to change every occurrence.
            MainTab.ControlPermissions.SecurityGroup = "Batch Asset Destruction"
            ' The control's Name is "SalesOrderLine_DestroyAll", not the property name. Anything
            ' that locates the button by name must use that string. IsDataAction is set only on
            ' this button.
            Main_SalesOrderLine_DestroyAllButton = New Button With {.Caption = "&Destroy All Assets", .Name = "SalesOrderLine_DestroyAll", .Height = 23, .IsDataAction = True}
            Main_SalesOrderLine_DestroyAllButton.ControlPermissions.SecurityGroup = "Batch Asset Destruction"

            ' Both bounds use CDate on "01/01/…". Day and month are both 1, so the result is the
            ' same whether the current culture reads the string as day-first or month-first. The
            ' display format is day/month/four-digit year.
            DestroyedDateFilterDatePicker = New DatePicker With {.Name = "DestroyedDateFilterDatePicker",
                                                              .FormatString = "dd/MM/yyyy",
                                                              .IsRequired = True,
                                                              .MinValue = CDate("01/01/1900"),
                                                              .MaxValue = CDate("01/01/2050"),
                                                              .IsFilter = True,
                                                              .Height = 23}
            ' The date filter is open to all users through Universal_FullAccess, like the filter
            ' labels, rather than gated by the security group.
            DestroyedDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Universal_FullAccess


            ' The trailing asterisk in the caption signals that the paired date picker has
            ' IsRequired set. Keep the two in step if either changes.
            DestroyedDateFilterDatePicker_Label = New Label
            With DestroyedDateFilterDatePicker_Label
                .IsFilterLabel = True
                .ForeColor = System.Drawing.Color.White
                .Caption = "Destroyed Date: *"
                .ControlPermissions.DesignPermissionType = PermissionType.Universal_FullAccess
            End With

            ' This is the second required filter, alongside the date. Because both carry
            ' IsRequired and IsFilter, a filter run needs both a date and a handling unit or stock
            ' cage name.
            StockLocationNameFilterTextBox = New NonMaskedTextBox With {.Name = "StockLocationNameFilterTextBox",
                                                                             .IsRequired = True,
                                                                             .IsFilter = True,
                                                                             .Height = 23}
            StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_FullAccess


            ' The caption asterisk again mirrors IsRequired on the text box above. The "/"
            ' reflects that the text box accepts either a handling unit or a stock cage name.
            StockLocationNameFilterTextBox_Label = New Label
            With StockLocationNameFilterTextBox_Label
                .IsFilterLabel = True
                .ForeColor = System.Drawing.Color.White
                .Caption = "Handling Unit / Stock Cage: *"
                .ControlPermissions.DesignPermissionType = PermissionType.Universal_FullAccess
            End With

            ' The six COLUMN_ columns use literal names rather than names from
            ' SalesOrderLine_DestructionList.Fields. All are created with PermissionType.Hidden,
            ' so they carry row state without being shown.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Auto, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Auto, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Auto, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Auto, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only COLUMN_ column given a width, 21, and pinned left. Otherwise it
            ' matches its siblings and is still Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Auto, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Auto, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The columns from here to TrafficLightID take their names from
            ' SalesOrderLine_DestructionList.Fields, so the names track that list's field
            ' constants. Every one of them is Hidden and has no header caption.
            Grid_Columns.AssetID = New GridColumn(SalesOrderLine_DestructionList.Fields.ASSETID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DestroyedDate = New GridColumn(SalesOrderLine_DestructionList.Fields.DESTROYEDDATE, ColumnType.Auto, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The checkbox-typed column stays hidden but is still needed. The "Undo Destruction
            ' Approval" menu item below is given this exact column object, so it must be assigned
            ' before the dropdown column is built.
            Grid_Columns.IsDestructionApproved = New GridColumn(SalesOrderLine_DestructionList.Fields.ISDESTRUCTIONAPPROVED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_DestructionList.Fields.SALESORDERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This field name is also passed to the Grid constructor as its key argument, so this
            ' hidden column is not decorative.
            Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_DestructionList.Fields.SALESORDERLINEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationName = New GridColumn(SalesOrderLine_DestructionList.Fields.STOCKLOCATIONNAME, ColumnType.Auto, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_DestructionList.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the first visible column. The secured columns from here on pass "Batch Asset
            ' Destruction" as their security group, unlike the hidden columns, which pass Nothing.
            ' The three columns from here through the following separator are pinned left, so they
            ' stay in view while the rest scroll.
            Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_DestructionList.Fields.ASSETSERIALNO, ColumnType.Auto, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.Secured, False, False, False, False, 25, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Headers containing vbCrLf render on two lines, here "Handling" over "Unit". The same
            ' pattern keeps other wide captions narrow.
            Grid_Columns.HandlingUnitStockLocationName = New GridColumn(SalesOrderLine_DestructionList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Auto, "Handling" & vbCrLf & "Unit", Nothing, PinnedColumnPosition.Left, PermissionType.Secured, False, False, False, False, 75, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLayerStockLocationFullName = New GridColumn(SalesOrderLine_DestructionList.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Auto, "Stock Cage" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.Left, PermissionType.Secured, False, False, False, False, 152, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This 5-wide separator is pinned left. It sits right after the three pinned columns
            ' and marks the edge of the frozen block.
            Grid_Columns.PostSeparator121522 = New GridColumn("PostSeparator121522", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_DestructionList.Fields.ASSETMATCHTYPENAME, ColumnType.Auto, "Check In" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 40, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_DestructionList.Fields.ASSETSTATUSNAME, ColumnType.Auto, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CriticalFailureCategoryName = New GridColumn(SalesOrderLine_DestructionList.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.Auto, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only data column with a fixed width (90) and centred content. Both
            ' format strings are "dd MMM yyyy", a two-digit day, an abbreviated month name and a
            ' four-digit year. It also passes Nothing where its neighbours pass a number.
            Grid_Columns.DestructionApprovedDate = New GridColumn(SalesOrderLine_DestructionList.Fields.DESTRUCTIONAPPROVEDDATE, ColumnType.Auto, "Destruction" & vbCrLf & "Approved Date", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Unlike the earlier separator, this one and the one after the receipt column are not
            ' pinned. They split the scrolling columns into groups.
            Grid_Columns.PreSeparator121504 = New GridColumn("PreSeparator121504", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_DestructionList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Auto, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The header reads "Receipt Ref No" although the source field is the weighbridge
            ' ticket name. Search by the field constant, not by the visible caption.
            Grid_Columns.WeighbridgeTicketName = New GridColumn(SalesOrderLine_DestructionList.Fields.WEIGHBRIDGETICKETNAME, ColumnType.Auto, "Receipt" & vbCrLf & "Ref No", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 20, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PreSeparator121509 = New GridColumn("PreSeparator121509", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The columns from here to the end of the data set are secured, unpinned and have
            ' single- or two-line captions. Their order in this constructor matches the order of
            ' the structure's properties.
            Grid_Columns.OwnerClientName = New GridColumn(SalesOrderLine_DestructionList.Fields.OWNERCLIENTNAME, ColumnType.Auto, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_DestructionList.Fields.ASSETTYPENAME, ColumnType.Auto, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 25, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_DestructionList.Fields.ASSETMODELNAME, ColumnType.Auto, "Model", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_DestructionList.Fields.MANUFACTURERNAME, ColumnType.Auto, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_DestructionList.Fields.BADGECLIENTNAME, ColumnType.Auto, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientName = New GridColumn(SalesOrderLine_DestructionList.Fields.LABELCLIENTNAME, ColumnType.Auto, "Label", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the last data column. Only the dropdown column, pinned right, follows it.
            Grid_Columns.ServiceContractFullName = New GridColumn(SalesOrderLine_DestructionList.Fields.SERVICECONTRACTFULLNAME, ColumnType.Auto, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 65, Nothing, Nothing, "Batch Asset Destruction", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The dropdown column is pinned right with width 100, so its "View Related >>" button
            ' stays visible. It uses the Universal_FullAccess permission and group, while each
            ' menu item carries its own group string. Two items open related asset and consignment
            ' order screens. The undo item takes the live IsDestructionApproved column object as
            ' its last argument and passes True where the others pass False. If the column
            ' assignment above were moved after this line, that argument would be Nothing on a
            ' first construction, or an earlier instance's column.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Universal_FullAccess,
                                                             False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
                                                             New List(Of DropDownButtonMenuItem) From
                                                             {
                                                                 New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing),
                                                                 New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing),
                                                                 New DropDownButtonMenuItem("GRID_UNDOAPPROVEDESTRUCTIONBUTTON", "Undo Destruction Approval", Nothing, "GridDropdownButton", "Batch Asset Destruction", False, True, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.IsDestructionApproved)
                                                             },
                                                             Nothing, Nothing, Nothing)

            ' This line reads the column set through GetType(Grid_Columns), so it must stay after
            ' every Grid_Columns assignment. Sales order line ID is the key field, and the grid
            ' uses the same security-group literal as its secured columns.
            Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrderLine_DestructionList.Fields.SALESORDERLINEID, PermissionType.Universal_FullAccess, False, False, True, False, False, False, "Batch Asset Destruction", False, Nothing, Nothing, Nothing, False, False)

            ' The strip holds a single tab. "Main" names the tab to select, which must equal
            ' MainTab.Name.
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
            ' The stored configuration is handed over here, and the tab strip receives the
            ' screen's custom key handlers from it.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#Region "Grid Columns"
        ''' <summary>
        ''' The properties are Shared, so every Fields instance writes to the same column objects.
        ''' Constructing a second screen replaces the columns that any earlier instance's grid and
        ''' menu items were built with.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            ''' <summary>
            ''' These six hidden COLUMN_ properties are assigned first in the constructor, before
            ''' any data column.
            ''' </summary>
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property AssetID As GridColumn
            Public Shared Property DestroyedDate As GridColumn
            Public Shared Property IsDestructionApproved As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property StockLocationName As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property HandlingUnitStockLocationName As GridColumn
            Public Shared Property StockLayerStockLocationFullName As GridColumn
            ''' <summary>
            ''' The separator properties have no data field behind them. The constructor builds each
            ''' with ColumnType.Separator under its own property name.
            ''' </summary>
            Public Shared Property PostSeparator121522 As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property CriticalFailureCategoryName As GridColumn
            Public Shared Property DestructionApprovedDate As GridColumn
            Public Shared Property PreSeparator121504 As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property WeighbridgeTicketName As GridColumn
            Public Shared Property PreSeparator121509 As GridColumn
            Public Shared Property OwnerClientName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn
            Public Shared Property ServiceContractFullName As GridColumn

            ''' <summary>
            ''' The dropdown column is declared last and assigned last. Its menu item depends on
            ''' IsDestructionApproved having been assigned earlier.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure
#End Region

#Region "Properties"
        ''' <summary>
        ''' The three header labels are the title (fixed caption), the subtitle (no caption set
        ''' here) and the user/role line.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' The filter and clear buttons are created with mnemonics in their captions. Their click
        ''' behaviour is not defined in this class.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label

        ''' <summary>
        ''' This pair toggles between the expanded and collapsed filter panel. Each goes with the
        ''' matching expanded or collapsed "Filters" label.
        ''' </summary>
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

        ''' <summary>
        ''' Starts with an empty caption and a bold 8-point font in RGB(255, 247, 91).
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Nullable, initialised to a fixed value before the constructor body runs and not changed
        ''' anywhere in this class.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5450

        ''' <summary>
        ''' Built last in the constructor from a list containing only MainTab.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        ''' <summary>
        ''' Secured by the same group as MainTab and marked as a data action.
        ''' </summary>
        Public Property Main_SalesOrderLine_DestroyAllButton As Button

        ''' <summary>
        ''' The date picker and its label form a pair. Both are filter controls, and the label's
        ''' asterisk matches the picker's IsRequired.
        ''' </summary>
        Public Property DestroyedDateFilterDatePicker As DatePicker
        Public Property DestroyedDateFilterDatePicker_Label As Label

        ''' <summary>
        ''' The text box and its label form the second required filter pair. The label is flagged
        ''' with IsFilterLabel, the text box with IsFilter.
        ''' </summary>
        Public Property StockLocationNameFilterTextBox As NonMaskedTextBox
        Public Property StockLocationNameFilterTextBox_Label As Label
        ''' <summary>
        ''' These three nullable flags start as Nothing and are never assigned in this class, so
        ''' Nothing means "not set" until something outside writes them.
        ''' </summary>
        Public Property IsHandlingUnit As Boolean? = Nothing
        Public Property IsInternal As Boolean? = Nothing
        Public Property IsMarkAsInactive As Boolean? = Nothing

        ''' <summary>
        ''' Assigned only after all Grid_Columns properties exist, with sales order line ID as its
        ''' key field.
        ''' </summary>
        Public Property Grid As Grid

#End Region

    End Class
End Namespace
