Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports GALROREN.Common.DAL.Silos.ReportFile

Namespace ReportFile.List
    ''' <summary>
    ''' This class holds every control and grid column definition for the report files list screen.
    ''' Everything is created in the constructor, and the class exposes the IFields members plus the
    ''' custom filter controls.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Header Panel Fields"
        ''' <summary>
        ''' The three header labels are public settable properties, but the constructor assigns each
        ''' one. The title and user-info labels get their captions there, while the subtitle label
        ''' gets only a font and a colour and no caption.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
#End Region

#Region "Filter Panel Fields"
        ''' <summary>
        ''' The filter panel buttons and labels are created in the constructor with fixed captions.
        ''' The Filter and Clear captions carry ampersands that mark their access-key letters.
        ''' </summary>
        Public Property FilterPanelClearButton As Buttons.Button
        Public Property FilterPanelFilterButton As Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As Buttons.Button
        Public Property FilterPanelExpandButton As Buttons.Button
        ''' <summary>
        ''' Starts with an empty caption. This class only creates it and sets its ReadOnly design
        ''' permission, and never writes a message to it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Controls.Labels.Label
        ''' <summary>
        ''' Used to determine which validation to perform for filter when user clicks Filter button
        ''' </summary>
        Public Property AppScreenID As Integer?

#End Region

#Region "Tab Fields"
        ''' <summary>
        ''' The strip is built with a single tab, GridTab, so every tabbed control on this screen
        ''' sits under that one "Grid" tab.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
#End Region

#Region "Grid Tab Fields"

        ''' <summary>
        ''' Every property here is Shared, so there is one set of column objects for the whole
        ''' process rather than one per Fields instance. Each new Fields object reassigns all of
        ''' them, and the properties hold the columns from the latest construction. The structure is
        ''' never instantiated in this file, and the grid receives only its type.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property FileRefID As GridColumn
            Public Shared Property HasFileRef As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property IsMonth As GridColumn
            Public Shared Property IsNotActive As GridColumn
            Public Shared Property IsWeek As GridColumn
            Public Shared Property ReportFileID As GridColumn
            Public Shared Property ReportTypeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property ReportTypeName As GridColumn
            Public Shared Property DateRangeText As GridColumn
            Public Shared Property FileRefFullName As GridColumn
            Public Shared Property ReportStatusName As GridColumn
            Public Shared Property LastUpdatedDateTime As GridColumn
            Public Shared Property GridDropdownButton As GridColumn
        End Structure
        ''' <summary>
        ''' Built near the end of the constructor, after all columns exist, from the Grid_Columns
        ''' type and the ReportFileID field name.
        ''' </summary>
        Public Property Grid As Grid

#End Region

#Region "Custom Field Declarations"
        ''' <summary>
        ''' Contains the following Filter Fields:
        ''' GenerateReportFilesButton,
        ''' DateFromFilterDatePicker, DateFromFilterDatePicker_Label,
        ''' DateToFilterDatePicker, 
        ''' ClientIDFilterComboBox, ClientIDFilterComboBox_Label,
        ''' ReportTypeIDFilterComboBox, ReportTypeIDFilterComboBox_Label,
        ''' IsMonthFilterCheckBox, IsMonthFilterCheckBox_Label,
        ''' IsWeekFilterCheckBox, IsWeekFilterCheckBox_Label,
        ''' IsActiveFilterCheckbox, IsActiveFilterCheckbox_Label
        ''' </summary>
        Public Property GenerateReportFilesButton As Buttons.Button
        ''' <summary>
        ''' Every filter control is paired with a label. Each control's Name matches its property
        ''' name, and each label has IsFilterLabel set and white text. The constructor gives all of
        ''' them the ReadOnly design permission.
        ''' </summary>
        Public Property DateFromFilterDatePicker As DatePicker
        Public Property DateFromFilterDatePicker_Label As Controls.Labels.Label
        Public Property DateToFilterDatePicker As DatePicker
        Public Property DateToFilterDatePicker_Label As Controls.Labels.Label
        Public Property ClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property ClientIDFilterComboBox_Label As Controls.Labels.Label
        Public Property ReportTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property ReportTypeIDFilterComboBox_Label As Controls.Labels.Label
        Public Property IsMonthFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsMonthFilterCheckBox_Label As Controls.Labels.Label
        Public Property IsWeekFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsWeekFilterCheckBox_Label As Controls.Labels.Label
        Public Property IsActiveFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsActiveFilterCheckBox_Label As Controls.Labels.Label
#End Region

        ''' <summary>
        ''' This is set only in the constructor and is later passed to the tab strip's key handler
        ''' setup.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Used to Initialize the Fields class
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' AppScreenID is declared nullable, but the constructor always sets it first to a
            ' fixed value, so it is never Nothing once an instance exists.
            AppScreenID = 4766
            ' The configuration is kept only so the last step of the constructor can pass it to
            ' the tab strip, so it has to be assigned before that step runs.
            _cfg = configuration
            ' The title caption "Client Portal Reports" is the same text as GridTab's caption
            ' further down. The two literals are separate, so changing the screen's title means
            ' editing both.
            HeaderPanelTitleLabel = New Controls.Labels.Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Client Portal Reports"
            }
            ' Unlike the other two header labels, the subtitle gets no caption in this class.
            HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow}
            ' The caption is built once, at construction, from the current user, for example
            ' "DisplayName - UserRole". It does not change later if the user details change.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }
            ' The expanded and collapsed filter labels share caption, font and colour, and the
            ' collapsed one differs only by its vertical text orientation. The "<<" and ">>"
            ' buttons below form the matching collapse and expand pair.
            FilterPanelExpandedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Buttons.Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' An ampersand in a caption marks the access-key letter in the Windows Forms style, so
            ' this button takes F, Clear takes L and Generate Report Files takes A. A new
            ' captioned button should avoid those letters. These buttons and the generate button
            ' all share a height of 29.
            FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' The label starts with an empty caption and is filled in when filter validation
            ' reports a problem.
            Filter_ValidationLabel = New Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' Labels get ReadOnly design permission, so they show but cannot be edited.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The header labels and the four filter panel buttons get no design permission in this
            ' constructor. Only these labels and the filter controls below have one set.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' define Tabs and populate header controls
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Client Portal Reports"}
            ' "Client Reports" is repeated as the security group on the tab, the generate button,
            ' the visible columns, the menu items and the grid. Renaming it means changing every
            ' occurrence.
            GridTab.ControlPermissions.SecurityGroup = "Client Reports"

            ' GENERATEREPORTFILES SECTION
            GenerateReportFilesButton = New Buttons.Button() With {.Caption = "Gener&ate Report Files", .Name = "GenerateReportFiles", .Height = 29, .IsDataAction = True}
            ' The button gets the same security group as GridTab, the visible columns and the
            ' grid. It is the only control here marked IsDataAction. Its Name
            ' "GenerateReportFiles" drops the property's "Button" suffix, unlike the filter
            ' controls, whose Names match their property names exactly.
            GenerateReportFilesButton.ControlPermissions.SecurityGroup = "Client Reports"

            ' DATEFROM SECTION
            DateFromFilterDatePicker = New DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            ' Each filter control and its label get the same ReadOnly design permission as the
            ' filter panel labels, so new filter fields should follow that pattern.
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The trailing "*" in the caption marks the IsRequired picker above. Keep the caption
            ' and the flag in step.
            DateFromFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Report End Date From: *"}
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' DATETO SECTION
            DateToFilterDatePicker = New DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' Its caption also ends in "*" because its picker is IsRequired.
            DateToFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Report End Date To: *"}
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' CLIENTID SECTION
            ClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}
            ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' REPORTTYPE SECTION
            ReportTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ReportTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ReportTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ReportTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Report Type:"}
            ReportTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            'ISMonth
            IsMonthFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {.Name = "IsMonthFilterCheckBox", .IsFilter = True, .Height = 23}
            IsMonthFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            IsMonthFilterCheckBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Show Monthly Reports?:"}
            IsMonthFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            'IsWeek
            IsWeekFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {.Name = "IsWeekFilterCheckBox", .IsFilter = True, .Height = 23}
            IsWeekFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            IsWeekFilterCheckBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Show Weekly Reports?:"}
            IsWeekFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            'IsActive
            IsActiveFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            IsActiveFilterCheckBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Exclude No Data?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' GRID SECTION
            ' Common Validation Columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This one differs from the other five only by the 21 in its fourth argument and by
            ' being pinned left. That is the same slot that holds 140 and 100 on the date and
            ' dropdown columns, and its permission is still Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TEXT, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Hidden ID and flag columns take their names from the ReportFile field constants, so
            ' they match the data fields by name. They must be declared for the values to exist on
            ' each row even though users never see them.
            Grid_Columns.ClientID = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.CLIENTID, ColumnType.HIDDEN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns here, ClientID, FileRefID, ReportFileID, ReportTypeID and
            ' TrafficLightID, use ColumnType.HIDDEN. The flag columns use BOOLEAN with Hidden
            ' permission, and both kinds stay out of view.
            Grid_Columns.FileRefID = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.FILEREFID, ColumnType.HIDDEN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasFileRef must be created before the menu items further down, because Download File
            ' and Remove File take this column object as their visibility condition. Moving it
            ' below them would pass them whatever the shared property held before, which is
            ' Nothing on the first construction.
            Grid_Columns.HasFileRef = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.HASFILEREF, ColumnType.BOOLEAN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsActive = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.ISACTIVE, ColumnType.BOOLEAN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsMonth = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.ISMONTH, ColumnType.BOOLEAN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same ordering rule applies here, because the Reset Inactive Report item is built
            ' from this column object.
            Grid_Columns.IsNotActive = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.ISNOTACTIVE, ColumnType.BOOLEAN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsWeek = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.ISWEEK, ColumnType.BOOLEAN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The Grid constructor at the end receives this same ReportFileID field name, so this
            ' hidden column and the grid's field argument name the same field.
            Grid_Columns.ReportFileID = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.REPORTFILEID, ColumnType.HIDDEN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ReportTypeID = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.REPORTTYPEID, ColumnType.HIDDEN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.TRAFFICLIGHTID, ColumnType.HIDDEN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible data columns share ReadWrite permission and the "Client Reports" group.
            ' Only their header, width and alignment differ.
            Grid_Columns.ClientName = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.CLIENTNAME, ColumnType.TEXT, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible name columns pair with hidden ID columns declared above: ClientName with
            ' ClientID, ReportTypeName with ReportTypeID and FileRefFullName with FileRefID.
            Grid_Columns.ReportTypeName = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.REPORTTYPENAME, ColumnType.TEXT, "Report Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The report period is kept as text, with no format strings. This differs from
            ' LastUpdatedDateTime, the only column here given format strings.
            Grid_Columns.DateRangeText = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.DATERANGETEXT, ColumnType.TEXT, "Report Period", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 34, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FileRefFullName = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.FILEREFFULLNAME, ColumnType.TEXT, "File Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 1035, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Like the other visible data columns except LastUpdatedDateTime, it passes Nothing in
            ' the fourth-argument slot where that column has 140.
            Grid_Columns.ReportStatusName = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.REPORTSTATUSNAME, ColumnType.TEXT, "Report Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' With this format, a value of 5 March 2024 at 14:30 shows as "05 Mar 2024 14:30". The
            ' month abbreviation follows the current culture. The width is fixed at 140 and the
            ' text is centred.
            Grid_Columns.LastUpdatedDateTime = New GridColumn(GALROREN.Common.DAL.Silos.ReportFile.Fields.LASTUPDATEDDATETIME, ColumnType.TEXT, "Report Created", 140, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            ' The fourth argument "GridDropdownButton" must equal the name of the dropdown column
            ' built below. These items are created first because that column's constructor takes
            ' them in a list. Its last argument, the HasFileRef column, together with the
            ' ConditionalVisible type, makes the item's visibility follow that flag on each row.
            Dim gridDropdownButtonItemDownLoad As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_VIEWFILEBUTTON", "Download File", Nothing, "GridDropdownButton", "Client Reports", True, False, DropDownButtonMenuItemType.ConditionalVisible, Nothing, Grid_Columns.HasFileRef)
            ' This item uses the same HasFileRef condition as Download File, so both items show or
            ' hide together for a row.
            Dim gridDropdownButtonItemRemoveFile As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_REMOVEFILEBUTTON", "Remove File", Nothing, "GridDropdownButton", "Client Reports", False, True, DropDownButtonMenuItemType.ConditionalVisible, Nothing, Grid_Columns.HasFileRef)
            ' This item is keyed to IsNotActive rather than IsActive, so it shows only when that
            ' separate flag is set on the row.
            Dim gridDropdownButtonItemResetReport As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_RESETINACTIVEREPORTBUTTON", "Reset Inactive Report", Nothing, "GridDropdownButton", "Client Reports", False, True, DropDownButtonMenuItemType.ConditionalVisible, Nothing, Grid_Columns.IsNotActive)
            ' This column's security group is "Universal Full Access", while its three menu items
            ' use "Client Reports". The two strings are set independently here. It is pinned right
            ' at a width of 100.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DROPDOWNBUTTON, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {gridDropdownButtonItemDownLoad, gridDropdownButtonItemRemoveFile, gridDropdownButtonItemResetReport}, Nothing, Nothing, Nothing)

            ' The grid gets the Grid_Columns type instead of a column list, so it can only reach
            ' the columns through that type's shared properties. All of them are assigned above,
            ' which is why this call must come after them. It also takes the ReportFileID field
            ' name, the "Client Reports" group and ReadOnly permission.
            Grid = New Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.ReportFile.Fields.REPORTFILEID, PermissionType.ReadOnly, False, False, True, False, True, False, "Client Reports", False, Nothing, Nothing, Nothing, False, False)
            ' The second argument "Grid" matches GridTab's Name, not its caption, so renaming the
            ' tab means changing both strings.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' This call needs Tabs, created on the line before, and _cfg, set at the start of the
            ' constructor, so it has to stay last.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
