' Builds every control of the dispatch-pallet list screen in one constructor: the header labels,
' the collapsible filter panel and its buttons, one text box and five combo boxes with their
' captions, a single grid tab, and the grid with its column definitions. The controls are exposed
' as properties; nothing here places them, handles events or loads data. Column definitions are
' first stored in the shared properties of the nested Grid_Columns structure, and only then is the
' grid created from that structure's type. The tab strip is built around the grid tab last and
' then given the stored configuration for its key handling.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces

Namespace StockLocation_DispatchPallet.List
''' <summary>
''' Satisfies IFields by exposing the ready-built controls as properties. Every control is created
''' in the constructor, so a maintainer adding a control must both declare the property and assign
''' it there.
''' </summary>
Public Class Fields
	Implements IFields

	''' <summary>
	''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers once the tab strip
	''' exists; no other code here reads it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#Region "Header"

	''' <summary>
	''' Header labels. The subtitle label is given no caption below, so it shows nothing until other
	''' code assigns one.
	''' </summary>
	Property HeaderPanelTitleLabel As Labels.Label
	Property HeaderPanelSubTitleLabel As Labels.Label
	Property HeaderPanelUserInfoLabel As Labels.Label

#End Region

#Region "Filter Panel"

	''' <summary>
	''' The filter panel has two captions and two toggle buttons, one pair for each panel state. The
	''' expanded and collapsed labels share the caption "Filters", and only the collapsed one is
	''' drawn vertically.
	''' </summary>
	Property FilterPanelClearButton As Buttons.Button
	Property FilterPanelFilterButton As Buttons.Button
	Property FilterPanelExpandedFilterLabel As Labels.Label
	Property FilterPanelCollapsedFilterLabel As Labels.Label
	Property FilterPanelCollapseButton As Buttons.Button
	Property FilterPanelExpandButton As Buttons.Button

	''' <summary>
	''' Label that starts without text and sits in the filter panel beside the filter controls.
	''' </summary>
	Property Filter_ValidationLabel As Labels.Label

#End Region

#Region "Screen Objects"

	''' <summary>
	''' Nullable integer given 6060 as its initial value on each new instance; callers can replace
	''' it or set it to Nothing.
	''' </summary>
	Property AppScreenID As Integer? = 6060

	''' <summary>
	''' The tab strip holds only GridTab. Both are assigned in the constructor, GridTab first,
	''' because the strip is built from a list that contains it.
	''' </summary>
	Property Tabs As TabStrip
	Property GridTab As Tab

    ' Grid Filters
    Public Property DispatchPalletStockLocationNameFilterTextBox As TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Each filter input below is paired with a caption label declared next to it. The caption text
    ''' is set only in the constructor.
    ''' </summary>
    Public Property DispatchPalletStockLocationNameFilterTextBox_Label As Labels.Label

    ''' <summary>
    ''' None of the five combo boxes gets any items in this file, so they are empty until other code
    ''' fills them.
    ''' </summary>
    Public Property LocationIDFilterComboBox As ComboBoxes.ComboBox
    Public Property LocationIDFilterComboBox_Label As Labels.Label

    Public Property StockLocationStockLocationIDFilterComboBox As ComboBoxes.ComboBox
    Public Property StockLocationStockLocationIDFilterComboBox_Label As Labels.Label

    Public Property DispatchLoadIDFilterComboBox As ComboBoxes.ComboBox
    Public Property DispatchLoadIDFilterComboBox_Label As Labels.Label

    Public Property DispatchOrderIDFilterComboBox As ComboBoxes.ComboBox
    Public Property DispatchOrderIDFilterComboBox_Label As Labels.Label

    Public Property FilterStockLocationStatusIDFilterComboBox As ComboBoxes.ComboBox
    Public Property FilterStockLocationStatusIDFilterComboBox_Label As Labels.Label

    ''' <summary>
    ''' Created only after every Grid_Columns property has been assigned, because its constructor
    ''' receives the Grid_Columns type.
    ''' </summary>
    Public Property Grid As Grids.Grid

#End Region

	''' <summary>
	''' Order matters in this constructor. GridTab must exist before the TabStrip list is built,
	''' every Grid_Columns property must be assigned before the Grid is created from that type, and
	''' Tabs must exist before UseCustomKeyHandlers is called on it. Because the column properties
	''' are Shared, each new Fields instance overwrites the column objects that earlier instances
	''' stored.
	''' </summary>
	Public Sub New(ByVal configuration As Configuration)
		_cfg = configuration

		HeaderPanelTitleLabel = New Labels.Label With {
				.Font = StyleHelper.GetFont(14),
				.ForeColor = Color.White,
                .Caption = "Dispatch Pallets"
            }

        ' Yellow and one size smaller than the 14-point title, with no caption at this point.
        HeaderPanelSubTitleLabel = New Labels.Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }

        ' The caption is interpolated once, here, from the current user's display name and role
        ' joined by " - ". If the current user changes later, the label keeps the old text.
        ' AutoSize is off and the text is aligned TopRight, so the label's size must be set
        ' elsewhere for the right alignment to have any effect.
        HeaderPanelUserInfoLabel = New Labels.Label With {
            .Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}",
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }


        FilterPanelExpandedFilterLabel = New Labels.Label With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14),
				.ForeColor = Color.White
			}

        FilterPanelCollapsedFilterLabel = New Labels.Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' The collapse and expand buttons use "<<" and ">>" as captions; the grid's edit button
        ' column further down reuses ">>".
        FilterPanelCollapseButton = New Buttons.Button With {
            .Caption = "<<",
            .Height = 29  ' Set the height to 29
        }

        FilterPanelExpandButton = New Buttons.Button With {
            .Caption = ">>",
            .Height = 29  ' Set the height to 29
        }

	    ' In WinForms captions the ampersand marks the next letter as the access key, so this
	    ' button answers to Alt+F and the Clear button to Alt+L.
	    FilterPanelFilterButton = New Buttons.Button With {
				.Caption = "&Filter",
				.Height = 29  ' Set the height to 29
			}

        FilterPanelClearButton = New Buttons.Button With {
            .Caption = "C&lear",
            .Height = 29  ' Set the height to 29
        }

        ' The caption is bold 8-point text in a fixed custom color rather than one of the named
        ' colors used by the other labels.
        Filter_ValidationLabel = New Labels.Label With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' Only these three panel labels get PermissionType.None. The header labels and the four
        ' filter-panel buttons keep whatever DesignPermissionType the control classes start with.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
		FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
		Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

        ' TABS & SECURITY NODES
        ' @FIELDS_GRID_TAB_BEGIN@ (DO NOT DELETE THIS LINE or modify it in any way)
        GridTab = New Tab With {
				.Name = "Grid",
				.Caption = "Dispatch Pallets"
			}
        ' The same group text "Dispatch Pallets" is passed to each visible grid column and to the
        ' grid itself below. Renaming it here alone would put the tab out of step with them.
        GridTab.ControlPermissions.SecurityGroup = "Dispatch Pallets"

        ' @FIELDS_GRID_TAB_END@ (DO NOT DELETE THIS LINE or modify it in any way)

        DispatchPalletStockLocationNameFilterTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "DispatchPalletStockLocationNameFilterTextBox",
                .PlaceholderText = "Super Filter",
                .IsFilter = True,
                .Height = 23
                }
        ' Each filter control's Name equals its property name, and each control and caption label
        ' is set to PermissionType.None the same way.
        DispatchPalletStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

        ' The caption matches the "Dispatch Pallet Ref" header of the
        ' DispatchPalletStockLocationName column, so the text box appears paired with that column.
        DispatchPalletStockLocationNameFilterTextBox_Label = New Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Dispatch Pallet Ref:"
                }
        DispatchPalletStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        LocationIDFilterComboBox = New ComboBoxes.ComboBox With {
               .Name = "LocationIDFilterComboBox",
               .IsFilter = True,
               .Height = 23
               }
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        LocationIDFilterComboBox_Label = New Labels.Label() With {
               .IsFilterLabel = True,
               .ForeColor = Color.White,
               .Caption = "Location:"
               }
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


        ' The combo box and label setup follows the same pattern for the stock location, dispatch
        ' load, dispatch order and status filters: IsFilter set, height 23, the Name equal to the
        ' property name, and permissions cleared.
        StockLocationStockLocationIDFilterComboBox = New ComboBoxes.ComboBox With {
                .Name = "StockLocationStockLocationIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
                }
        StockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        StockLocationStockLocationIDFilterComboBox_Label = New Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Stock Location:"
                }
        StockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


        DispatchLoadIDFilterComboBox = New ComboBoxes.ComboBox With {
                .Name = "DispatchLoadIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
                }
        DispatchLoadIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        DispatchLoadIDFilterComboBox_Label = New Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Dispatch Load:"
                }
        DispatchLoadIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The order filter follows straight on from the load label with no blank line between
        ' them, but it is built the same way as the others.
        DispatchOrderIDFilterComboBox = New ComboBoxes.ComboBox With {
                .Name = "DispatchOrderIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
                }
        DispatchOrderIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        DispatchOrderIDFilterComboBox_Label = New Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Dispatch Order:"
                }
        DispatchOrderIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' The status filter's property name starts with "Filter", matching the
        ' FilterStockLocationStatusID column constant defined below.
        FilterStockLocationStatusIDFilterComboBox = New ComboBoxes.ComboBox With {
                .Name = "FilterStockLocationStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
                }
        FilterStockLocationStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        FilterStockLocationStatusIDFilterComboBox_Label = New Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Status:"
                }
        FilterStockLocationStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


        ' @FIELDS_GRID_COLUMNS_BEGIN@ (DO NOT DELETE THIS LINE or modify it in any way)
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The first six columns use literal "COLUMN_" names instead of list field constants. Each
        ' is a Text column with PermissionType.Edit, no caption, no group and every boolean False.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from its five siblings only by passing 21 in the fourth position and pinning to
        ' the left, so it stays at the left edge while the grid scrolls sideways.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21,
                Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The seven ID columns take their names from StockLocation_DispatchPalletList.Fields
        ' constants. They are Number columns with PermissionType.Edit, no caption and no group,
        ' unlike the captioned columns after them.
        Grid_Columns.DispatchLoadID = New GridColumn(StockLocation_DispatchPalletList.Fields.DISPATCHLOADID, ColumnType.Number, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchOrderID = New GridColumn(StockLocation_DispatchPalletList.Fields.DISPATCHORDERID, ColumnType.Number, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchPalletStockLocationID = New GridColumn(StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONID, ColumnType.Number, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterStockLocationStatusID = New GridColumn(StockLocation_DispatchPalletList.Fields.FILTERSTOCKLOCATIONSTATUSID, ColumnType.Number, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New GridColumn(StockLocation_DispatchPalletList.Fields.LOCATIONID, ColumnType.Number, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockLocationStockLocationID = New GridColumn(StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTOCKLOCATIONID, ColumnType.Number, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The last column without a caption. From here on, each column has a caption,
        ' PermissionType.View and the "Dispatch Pallets" group.
        Grid_Columns.TrafficLightID = New GridColumn(StockLocation_DispatchPalletList.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False,
                Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The CrLf splits the header across two lines, so "Dispatch" sits above "Pallet Ref". The
        ' caption columns use the same device for "Stock Location", "Dispatch Load" and the
        ' others.
        Grid_Columns.DispatchPalletStockLocationName = New GridColumn(StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONNAME, ColumnType.Text,
                "Dispatch" & ControlChars.CrLf & "Pallet Ref", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                75, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The Text columns pass a number in the eleventh position (75, 50, 8 or 25) and Nothing in
        ' the fourth. The Number columns with captions do the reverse, passing 60 in the fourth.
        Grid_Columns.LocationName = New GridColumn(StockLocation_DispatchPalletList.Fields.LOCATIONNAME, ColumnType.Text,
                "Location", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                50, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockLocationStockLocationName = New GridColumn(StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text,
                "Stock" & ControlChars.CrLf & "Location", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                75, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Named DispatchLoadNoText and typed as Text, so the load number comes to the grid as a
        ' string with no numeric formatting.
        Grid_Columns.DispatchLoadNoText = New GridColumn(StockLocation_DispatchPalletList.Fields.DISPATCHLOADNOTEXT, ColumnType.Text,
                "Dispatch" & ControlChars.CrLf & "Load", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                8, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Right-aligned with two standard .NET format strings. "################0" prints at least
        ' one digit and no group separator, so 1234 shows as "1234". "d0" also prints the integer
        ' without separators.
        Grid_Columns.DispatchOrderNo = New GridColumn(StockLocation_DispatchPalletList.Fields.DISPATCHORDERNO, ColumnType.Number,
                "Dispatch" & ControlChars.CrLf & "Order No", 60,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                Nothing, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

        ' The order status is shown as text, next to the order number.
        Grid_Columns.DispatchOrderStatusName = New GridColumn(StockLocation_DispatchPalletList.Fields.DISPATCHORDERSTATUSNAME, ColumnType.Text,
                "Dispatch" & ControlChars.CrLf & "Order Status", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                25, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' "n0" groups thousands and drops decimals, so 1234 shows as "1,234" under a US culture
        ' and 5 as "5". The same format is used for the asset count column below.
        Grid_Columns.LayerCount = New GridColumn(StockLocation_DispatchPalletList.Fields.LAYERCOUNT, ColumnType.Number,
                "No of" & ControlChars.CrLf & "Layers", 60,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                Nothing, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Right-aligned like the other numeric columns with captions, and formatted with "n0" in
        ' both format positions.
        Grid_Columns.SalesOrderLine_IsInStockCount = New GridColumn(StockLocation_DispatchPalletList.Fields.SALESORDERLINE_ISINSTOCKCOUNT, ColumnType.Number,
                "No of" & ControlChars.CrLf & "Assets", 60,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                Nothing, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' The "Created By" header shows the ADDEDTEXT field as plain text.
        Grid_Columns.AddedText = New GridColumn(StockLocation_DispatchPalletList.Fields.ADDEDTEXT, ColumnType.Text,
                "Created By", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                25, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This status name is the visible counterpart of the FilterStockLocationStatusID column
        ' and of the status filter combo box above.
        Grid_Columns.StockLocationStatusName = New GridColumn(StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.Text,
                "Status", Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False,
                50, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only Button column. It has a literal name instead of a field constant, caption ">>",
        ' 29 in the fourth position, a right pin, PermissionType.None, and the only True in the
        ' first boolean position.
        Grid_Columns.EditStockLocation_DispatchPalletButton = New GridColumn("GRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", ColumnType.Button,
                ">>", 29,
                Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, True, False, False, False,
                Nothing, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' The grid receives the Grid_Columns type rather than a list of columns, so each shared
		' property must already be assigned at this point. The third argument is the same field
		' constant used by the DispatchPalletStockLocationID column.
		Grid = New Grids.Grid("Grid", GetType(Grid_Columns), StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONID, PermissionType.None,
                False, False, True, False, True, False, "Dispatch Pallets", False, Nothing, Nothing, Nothing, False, False)
		' @FIELDS_GRID_COLUMNS_END@ (DO NOT DELETE THIS LINE or modify it in any way)

		Tabs = New TabStrip(New List(Of Tab) From {
												GridTab
										}, "Grid")

        ' Called on the finished tab strip; this is the only use of the configuration held in
        ' _cfg.
        Tabs.UseCustomKeyHandlers(_cfg)

	End Sub

    ''' <summary>
    ''' Never instantiated; it serves only as a type whose shared properties hold the column
    ''' definitions handed to the grid. Being Shared, these values are common to all Fields
    ''' instances, and the last constructor to run decides what they hold.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' The property set follows the order of assignment in the constructor: the COLUMN_
        ''' entries, then the ID columns, then the captioned columns, then the edit button.
        ''' </summary>
        Public Shared Property DispatchLoadID As GridColumn
        Public Shared Property DispatchOrderID As GridColumn
        Public Shared Property DispatchPalletStockLocationID As GridColumn
        Public Shared Property FilterStockLocationStatusID As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property StockLocationStockLocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property DispatchPalletStockLocationName As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property StockLocationStockLocationName As GridColumn
        Public Shared Property DispatchLoadNoText As GridColumn
        Public Shared Property DispatchOrderNo As GridColumn
        Public Shared Property DispatchOrderStatusName As GridColumn
        Public Shared Property LayerCount As GridColumn
        Public Shared Property SalesOrderLine_IsInStockCount As GridColumn
        Public Shared Property AddedText As GridColumn
        Public Shared Property StockLocationStatusName As GridColumn
        ''' <summary>
        ''' Declared here like the data columns so the grid receives the edit button through the
        ''' same Grid_Columns type.
        ''' </summary>
        Public Shared Property EditStockLocation_DispatchPalletButton As GridColumn
    End Structure

End Class
End Namespace
