' Builds, in its constructor, every control of a client price update screen and exposes each one
' as a property for code that works through IFields. The controls are a header, a collapsible
' filter panel, one tab with Save and Cancel, six filter combo boxes with their labels, and an
' editable price grid. Grid column definitions are stored in shared properties of the nested
' Grid_Columns structure. Those properties are all assigned before the grid is built from
' GetType(Grid_Columns), and the tab strip is created only after MainTab exists. The string
' "Client Prices" acts as the security group on the tab, the Save button, the grid and its
' editable columns, so those uses must stay identical.
Imports System.ComponentModel
Imports RalnoRo.WinForms
Imports GALROREN.Common

Namespace ClientPrice.Details
''' <summary>
''' Keeps no logic beyond construction: callers read the controls from these properties, and the
''' four nullable values near the end are left for callers to fill.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Kept for the object's lifetime, but here it is only read once, by the constructor, to set up
    ''' keyboard handling on the tab strip.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Everything is built in one pass. The order matters for the grid, which needs every
    ''' Grid_Columns property assigned before it is constructed, and for the tab strip, which needs
    ''' MainTab.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Controls.Labels.Label() With {
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Client Price Updates"
        }

        ' No caption is set here, so the subtitle stays empty until another part of the screen
        ' assigns one.
        HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {
            .Font = Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' The caption is read from the current user once, at construction, giving text such as
        ' "name - role". A later change of user is not reflected unless the caption is reset.
        ' AutoSize is off, so the top-right alignment applies within whatever size the layout
        ' gives the label.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {
            .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = Helpers.StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        ' The expanded and collapsed filter labels share the caption "Filters". Only the collapsed
        ' one is drawn vertically, so it fits the narrow strip left when the panel is folded.
        FilterPanelExpandedFilterLabel = New Controls.Labels.Label() With {
            .Caption = "Filters",
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White
        }

        FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() With {
            .Caption = "Filters",
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .TextOrientation = System.Windows.Forms.Orientation.Vertical
        }

        ' The collapse and expand buttons use the same 29-pixel height as the other command
        ' buttons, so they line up in the same panels.
        FilterPanelCollapseButton = New Controls.Buttons.Button() With {
            .Caption = "<<",
            .Height = 29
        }

        FilterPanelExpandButton = New Controls.Buttons.Button() With {
            .Caption = ">>",
            .Height = 29
        }

        ' By the usual Windows Forms convention, the ampersand marks the access-key letter: Alt+F
        ' filters here and Alt+L clears, while Cancel and Save below use C and S.
        FilterPanelFilterButton = New Controls.Buttons.Button() With {
            .Caption = "&Filter",
            .Height = 29
        }

        FilterPanelClearButton = New Controls.Buttons.Button() With {
            .Caption = "C&lear",
            .Height = 29
        }

        ' Starts with an empty caption so nothing shows until validation writes a message. It is
        ' bold at 8 points in a yellow tone that stands out on the white-text panel.
        Filter_ValidationLabel = New Controls.Labels.Label() With {
            .Caption = "",
            .Font = Helpers.StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' These three labels get AllowUpdate as their design permission, while the filter labels
        ' further down get AllowView.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType =
                Security.PermissionType.AllowUpdate
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType =
                Security.PermissionType.AllowUpdate
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowUpdate

        ' The tab's Name "Main" must match the second argument passed to the TabStrip constructor
        ' at the end of this method.
        MainTab = New Layout.Tabs.Tab() With {.Name = "Main", .Caption = "Client Price Updates"}
        MainTab.ControlPermissions.SecurityGroup = "Client Prices"

        ' Only Save is marked IsDataAction. Both buttons have DefaultTabStop set to False.
        MainCancelButton = New Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        ' Same security group as MainTab and the grid; a different string here would put Save
        ' under separate permissions from the rest of the screen.
        MainSaveButton.ControlPermissions.SecurityGroup = "Client Prices"

        ' Each of the six filters follows the same pattern: a named combo box with IsFilter,
        ' height 23 and AllowView, plus a label with IsFilterLabel, white text and a caption.
        ' Adding a filter means repeating all four statements and declaring both properties in the
        ' Filters region.
        ClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        ClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}
        ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        InvoiceLineTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "InvoiceLineTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        InvoiceLineTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        InvoiceLineTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice Line Type:"}
        InvoiceLineTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        AssetTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        AssetTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        SmartMeterGroupIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "SmartMeterGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        SmartMeterGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        SmartMeterGroupIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Smart Meter Group:"}
        SmartMeterGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        HazardGroupIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "HazardGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        HazardGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        HazardGroupIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Hazard Group:"}
        HazardGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        AssetModelIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView
        AssetModelIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
        AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.AllowView

        ' Six bookkeeping columns keyed by fixed names, all non-editable text and Hidden with no
        ' caption. Only the error button has a width (21) and a pin position (left).
        Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.NonEditableText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.NonEditableText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.NonEditableText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.NonEditableText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.NonEditableText, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.NonEditableText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)

        ' Hidden numeric columns keyed by the ClientPriceItem field-name constants. They keep each
        ' row's identifiers in the grid without showing them, so the names must match the data's
        ' field names.
        Grid_Columns.AssetModelID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.ASSETMODELID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.AssetTypeID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.ASSETTYPEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.ClientID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.CLIENTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.ClientPriceID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.CLIENTPRICEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.ClientPriceItemID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.CLIENTPRICEITEMID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.HazardGroupID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.HAZARDGROUPID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.InvoiceLineTypeID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.INVOICELINETYPEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.SmartMeterGroupID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.SMARTMETERGROUPID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        Grid_Columns.TrafficLightID = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False)
        ' The price is editable within -1,000,000,000,000 to 1,000,000,000,000 and uses the "c2"
        ' currency format, so it shows two decimals with the culture's currency symbol.
        Grid_Columns.ClientPrice = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.CLIENTPRICE, Controls.Grids.ColumnType.Numeric, "Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.AllowUpdate, False, False, False, False, Nothing, -1000000000000, 1000000000000, "Client Prices", formatString:="c2", summaryFormatString:="c2", Alignment:=ContentAlignment.MiddleRight)
        ' Markup is editable from 0 up to 100,000,000,000. With the standard .NET "p2" format, a
        ' stored 0.15 displays as 15.00 %, so values are held as fractions, not whole percentages.
        Grid_Columns.MarkupPercent = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.MARKUPPERCENT, Controls.Grids.ColumnType.Numeric, "Markup (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.AllowUpdate, False, False, False, False, Nothing, 0, 100000000000.0, "Client Prices", formatString:="p2", summaryFormatString:="p2", Alignment:=ContentAlignment.MiddleRight)
        ' From Date is the only editable date column and is bounded by the two date strings given.
        ' Both it and To Date display day before month, matching the dd/MM/yyyy pattern. It is
        ' also the only column here with the third and fourth flags set to True.
        Grid_Columns.FromDate = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.FROMDATE, Controls.Grids.ColumnType.Date, "From Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.AllowUpdate, False, False, True, True, Nothing, "01/01/1900", "01/01/2050", "Client Prices", formatString:="dd/MM/yyyy", summaryFormatString:="dd/MM/yyyy", Alignment:=ContentAlignment.MiddleCenter)
        ' Unlike From Date, To Date is built as non-editable text with AllowView, so users see it
        ' but cannot type into it.
        Grid_Columns.ToDate = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.TODATE, Controls.Grids.ColumnType.NonEditableText, "To Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.AllowView, False, False, False, False, Nothing, Nothing, Nothing, "Client Prices", formatString:="dd/MM/yyyy", summaryFormatString:="dd/MM/yyyy", Alignment:=ContentAlignment.MiddleCenter)
        ' View-only check box column, 60 pixels wide.
        Grid_Columns.IsCurrent = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.ISCURRENT, Controls.Grids.ColumnType.Boolean, "Current?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.AllowView, False, False, False, False, Nothing, Nothing, Nothing, "Client Prices", Alignment:=ContentAlignment.MiddleCenter)

        ' A visible 5-pixel separator column between the price data and the last-updated text.
        Grid_Columns.PreSeparator131923 = New Controls.Grids.GridColumn("PreSeparator131923", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.AllowView, False, False, False, False)
        Grid_Columns.LastUpdatedText = New Controls.Grids.GridColumn(Common.DAL.Silos.ClientPriceItem.Fields.LASTUPDATEDTEXT, Controls.Grids.ColumnType.NonEditableText, "Last Updated", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.AllowView, False, False, False, False, 25, Nothing, Nothing, "Client Prices")
        ' The delete column is a button captioned "X", pinned to the right so it stays in view
        ' while scrolling. It needs AllowUpdate and is the only column whose second flag is True.
        Grid_Columns.DeleteButton = New Controls.Grids.GridColumn("GRID_DELETEBUTTON", Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.AllowUpdate, False, True, False, False, Nothing, Nothing, Nothing, "Client Prices")

        ' Built only after every Grid_Columns property above is set, and handed that structure's
        ' type. Rows are keyed on the CLIENTPRICEITEMID field, the same constant used for the
        ' hidden ClientPriceItemID column.
        Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.ClientPriceItem.Fields.CLIENTPRICEITEMID, Security.PermissionType.AllowUpdate, False, False, True, False, False, False, "Client Prices", True, Nothing, Nothing, Nothing, False, False)

        ' A single-tab strip. The "Main" argument matches MainTab.Name set earlier.
        Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)(New Layout.Tabs.Tab() {MainTab}), "Main")
        ' The only use of the stored configuration in this class.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub


#Region "Properties"
    ''' <summary>
    ''' Holds only Shared properties, so the columns belong to the type rather than to any Fields
    ''' instance. Each new Fields overwrites them for every screen that reads them, and they stay
    ''' Nothing until a constructor has run.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

        Public Shared Property AssetModelID As Controls.Grids.GridColumn
        Public Shared Property AssetTypeID As Controls.Grids.GridColumn
        Public Shared Property ClientID As Controls.Grids.GridColumn
        Public Shared Property ClientPriceID As Controls.Grids.GridColumn
        Public Shared Property ClientPriceItemID As Controls.Grids.GridColumn
        Public Shared Property HazardGroupID As Controls.Grids.GridColumn
        Public Shared Property InvoiceLineTypeID As Controls.Grids.GridColumn
        Public Shared Property SmartMeterGroupID As Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As Controls.Grids.GridColumn
        Public Shared Property ClientPrice As Controls.Grids.GridColumn
        Public Shared Property MarkupPercent As Controls.Grids.GridColumn
        Public Shared Property FromDate As Controls.Grids.GridColumn
        Public Shared Property ToDate As Controls.Grids.GridColumn
        Public Shared Property IsCurrent As Controls.Grids.GridColumn

        Public Shared Property PreSeparator131923 As Controls.Grids.GridColumn
        Public Shared Property LastUpdatedText As Controls.Grids.GridColumn
        Public Shared Property DeleteButton As Controls.Grids.GridColumn
    End Structure

#Region "Header and Filter Panel"

    ''' <summary>
    ''' Assigned once in the constructor; the setters remain public, so callers can swap in other
    ''' controls.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
    Public Property FilterPanelClearButton As Controls.Buttons.Button
    Public Property FilterPanelFilterButton As Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelCollapseButton As Controls.Buttons.Button
    Public Property FilterPanelExpandButton As Controls.Buttons.Button
    Public Property Filter_ValidationLabel As Controls.Labels.Label
#End Region

    ''' <summary>
    ''' Nullable, but it starts with a fixed value rather than Nothing, unlike ClientPriceID below.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5864
    Public Property Tabs As Layout.Tabs.TabStrip
    Public Property MainTab As Layout.Tabs.Tab

    ''' <summary>
    ''' Created in the constructor; only Save carries the security group and the data-action flag.
    ''' </summary>
    Public Property MainSaveButton As Controls.Buttons.Button
    Public Property MainCancelButton As Controls.Buttons.Button

#Region "Filters"

    ''' <summary>
    ''' Declared in the same order as the constructor builds them, each combo box followed by its
    ''' label.
    ''' </summary>
    Public Property ClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ClientIDFilterComboBox_Label As Controls.Labels.Label
    Public Property InvoiceLineTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property InvoiceLineTypeIDFilterComboBox_Label As Controls.Labels.Label
    Public Property AssetTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Controls.Labels.Label
    Public Property SmartMeterGroupIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property SmartMeterGroupIDFilterComboBox_Label As Controls.Labels.Label
    Public Property HazardGroupIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property HazardGroupIDFilterComboBox_Label As Controls.Labels.Label
    Public Property AssetModelIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property AssetModelIDFilterComboBox_Label As Controls.Labels.Label
#End Region

    ''' <summary>
    ''' The constructor never sets these, so they stay Nothing until assigned. IsCostPlus and
    ''' IsNotCostPlus are separate nullable flags, so each can independently be unset, true or
    ''' false.
    ''' </summary>
    Public Property ClientPriceID As Integer? = Nothing
    Public Property ClientPriceRef As String = Nothing
    Public Property IsCostPlus As Boolean? = Nothing
    Public Property IsNotCostPlus As Boolean? = Nothing
#End Region

#Region "Controls"

    ''' <summary>
    ''' Its columns come from Grid_Columns, so reading the grid's columns before the constructor has
    ''' finished would find them unassigned.
    ''' </summary>
    Public Property Grid As Controls.Grids.Grid

#End Region

End Class

End Namespace
