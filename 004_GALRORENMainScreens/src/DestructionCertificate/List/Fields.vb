' Builds, in one constructor, every control that a list screen of destruction certificates uses.
' These are the header labels, the collapsible filter panel's labels and buttons, seven filter
' inputs each paired with a caption label, a sign action button, a tab holding the grid, and the
' grid's column definitions. Each control is exposed as a public property for the screen to lay
' out and wire up, and no events are handled here. Column definitions are first written into
' shared properties of the nested Grid_Columns structure, and only then is the Grid created from
' that structure's type. The tab strip is built last so key handlers can be attached to it with
' the stored configuration.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Settings

Namespace DestructionCertificate.List
''' <summary>
''' Every control exists once New returns, so callers can read any property right after
''' construction; nothing here is created lazily.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Kept from the constructor argument and, in the shown code, used once: to attach custom key
    ''' handlers to Tabs at the end of New. ReadOnly, so it cannot be replaced after construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Of the three header labels, New gives captions to the title and user info labels but leaves
    ''' the subtitle without text.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label
    ''' <summary>
    ''' The filter panel has two Filters labels and a collapse/expand button pair, so each panel
    ''' state has its own caption and toggle control.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Initialised to 5038 before the constructor body runs; being a nullable Integer, it can be
    ''' set to another value or to Nothing afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5038
    ''' <summary>
    ''' Holds only GridTab and is assigned near the end of New, after the grid and its columns
    ''' exist.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property DestructionCertificate_SignButton As Button
    ''' <summary>
    ''' Filter controls and captions come in pairs: each _Label property holds the caption for the
    ''' control declared just before it, and caption text can differ from the property name (this
    ''' box is captioned Certificate No).
    ''' </summary>
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label
    Public Property DestructionCertificateStatusIDFilterComboBox As ComboBox
    Public Property DestructionCertificateStatusIDFilterComboBox_Label As Label
    Public Property DestroyedDateFromFilterDatePicker As DatePicker
    Public Property DestroyedDateFromFilterDatePicker_Label As Label
    Public Property DestroyedDateToFilterDatePicker As DatePicker
    Public Property DestroyedDateToFilterDatePicker_Label As Label
    Public Property ConsignmentClientIDFilterComboBox As ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Label
    Public Property AssetTypeIDFilterComboBox As ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Typed to Integer, so entered values are also held within the bounds set in New, which lie
    ''' inside the Int32 range.
    ''' </summary>
    Public Property SalesOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property SalesOrderNoFilterTextBox_Label As Label
    Public Property Grid As Grid
    ''' <summary>
    ''' WFSV.CurrentUser must already be set, because the user info caption reads its DisplayName
    ''' and UserRole directly; if it were Nothing, construction would fail with a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        '----------------------------------------------------------------------------------------------
        'CONSTRUCT LABELS AND BUTTONS FOR HEADER AND FILTER PANELS
        '----------------------------------------------------------------------------------------------
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Certificates of Destruction"}
        ' Gets a font and colour but no caption, so its text has to be assigned after construction
        ' if it is to show anything.
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is built once, so a DisplayName X and UserRole Y give "X - Y", and a later
        ' change of user does not refresh it. AutoSize is off so the TopRight alignment applies
        ' within a width set by the layout rather than one that shrinks to the text.
        HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        ' Same caption as the expanded label but drawn vertically, which suits the narrow strip
        ' shown when the panel is collapsed.
        FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' Collapse and expand buttons share the 29 height used by the other panel buttons so they
        ' line up.
        FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' Following the WinForms mnemonic convention, & precedes the access-key letter, so F and l
        ' act as shortcuts here; Sign Certificates uses a.
        FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}


        ' Starts with no text, bold 8 point in a pale yellow, ready to hold filter validation
        ' messages.
        Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
        ' These three panel labels are AlwaysEnabled so the filter panel captions stay usable
        ' whatever the user's permissions; the header labels keep their default permission
        ' settings.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled

        '----------------------------------------------------------------------------------------------

        GridTab = New Tab() With {.Name = "Grid", .Caption = "Certificates of Destruction"}
        ' The Destruction Certificates string given here is also passed to the Grid and to every
        ' visible data and button column, but not to the hidden columns or the separator.
        GridTab.ControlPermissions.SecurityGroup = "Destruction Certificates"

        '----------------------------------------------------------------------------------------------
        'CONSTRUCT FILTERS
        '----------------------------------------------------------------------------------------------
        DestructionCertificate_SignButton = New Button() With {.Caption = "Sign Certific&ates", .Name = "DestructionCertificate_Sign", .Height = 29, .IsDataAction = True}
        ' Flagged IsDataAction and restricted to the Destruction Certificate Signer group instead
        ' of being AlwaysEnabled; along with GridTab, it is one of two controls given a
        ' SecurityGroup. Its Name drops the Button suffix that the property carries.
        DestructionCertificate_SignButton.ControlPermissions.SecurityGroup = "Destruction Certificate Signer"
        ' Each filter input sets IsFilter and Height 23, and each is made AlwaysEnabled right
        ' after creation so permission rules do not disable filtering.
        DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        ' Every filter caption sets IsFilterLabel and white text and is likewise AlwaysEnabled,
        ' matching its input.
        DBSearchTextFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Certificate No:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        ' The combo boxes are created with no items; their lists must be filled before these
        ' filters can offer choices.
        DestructionCertificateStatusIDFilterComboBox = New ComboBox() With {.Name = "DestructionCertificateStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        DestructionCertificateStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        DestructionCertificateStatusIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Status:"}
        DestructionCertificateStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        ' The day-first format means a typed value reads day/month/year, and the Min and Max
        ' values bound what the picker accepts.
        DestroyedDateFromFilterDatePicker = New DatePicker() With {.Name = "DestroyedDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        DestroyedDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        DestroyedDateFromFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Destroyed Date From:"}
        DestroyedDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        ' Configured identically to the From picker, so both ends of the date range display and
        ' bound values the same way.
        DestroyedDateToFilterDatePicker = New DatePicker() With {.Name = "DestroyedDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        DestroyedDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        DestroyedDateToFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Destroyed Date To:"}
        DestroyedDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        ' Like the status filter, created empty; the caption refers to a client, while the grid
        ' shows the name and keeps the ID hidden.
        ConsignmentClientIDFilterComboBox = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        ' Pairs with the hidden AssetTypeID grid column and the visible AssetTypeName column, but
        ' is otherwise set up like the other combo filters.
        AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        AssetTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        ' With format d0, an entry of 12345 shows as 12345 with no padding. Bounds of minus and
        ' plus two billion sit within Int32's ±2,147,483,647, so accepted input fits the type. The
        ' caption says Consignment Order No, while the property and grid column use SalesOrderNo.
        SalesOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "SalesOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
        SalesOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        SalesOrderNoFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order No:"}
        SalesOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysEnabled
        '----------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------
        'CONSTRUCT GRID COLUMNS
        '----------------------------------------------------------------------------------------------
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only hidden column given a width (21) and pinned Left; the other bookkeeping columns
        ' are unpinned with no width.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' From here on, column names come from the constants in
        ' Silos.DestructionCertificate_List.Fields, so they track the field names defined there.
        ' These six ID-style columns are Hidden Numeric columns with no caption.
        Grid_Columns.AssetTypeID = New GridColumn(Silos.DestructionCertificate_List.Fields.ASSETTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientID = New GridColumn(Silos.DestructionCertificate_List.Fields.CONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Its name is the same constant that is passed as the third argument to the Grid
        ' constructor below.
        Grid_Columns.DestructionCertificateID = New GridColumn(Silos.DestructionCertificate_List.Fields.DESTRUCTIONCERTIFICATEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DestructionCertificateStatusID = New GridColumn(Silos.DestructionCertificate_List.Fields.DESTRUCTIONCERTIFICATESTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderNo = New GridColumn(Silos.DestructionCertificate_List.Fields.SALESORDERNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(Silos.DestructionCertificate_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible data columns are ReadOnly and put vbCrLf in their captions to split headers over
        ' two lines, such as Certificate above No. Some, like this one, leave the width slot as
        ' Nothing and give a value (15) in a later slot, while others fix the width instead.
        Grid_Columns.CertificateNoText = New GridColumn(Silos.DestructionCertificate_List.Fields.CERTIFICATENOTEXT, ColumnType.Text, "Certificate" & vbCrLf & "No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientName = New GridColumn(Silos.DestructionCertificate_List.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeName = New GridColumn(Silos.DestructionCertificate_List.Fields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared as Text rather than a date type, yet given the same date format in two slots
        ' and centred. The format shows the day, the abbreviated month name and a four-digit year.
        Grid_Columns.DestroyedDate = New GridColumn(Silos.DestructionCertificate_List.Fields.DESTROYEDDATE, ColumnType.Text, "Destroyed" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' The only column with a summary other than None: it sums with format n0, so quantities 3
        ' and 4 total 7, shown with no decimals and with group separators once totals reach
        ' thousands.
        Grid_Columns.AssetQty = New GridColumn(Silos.DestructionCertificate_List.Fields.ASSETQTY, ColumnType.Numeric, "Asset" & vbCrLf & "Qty", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Two different formats are supplied. The custom one groups thousands and keeps up to two
        ' decimals, so 1234.5 shows as 1,234.5; g2 keeps two significant digits, so the same
        ' 1234.5 reads 1.2E+03 wherever that format applies.
        Grid_Columns.Weight = New GridColumn(Silos.DestructionCertificate_List.Fields.WEIGHT, ColumnType.Numeric, "Weight" & vbCrLf & "(kg)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
        Grid_Columns.SignedText = New GridColumn(Silos.DestructionCertificate_List.Fields.SIGNEDTEXT, ColumnType.Text, "Signed By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A 5-wide vertical separator pinned Right, placed ahead of Status and the edit button so
        ' the right-pinned group is set apart; its name is a literal, not a data field.
        Grid_Columns.PreSeparator119198 = New GridColumn("PreSeparator119198", ColumnType.Separator_Vertical, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned Right along with the separator and edit button, so the status stays in view when
        ' the grid scrolls horizontally.
        Grid_Columns.DestructionCertificateStatusName = New GridColumn(Silos.DestructionCertificate_List.Fields.DESTRUCTIONCERTIFICATESTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A >> button column that is AlwaysEnabled while the data columns are ReadOnly, and the
        ' only column with True in the seventh argument. Its name
        ' GRID_EDITDESTRUCTIONCERTIFICATEBUTTON differs from the property name, so code looking
        ' the column up by name must use that string.
        Grid_Columns.EditDestructionCertificateButton = New GridColumn("GRID_EDITDESTRUCTIONCERTIFICATEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.AlwaysEnabled, True, False, False, False, Nothing, Nothing, Nothing, "Destruction Certificates", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


        ' Created only after every Grid_Columns property is set, because it receives the
        ' structure's type rather than the column objects. Moved above the column setup, on first
        ' construction it would be handed a type whose shared properties are still Nothing. The
        ' third argument matches the hidden DestructionCertificateID column.
        Grid = New Grid("Grid", GetType(Grid_Columns), Silos.DestructionCertificate_List.Fields.DESTRUCTIONCERTIFICATEID,
         PermissionType.AlwaysEnabled, False, False, True, False, False, False,
         "Destruction Certificates", False, Nothing, Nothing, Nothing, False, False)

        '----------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------
        'CONSTRUCT UI TABS
        '----------------------------------------------------------------------------------------------
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        '----------------------------------------------------------------------------------------------


        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Its properties are Shared, so there is one set of column definitions per application rather
    ''' than per Fields instance. Each new Fields overwrites them, replacing the columns an earlier
    ''' instance assigned. Being Friend, the structure is visible only within its assembly.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property ConsignmentClientID As GridColumn
        Public Shared Property DestructionCertificateID As GridColumn
        Public Shared Property DestructionCertificateStatusID As GridColumn
        Public Shared Property SalesOrderNo As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property CertificateNoText As GridColumn
        Public Shared Property ConsignmentClientName As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property DestroyedDate As GridColumn
        Public Shared Property AssetQty As GridColumn
        Public Shared Property Weight As GridColumn
        Public Shared Property SignedText As GridColumn
        ''' <summary>
        ''' Unlike the other properties here, its name is not a data field, and the constructor
        ''' gives it the matching literal string PreSeparator119198.
        ''' </summary>
        Public Shared Property PreSeparator119198 As GridColumn
        Public Shared Property DestructionCertificateStatusName As GridColumn
        Public Shared Property EditDestructionCertificateButton As GridColumn
    End Structure
End Class
End Namespace
