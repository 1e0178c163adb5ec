' Sets up the controls for a list screen of repat asset imports: a header with title, subtitle and
' current-user text, a filter panel that can collapse or expand, three filter inputs, one tab, and
' a read-only grid. The constructor does all the work in a fixed order. It creates the labels and
' buttons, then the tab and the filters. Next it fills the shared column slots in Grid_Columns
' before it builds the grid, which is given only that structure's type. The tab strip comes last
' and takes the stored configuration for its key handling.
Namespace RepatAssetAction.List

    ''' <summary>
    ''' Holds every control the list screen needs as a public property, so code that works through
    ''' IFields can reach each control by name. No control is added to a parent here; the properties
    ''' only hold the built objects.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Kept from the constructor. In this class it is used only to pass to the tab strip's
        ''' custom key handlers once the tabs exist.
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
        ''' Nullable, but it starts with a fixed value. It is therefore never Nothing unless a
        ''' caller clears it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5597
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

        Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ImportStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ImportStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OwnerClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OwnerClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AddedDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property AddedDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Builds each control in dependency order. Grid_Columns must be filled before the grid is
        ''' created, and the tab must exist before the tab strip that lists it. A null configuration
        ''' is stored as given and only reaches UseCustomKeyHandlers.
        ''' </summary>
        Sub New(configuration As Configuration)

            _cfg = configuration

            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Repat Asset Imports"
            }
            ' The subtitle gets a font and colour but no caption. Its text stays empty until
            ' something outside this constructor sets it.
            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The caption is joined once from the current user's display name and role. If the
            ' current user changes later, this label keeps the old text. AutoSize is off so the
            ' TopRight alignment works within whatever size the label is given.
            Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The expanded and collapsed filter labels share the same caption and font. Only the
            ' collapsed one turns its text vertical, to fit a narrow collapsed panel.
            Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }
            Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }
            ' The collapse and expand buttons use the same 29 height as the Filter and Clear
            ' buttons, so all four buttons line up in height.
            Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = "<<",
                .Height = 29
            }
            Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = ">>",
                .Height = 29
            }
            ' In WinForms captions an ampersand marks the access-key letter. Filter uses F and
            ' Clear uses l, so the two buttons never share a key.
            Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = "&Filter",
                .Height = 29
            }
            Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = "C&lear",
                .Height = 29
            }
            ' Starts with an empty caption and a bold small font, so nothing shows until
            ' validation text is written into it.
            Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Caption = "",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }
            ' The two filter titles and the validation label get a ReadOnly design permission.
            ' This matches the permission given to each filter control and filter label below.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            ' The tab's Name "Grid" is the same string the tab strip receives below as its
            ' selected tab. Changing one without the other breaks that match.
            GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {
                .Name = "Grid",
                .Caption = "Repat Asset Imports"
            }
            ' "Asset Repatriation" is the same security group string passed to each visible grid
            ' column and to the grid itself. Keep them in step when renaming.
            GridTab.ControlPermissions.SecurityGroup = "Asset Repatriation"

            ' The control's Name repeats its property name. IsFilter marks it as a filter input
            ' rather than an edit field.
            Me.ImportStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "ImportStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.ImportStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            ' IsFilterLabel pairs this caption with the filter controls. Each filter input below
            ' follows the same pattern: control, ReadOnly permission, label, ReadOnly permission.
            Me.ImportStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Import Status:"
            }
            Me.ImportStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            ' Same setup as the status filter: a named combo box flagged as a filter, then its own
            ' label.
            Me.OwnerClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "OwnerClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.OwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            Me.OwnerClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Owner:"
            }
            Me.OwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            ' Dates display as day/month/year. The min and max are strings, but both are the first
            ' of January, so they read the same whether the day or the month comes first.
            Me.AddedDateFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {
                .Name = "AddedDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = "01/01/1900",
                .MaxValue = "01/01/2050",
                .IsFilter = True,
                .Height = 23
            }
            Me.AddedDateFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            Me.AddedDateFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Added Date:"
            }
            Me.AddedDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            ' The six COLUMN_ entries are named by literal strings, not by data-layer field names.
            ' All are data columns with Hidden permission and no summary, so none are shown to the
            ' user.
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other hidden columns, this one has a number in the fourth argument and is
            ' pinned Left. It is still Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The four ID columns take their names from the data-layer field constants and are key
            ' columns. All are Hidden, so they carry values the grid can use without displaying
            ' them.
            Grid_Columns.ImportStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.IMPORTSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundKeyColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OwnerClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.OWNERCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundKeyColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Its field constant is the same one passed to the grid below as its key field, so
            ' this hidden column holds the row key.
            Grid_Columns.RepatAssetActionID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.REPATASSETACTIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundKeyColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficlightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundKeyColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The four visible columns get Read permission, a header caption and the security
            ' group string. Each also has its own number in the argument after the four False
            ' flags: 50, 103, 35 and 25 in turn.
            Grid_Columns.OwnerClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.OWNERCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortActionText = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.SHORTACTIONTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, "Repat Action Text", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "Asset Repatriation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ImportStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.IMPORTSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "Asset Repatriation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AddedText = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.ADDEDTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.DataBoundDataColumn, "Added By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only button column. It has a literal name, the fourth argument 266, pins
            ' Right, uses ReadOnly permission and sets its first flag True where every other
            ' column has False.
            Grid_Columns.EditRepatAssetActionButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITREPATASSETACTIONBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.DefaultButtonColumn, "View Repat Asset Action Text Import >>", 266, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], True, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.NoSummary, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the column structure as a Type, not as column objects. It can
            ' therefore only see what the shared properties hold now, which is why they are all
            ' assigned above. The key field is the same constant used by the hidden
            ' RepatAssetActionID column.
            Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.RepatAssetAction_List.Fields.REPATASSETACTIONID, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, True, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)

            ' The strip lists only GridTab and selects "Grid", the name given to that tab above.
            Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New Generic.List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")
            ' Called after the strip is built, because it acts on the strip's tabs and takes the
            ' configuration stored by this constructor.
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' The structure holds only shared properties, fifteen column slots, so it carries no
        ''' per-instance state. Each new Fields replaces every slot, and any grid built earlier that
        ''' reads them afterwards sees the newer columns.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ImportStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OwnerClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property RepatAssetActionID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficlightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OwnerClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ShortActionText As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ImportStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AddedText As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditRepatAssetActionButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

    End Class
End Namespace
