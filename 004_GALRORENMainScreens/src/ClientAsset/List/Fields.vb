' Builds the control model for the asset owner library list screen: header labels, a collapsible
' filter panel, three filter inputs with caption labels, one tab and a grid whose columns are
' declared in a nested structure. Everything is created in the constructor and exposed through
' properties for the IFields contract, so a caller reading the properties after construction gets
' built objects. Column definitions live in shared properties of Grid_Columns and are assigned
' before the Grid is constructed with that structure's type. The tab, the grid and its captioned
' columns share the "Asset Library" security group, and the tab strip receives the injected
' configuration for its key handling.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos.ClientAsset
Imports Telerik.WinControls.UI

Namespace ClientAsset.List
    ''' <summary>
    ''' Every property is auto-implemented; the constructor fills some through their
    ''' underscore-prefixed backing fields and others through the property itself, which has the
    ''' same effect.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only to hand to the tab strip's custom key handlers in the constructor; no other
        ''' member here reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            ' The property is nullable, but this constructor always assigns it, so a caller
            ' reading it after construction does not see Nothing unless it was set again later.
            AppScreenID = 5461
            _cfg = configuration

            ' The title caption is fixed and matches the grid tab's caption; the subtitle label
            ' gets only a font and a yellow colour, so it starts with no caption set here.
            _HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Asset Owner Library"}
            _HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption string is built once, at construction, joining display name and role
            ' with " - ", so a user shown as A with role B reads "A - B"; a later change to the
            ' current user does not alter it.
            _HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            _FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' The collapsed copy differs from the expanded one only in its vertical text
            ' orientation.
            _FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons are assigned through their properties rather than
            ' backing fields, and all four filter-panel buttons share a height of 29.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption; nothing in this class writes its text afterwards.
            _Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' Each label and filter input in this constructor gets DesignPermissionType Allow
            ' right after creation; the header labels and the four buttons are left at their
            ' default.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Allow
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Allow
            _Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Allow

            _GridTab = New Tab With {.Name = "Grid", .Caption = "Asset Owner Library"}
            ' This group string is the same one given to the grid and its captioned columns, so
            ' the tab and its content sit under one security group.
            _GridTab.ControlPermissions.SecurityGroup = "Asset Library"

            ' Each filter input's Name equals its property name and is flagged IsFilter, while its
            ' caption is flagged IsFilterLabel, the pair being matched only by the _Label suffix
            ' in the property names.
            _AssetSerialNoFilterTextBox = New NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
            _AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
            _AssetSerialNoFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
            _AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Allow

            ' Both combo boxes are created without items; nothing in this class loads their lists.
            _ClientIDFilterComboBox = New ComboBox With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            _ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
            _ClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}
            _ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Allow

            _AssetTypeIDFilterComboBox = New ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            _AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
            _AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            _AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Allow

            ' The six COLUMN_ entries have no caption and use PermissionType.DenyAll, as do the
            ' three ID columns below, so only the seven captioned columns are given ReadOnly
            ' access.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column with a value in the fourth argument and the only one pinned to the
            ' left edge.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ID column names come from the data-layer field constants, so they stay aligned with
            ' the data source's names rather than repeating literals.
            Grid_Columns.AssetTypeID = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientAssetID = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.CLIENTASSETID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.CLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.DenyAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Captioned columns differ from the hidden ones in their caption, ReadOnly permission,
            ' an eleventh argument of 25 or 50, and the "Asset Library" group; all other arguments
            ' are the same.
            Grid_Columns.AssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.CLIENTNAME, ColumnType.Text, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelName = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AddedText = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.ADDEDTEXT, ColumnType.Text, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LastUpdatedText = New GridColumn(GALROREN.Common.DAL.Silos.ClientAsset.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Library", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the Grid_Columns type rather than column instances, so every
            ' shared column property must already be assigned when this runs; moving this block
            ' above the column assignments would leave those properties as Nothing at the moment
            ' the grid is built. The third argument is CLIENTASSETID, the same field used by the
            ' hidden ClientAssetID column.
            _Grid = New Grid(
                "Grid",
                GetType(Grid_Columns),
                GALROREN.Common.DAL.Silos.ClientAsset.Fields.CLIENTASSETID,
                PermissionType.Allow,
                False, False, False, False, False, False,
                "Asset Library",
                False, Nothing, Nothing, Nothing, False, False)

            ' The single tab is wrapped in a list, and the second argument "Grid" is the same text
            ' as that tab's Name.
            _Tabs = New TabStrip(New List(Of Tab)(New Tab() {_GridTab}), "Grid")
            ' Has to follow the TabStrip construction because it is called on the new instance.
            _Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' Every property has a public setter, so a caller can replace any control after
        ''' construction, including the ones the grid and tab strip were built around.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label

        Public Property HeaderPanelSubTitleLabel As Label

        Public Property HeaderPanelUserInfoLabel As Label


        Public Property FilterPanelClearButton As Button

        Public Property FilterPanelFilterButton As Button

        Public Property FilterPanelExpandedFilterLabel As Label

        Public Property FilterPanelCollapsedFilterLabel As Label

        Public Property FilterPanelCollapseButton As Button

        Public Property FilterPanelExpandButton As Button

        Public Property Filter_ValidationLabel As Label


        Public Property AppScreenID As Integer?

        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

        ''' <summary>
        ''' Each filter input and its caption label are exposed as separate properties so both can
        ''' be placed and permissioned independently.
        ''' </summary>
        Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As Label
        Public Property ClientIDFilterComboBox As ComboBox
        Public Property ClientIDFilterComboBox_Label As Label
        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label

        Public Property Grid As Grid

        ''' <summary>
        ''' Because these column properties are Shared, every new Fields instance overwrites the
        ''' same set, so two live instances both refer to the columns built by the later
        ''' constructor; Friend keeps the structure visible only inside this assembly.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' The flag and ID columns are declared before the captioned ones, in the same order
            ''' the constructor assigns them.
            ''' </summary>
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ClientAssetID As GridColumn

            Public Shared Property ClientID As GridColumn

            ''' <summary>
            ''' The captioned columns, assigned after the hidden flag and ID columns in the
            ''' constructor.
            ''' </summary>
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property AddedText As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
        End Structure
    End Class
End Namespace
