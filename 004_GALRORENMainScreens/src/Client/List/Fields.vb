' Defines every control on a client list screen: header labels, a collapsible filter panel, filter
' inputs with their captions, two action buttons, a tab strip with one grid tab, and the grid with
' its column definitions. The constructor creates all of them in one pass and exposes them through
' public properties for the IFields interface; no events are wired here. Grid columns are stored
' in the shared properties of the nested Grid_Columns structure, and the grid receives that
' structure by type. The constructor therefore fills those properties before it builds the grid,
' and it builds GridTab before the tab strip that lists it. The configuration object passed in is
' kept only so the tab strip's custom key handlers can use it.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports [Shared] = GALROREN.Common.DAL.Silos.Client_List.Fields

Namespace Client.List
''' <summary>
''' Holds the control instances for one client list screen. Each property is assigned exactly once,
''' in the constructor. Callers may replace any of them afterwards because every property is a
''' public read/write auto-property.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Private Declarations "
    ''' <summary>
    ''' Configuration
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Builds every control in a fixed order: header, filter panel chrome, tab and action buttons,
    ''' filters, grid columns, grid, then tabs. Each later step depends on objects an earlier step
    ''' created, so reordering these blocks would pass Nothing where a control is expected.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        ' Stored first because the tab strip setup at the end of the constructor reads _cfg.
        _cfg = configuration
        ' The title is fixed text. The subtitle on the next line is given only a font and colour,
        ' so it starts without a caption.
        HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False), .ForeColor = Color.White, .Caption = "Clients"}
        HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False), .ForeColor = Color.Yellow}
        ' The caption is built once from WFSV.CurrentUser when the screen is constructed, so a
        ' later change to the current user does not refresh it. AutoSize is off so that TopRight
        ' alignment can push the text to the right edge of the label's fixed area.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' Set all Filter fields
        FilterPanelExpandedFilterLabel = New Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False), .ForeColor = Color.White}
        ' This is the same "Filters" caption as the expanded label, drawn vertically. A separate
        ' label is needed for the collapsed state, because the narrow collapsed panel can only fit
        ' vertical text.
        FilterPanelCollapsedFilterLabel = New Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' The collapse and expand buttons are a pair, shown as "<<" and ">>". All panel and action
        ' buttons use height 29, which matches the width of the edit button column in the grid.
        FilterPanelCollapseButton = New Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
        ' The ampersand marks the mnemonic letter. Filter uses F, Clear uses L, Add Client uses A
        ' and Export uses X, and these letters must stay distinct on the screen for the access
        ' keys to be unambiguous.
        FilterPanelFilterButton = New Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
        ' The caption starts empty, so the label shows nothing until something writes a message
        ' into it. Its colour is a custom yellow given by ARGB values rather than a named colour.
        Filter_ValidationLabel = New Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}
        ' Only the three panel labels receive the Hidden design permission type. The four panel
        ' buttons above get no DesignPermissionType here.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

        ' Setup Tab and Filter controls
        GridTab = New Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Clients"}
        ' "Clients" is the security group shared by this tab, both action buttons, the visible
        ' grid columns and the grid itself. Renaming it in one place would separate that control
        ' from the others.
        GridTab.ControlPermissions.SecurityGroup = "Clients"

        ' Add Client and Export differ only in caption, name and IsDataAction. Add is flagged True
        ' and Export False.
        AddClientButton = New Controls.Buttons.Button With {.Caption = "&Add Client", .Name = "AddClient", .Height = 29, .IsDataAction = True}
        AddClientButton.ControlPermissions.SecurityGroup = "Clients"
        ExportReportButton = New Controls.Buttons.Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "Clients"
        ' Every filter control follows the same pattern. Its Name repeats its property name,
        ' IsFilter is True, its height is 23, and its DesignPermissionType is Hidden. Each one
        ' also has a paired label with IsFilterLabel True and white text, which carries the same
        ' permission type.
        ClientTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ClientTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ClientTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ClientTypeIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Type:"}
        ClientTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' A non-masked text box is used because the search text is free-form with no input
        ' pattern.
        DBSearchTextFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        DBSearchTextFilterTextBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Six checkbox filters follow: owner, installer, manufacturer, other, confirmed service
        ' contract and active. Each is declared with its caption label directly after it.
        IsOwnerFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsOwnerFilterCheckBox", .IsFilter = True, .Height = 23}
        IsOwnerFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsOwnerFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner?:"}
        IsOwnerFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsInstallerFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsInstallerFilterCheckBox", .IsFilter = True, .Height = 23}
        IsInstallerFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsInstallerFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Installer?:"}
        IsInstallerFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsManufacturerFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsManufacturerFilterCheckBox", .IsFilter = True, .Height = 23}
        IsManufacturerFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsManufacturerFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer?:"}
        IsManufacturerFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsOtherFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsOtherFilterCheckBox", .IsFilter = True, .Height = 23}
        IsOtherFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsOtherFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Other?:"}
        IsOtherFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' The checkbox and its label keep the full HasActiveConfirmedServiceContract name. The
        ' matching grid column further down uses the same caption text split over two lines.
        HasActiveConfirmedServiceContractFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "HasActiveConfirmedServiceContractFilterCheckBox", .IsFilter = True, .Height = 23}
        HasActiveConfirmedServiceContractFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        HasActiveConfirmedServiceContractFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Has Confirmed Service Contract?:"}
        HasActiveConfirmedServiceContractFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' The filter caption says "Active Only?" but the grid column header says "Active?". The
        ' two captions are set independently.
        IsActiveFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsActiveFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

#Region " Grid Columns "
        ' Each GridColumn takes 25 positional arguments. Across this block only a few of them
        ' change: name, column type, header, width, pinned position, permission, the seventh flag,
        ' the eleventh value, security group and alignment. The first six columns use literal
        ' names, the TextBox type, no header and NoAccess.
        Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The error button column is the only column pinned left and the only one with width 21.
        ' Everything else it passes matches the other literal-named columns.
        Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The three ID columns use the Numeric type and NoAccess. Their names come from the
        ' [Shared] alias imported at the top of the file, so they follow whatever those constants
        ' hold.
        Grid_Columns.ClientID = New Controls.Grids.GridColumn([Shared].CLIENTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientTypeID = New Controls.Grids.GridColumn([Shared].CLIENTTYPEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New Controls.Grids.GridColumn([Shared].TRAFFICLIGHTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Only the three text data columns pass a value in the eleventh position: ClientName 50,
        ' ClientRef 3 and KeyContactName 101. Every other column passes Nothing there. These
        ' columns also pass Nothing for width and use ReadOnly with the Clients group.
        Grid_Columns.ClientName = New Controls.Grids.GridColumn([Shared].CLIENTNAME, Controls.Grids.ColumnType.TextBox, "Client Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf breaks the header over two lines, giving "Client" above "Ref". The contract
        ' column header further down uses the same technique.
        Grid_Columns.ClientRef = New Controls.Grids.GridColumn([Shared].CLIENTREF, Controls.Grids.ColumnType.TextBox, "Client" & vbCrLf & "Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.KeyContactName = New Controls.Grids.GridColumn([Shared].KEYCONTACTNAME, Controls.Grids.ColumnType.TextBox, "Key Contact", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 101, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The six checkbox columns all use width 60, MiddleCenter alignment and ReadOnly. Only
        ' their name constant and header text differ.
        Grid_Columns.HasActiveConfirmedServiceContract = New Controls.Grids.GridColumn([Shared].HASACTIVECONFIRMEDSERVICECONTRACT, Controls.Grids.ColumnType.CheckBox, "Has Confirmed" & vbCrLf & "Service Contract?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsOwner = New Controls.Grids.GridColumn([Shared].ISOWNER, Controls.Grids.ColumnType.CheckBox, "Owner?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsInstaller = New Controls.Grids.GridColumn([Shared].ISINSTALLER, Controls.Grids.ColumnType.CheckBox, "Installer?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsManufacturer = New Controls.Grids.GridColumn([Shared].ISMANUFACTURER, Controls.Grids.ColumnType.CheckBox, "Manufacturer?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsOther = New Controls.Grids.GridColumn([Shared].ISOTHER, Controls.Grids.ColumnType.CheckBox, "Other?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsActive = New Controls.Grids.GridColumn([Shared].ISACTIVE, Controls.Grids.ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The edit column differs from all others in several ways. It uses a literal name rather
        ' than a [Shared] constant, the Button type with ">>" as its caption, width 29 and right
        ' pinning. It is also the only column with Hidden permission and the only one whose
        ' seventh argument is True.
        Grid_Columns.EditClientButton = New Controls.Grids.GridColumn("GRID_EDITCLIENTBUTTON", Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Hidden, True, False, False, False, Nothing, Nothing, Nothing, "Clients", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The grid is built last among the grid objects and receives the Grid_Columns type rather
        ' than column instances, so the shared properties above must already be filled. Its third
        ' argument is the same CLIENTID constant that names the ClientID column.
        Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), [Shared].CLIENTID, Security.PermissionType.Hidden, False, False, True, False, True, False, "Clients", False, Nothing, Nothing, Nothing, False, False)
#End Region

#Region " Tabs "
        ' The tab strip gets a one-element list holding GridTab. The second argument "Grid" is the
        ' same string as GridTab's Name, so changing one without the other breaks that match.
        Tabs = New Layout.Tabs.TabStrip(New System.Collections.Generic.List(Of Layout.Tabs.Tab)({GridTab}), "Grid")
        ' This call passes the configuration stored at the start of the constructor, which is why
        ' _cfg is assigned before anything else.
        Tabs.UseCustomKeyHandlers(_cfg)
#End Region

    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' These are plain auto-properties that hold whatever the constructor assigned. No property
    ''' here creates or validates a control on access.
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

    ''' <summary>
    ''' The only property with an initializer, so it holds 4035 before the constructor body runs.
    ''' Because it is a nullable Integer, callers can also set it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4035
    Public Property Tabs As Layout.Tabs.TabStrip

    Public Property GridTab As Layout.Tabs.Tab
    Public Property AddClientButton As Controls.Buttons.Button
    Public Property ExportReportButton As Controls.Buttons.Button
    Public Property ClientTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ClientTypeIDFilterComboBox_Label As Controls.Labels.Label
    Public Property DBSearchTextFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Controls.Labels.Label
    Public Property IsOwnerFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property IsOwnerFilterCheckBox_Label As Controls.Labels.Label
    Public Property IsInstallerFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property IsInstallerFilterCheckBox_Label As Controls.Labels.Label
    Public Property IsManufacturerFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property IsManufacturerFilterCheckBox_Label As Controls.Labels.Label
    Public Property IsOtherFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property IsOtherFilterCheckBox_Label As Controls.Labels.Label
    Public Property HasActiveConfirmedServiceContractFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property HasActiveConfirmedServiceContractFilterCheckBox_Label As Controls.Labels.Label
    Public Property IsActiveFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property IsActiveFilterCheckBox_Label As Controls.Labels.Label
    Public Property Grid As Controls.Grids.Grid

    ''' <summary>
    ''' A container whose members are all Shared, so only one set of column definitions exists for
    ''' the whole application. Each new Fields instance overwrites these values for every reader of
    ''' the structure, including grids built by earlier instances.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        ''' <summary>
        ''' ClientID, ClientTypeID and TrafficLightID carry data for rows but are set to NoAccess in
        ''' the constructor. The six COLUMN_ entries above them likewise hold row state rather than
        ''' client data.
        ''' </summary>
        Public Shared Property ClientID As Controls.Grids.GridColumn
        Public Shared Property ClientTypeID As Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As Controls.Grids.GridColumn
        Public Shared Property ClientName As Controls.Grids.GridColumn
        Public Shared Property ClientRef As Controls.Grids.GridColumn
        Public Shared Property KeyContactName As Controls.Grids.GridColumn
        Public Shared Property HasActiveConfirmedServiceContract As Controls.Grids.GridColumn
        Public Shared Property IsOwner As Controls.Grids.GridColumn
        Public Shared Property IsInstaller As Controls.Grids.GridColumn
        Public Shared Property IsManufacturer As Controls.Grids.GridColumn
        Public Shared Property IsOther As Controls.Grids.GridColumn
        Public Shared Property IsActive As Controls.Grids.GridColumn
        ''' <summary>
        ''' The last member is the row edit button column, which the constructor pins to the right
        ''' edge of the grid.
        ''' </summary>
        Public Shared Property EditClientButton As Controls.Grids.GridColumn
    End Structure

#End Region


End Class
End Namespace
