' Builds the controls for a read-only list screen that shows check-in differences on consignment
' order lines. The constructor creates header labels, filter controls, an export button, a one-tab
' strip and a grid, setting captions, fonts, sizes and permission settings as it goes. The grid's
' columns are stored in shared properties of the nested Grid_Columns structure, and the Grid is
' then built from that structure's type. The column layout puts each line's original asset details
' next to the details recorded at check-in, split by separator columns.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.UI
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_CheckInChange.List

    ''' <summary>
    ''' Construction does all the work: every property is assigned in New, and nothing else in the
    ''' class changes them.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Kept only so the constructor can pass it to the tab strip's key handling; nothing else
        ''' here reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Headers"

        ''' <summary>
        ''' The title and user-info captions are set at construction, while the subtitle starts with
        ''' no caption.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label

#End Region

#Region "Filters"

        ''' <summary>
        ''' The collapse and expand buttons each pair with their own "Filters" label, one horizontal
        ''' and one vertical, so the panel keeps a caption in both states.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' Starts with an empty caption, so the label shows nothing until a message is written into
        ''' it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Controls.Labels.Label

#End Region

        ''' <summary>
        ''' Nullable, but it is given a value as soon as an instance is created, so it is not
        ''' Nothing unless a caller clears it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5440

#Region "Tabstrips"

        ''' <summary>
        ''' The strip holds only GridTab, so the grid is the screen's single page.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

#End Region

#Region "Buttons"

        Public Property ExportReportButton As Button

#End Region

#Region "SalesOrderLine_CheckInChange.List Filters"

        ''' <summary>
        ''' Each filter control has a matching _Label, and both are created and given permissions
        ''' together in the constructor.
        ''' </summary>
        Public Property ConsignmentClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Controls.Labels.Label

        ''' <summary>
        ''' The sales order filter is a text box with a "&gt;&gt;" button beside it, and its design
        ''' permission is ReadOnly, unlike the other filter controls, which get FullAccess.
        ''' </summary>
        Public Property SalesOrderIDFilterSelector As Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' A plain nullable integer that the constructor leaves unset, so it is Nothing until a
        ''' caller assigns it.
        ''' </summary>
        Public Property SalesOrderID As Integer?

        Public Property SalesOrderIDFilterSelector_Button As Button
        Public Property SalesOrderIDFilterSelector_Label As Controls.Labels.Label

        Public Property CheckedInDateFromFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property CheckedInDateFromFilterDatePicker_Label As Controls.Labels.Label

        Public Property CheckedInDateToFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property CheckedInDateToFilterDatePicker_Label As Controls.Labels.Label

        Public Property IsServiceContractDiffFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsServiceContractDiffFilterCheckBox_Label As Controls.Labels.Label

#End Region

        ''' <summary>
        ''' Built last in the constructor, after every Grid_Columns property has been assigned.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' Order matters here: the column objects must be assigned before the Grid is built, and
        ''' GridTab must exist before the TabStrip is created from it.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            'Headers
            HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Check In Differences"}
            HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' DisplayName and UserRole are read once, giving a caption of the form "name - role".
            ' A later change of user is not reflected unless the caption is set again. AutoSize is
            ' off so the TopRight alignment applies within the label's fixed bounds.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            'Filters
            FilterPanelExpandedFilterLabel = New Controls.Labels.Label With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Controls.Labels.Label With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' The ampersands in "&Filter", "C&lear" and "E&xport to Excel" follow the WinForms
            ' access-key convention. The letters F, L and X are all different, so the shortcuts do
            ' not clash.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

            ' Color.FromArgb with three arguments takes red, green and blue and is fully opaque.
            ' These values give a pale yellow, close to the Color.Yellow used for the subtitle.
            Filter_ValidationLabel = New Controls.Labels.Label With {.Caption = "", .Font = Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only the filter panel's labels get an explicit design permission. The panel buttons
            ' created above are left at their defaults.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess

            'Tabs
            GridTab = New Tab With {.Name = "Grid", .Caption = "Check In Differences"}
            ' The tab, the export button and every data column share the "Check In Differences"
            ' security group, so renaming it means changing every occurrence in this file.
            GridTab.ControlPermissions.SecurityGroup = "Check In Differences"

            'Buttons
            ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
            ' The export button gets a security group but no design permission, unlike the filter
            ' controls.
            ExportReportButton.ControlPermissions.SecurityGroup = "Check In Differences"

            'ComboBoxes
            ConsignmentClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess
            ConsignmentClientIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
            ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess

            'Forms
            SalesOrderIDFilterSelector = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
            ' Both the text box and its label are ReadOnly. The ">>" button created next gets no
            ' permission settings.
            SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
            SalesOrderIDFilterSelector_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
            SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            SalesOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}


            'DatePickers
            CheckedInDateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "CheckedInDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ' Both date pickers share the same format and range. "01/01/1900" and "01/01/2050"
            ' read the same whether CDate treats the first part as day or month, so the bounds do
            ' not depend on the current culture.
            CheckedInDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess
            CheckedInDateFromFilterDatePicker_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Checked In Date From:"}
            CheckedInDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess
            CheckedInDateToFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "CheckedInDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            CheckedInDateToFilterDatePicker.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess
            CheckedInDateToFilterDatePicker_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Checked In Date To:"}
            CheckedInDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess

            'CheckBox
            IsServiceContractDiffFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsServiceContractDiffFilterCheckBox", .IsFilter = True, .Height = 23}
            IsServiceContractDiffFilterCheckBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess
            IsServiceContractDiffFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Has Service Contract Diff?:"}
            IsServiceContractDiffFilterCheckBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.FullAccess

            'Grid columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox)
            ' The COLUMN_ entries and the ID columns are created with only a name and a type, with
            ' no caption, permission or security group, unlike the displayed columns further down.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox)
            ' Pinned to the left, so it stays in view while the wide comparison columns scroll
            ' horizontally.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, , 21, PinnedColumnPosition.Left, , , , False, , , , , )
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox)
            ' These ID columns use the field-name constants from
            ' SalesOrderLine_CheckInChangeList.Fields, not literal strings, so they stay tied to
            ' that definition.
            Grid_Columns.AssetID = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ASSETID, ColumnType.NumberBox)
            Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.CONSIGNMENTCLIENTID, ColumnType.NumberBox)
            Grid_Columns.IsServiceContractDiff = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ISSERVICECONTRACTDIFF, ColumnType.CheckBox)
            Grid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.SALESORDERID, ColumnType.NumberBox)
            Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.SALESORDERLINEID, ColumnType.NumberBox)


            ' Display columns follow one pattern: field name, type (left empty for text), a
            ' caption split into two lines with vbCrLf, permission ReadOnly, and the security
            ' group.
            Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ASSETSERIALNO, , "Serial No", , , WinForms.Security.PermissionType.ReadOnly, , , , , 25, , , "Check In Differences")
            ' "################0" has a single required digit, so zero shows as 0 rather than
            ' blank. It has no group separator, so 123456 shows as 123456. "d0" also sets no
            ' minimum digit count.
            Grid_Columns.SalesOrderNo = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.SALESORDERNO, ColumnType.NumberBox, $"Consignment{vbCrLf}Order No", 60, , WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Check In Differences",
                                                        , , , , , , , , "################0", "d0")
            Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.CONSIGNMENTCLIENTNAME, , $"Consignment{vbCrLf}Client", , , WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Check In Differences")
            ' Both format strings are "dd MMM yyyy", showing a two-digit day, the abbreviated
            ' month name and a four-digit year, centred in the cell.
            Grid_Columns.CheckedInDate = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.CHECKEDINDATE, , $"Check In{vbCrLf}Date", 90,
                                                        , WinForms.Security.PermissionType.ReadOnly,
                                                        , , , , , , , "Check In Differences",
                                                        , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            Grid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ASSETSTATUSNAME, , $"Asset{vbCrLf}Status", , , WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Check In Differences")
            ' Separator columns use literal names, not field constants, and take a small width
            ' value of 5, splitting the grid into summary, original and checked-in groups.
            Grid_Columns.PostSeparator121300 = New GridColumn("PostSeparator121300", ColumnType.Separator, , 5, , WinForms.Security.PermissionType.ReadOnly)

            ' The Original group mirrors the Checked In group below: the same five attributes in
            ' the same order with the same settings. Keep the two groups parallel when adding or
            ' changing a column, or the side-by-side comparison no longer lines up.
            Grid_Columns.OriginalAssetTypeName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ORIGINALASSETTYPENAME, , $"Original{vbCrLf}Asset Type", , , WinForms.Security.PermissionType.ReadOnly, , , , , 25, , , "Check In Differences")
            Grid_Columns.OriginalAssetModelName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ORIGINALASSETMODELNAME, , $"Original{vbCrLf}Model", , , WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Check In Differences")
            Grid_Columns.OriginalManufacturerName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ORIGINALMANUFACTURERNAME, , $"Original{vbCrLf}Manufacturer", , , WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Check In Differences")
            ' Year columns are numeric and right-aligned. They use the same format strings as the
            ' order number, so a year appears with no separator.
            Grid_Columns.OriginalManufactureYear = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ORIGINALMANUFACTUREYEAR, ColumnType.NumberBox, $"Original{vbCrLf}Year of Manufacture", 60, , WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Check In Differences", , , , , ContentAlignment.MiddleRight, , , , "################0", "d0")
            Grid_Columns.OriginalServiceContractName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ORIGINALSERVICECONTRACTNAME, , $"Original{vbCrLf}Service Contract", , , WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Check In Differences")

            Grid_Columns.PostSeparator121305 = New GridColumn("PostSeparator121305", ColumnType.Separator, , 5, , WinForms.Security.PermissionType.ReadOnly)

            ' Checked In counterpart of the Original group above, column for column.
            Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ASSETTYPENAME, , $"Checked In{vbCrLf}Asset Type", , , WinForms.Security.PermissionType.ReadOnly, , , , , 25, , , "Check In Differences")
            Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.ASSETMODELNAME, , $"Checked In{vbCrLf}Model", , , WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Check In Differences")
            Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.MANUFACTURERNAME, , $"Checked In{vbCrLf}Manufacturer", , , WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Check In Differences")
            Grid_Columns.ManufactureYear = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.MANUFACTUREYEAR, ColumnType.NumberBox, $"Checked In{vbCrLf}Year of Manufacture", 60, , WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Check In Differences", , , , , ContentAlignment.MiddleRight, , , , "################0", "d0")
            Grid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_CheckInChangeList.Fields.SERVICECONTRACTNAME, , $"Checked In{vbCrLf}Service Contract", , , WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Check In Differences")

            ' Pinned right, under the "Universal Full Access" group, unlike the data columns. Its
            ' two menu items each name "GridDropdownButton" as the column they belong to, with
            ' their own identifiers and captions for the order and asset views.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, WinForms.Security.PermissionType.FullAccess, , , , , , , , "Universal Full Access",
                                                             , , , , , , , New List(Of DropDownButtonMenuItem) From
                                                               {New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", , "GridDropdownButton", "Consignment Order Details"),
                                                                New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", , "GridDropdownButton", "Assets")})

            ' The Grid gets the Grid_Columns type, not instances, together with SALESORDERLINEID,
            ' one of the ID fields defined above.
            Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrderLine_CheckInChangeList.Fields.SALESORDERLINEID, WinForms.Security.PermissionType.FullAccess, False, False, False, False, False, False, "Check In Differences")

            ' "Grid" matches GridTab.Name, linking the strip to its only tab.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' This is the only use of the stored configuration.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' A container type that is never instantiated. Its shared properties hold the column
        ''' objects and its type is passed to the Grid. Because the properties are Shared, each new
        ''' Fields instance replaces the column objects seen by all instances.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The COLUMN_ entries are created before the data columns and use literal names, not
            ''' field constants.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssetID As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property IsServiceContractDiff As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn


            ''' <summary>
            ''' Declared in the same order as the constructor assigns them, group by group, with
            ''' blank lines where the separator columns split the layout.
            ''' </summary>
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property CheckedInDate As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property PostSeparator121300 As GridColumn

            ''' <summary>
            ''' Original attributes; each has a same-named counterpart without the prefix in the
            ''' Checked In group.
            ''' </summary>
            Public Shared Property OriginalAssetTypeName As GridColumn
            Public Shared Property OriginalAssetModelName As GridColumn
            Public Shared Property OriginalManufacturerName As GridColumn
            Public Shared Property OriginalManufactureYear As GridColumn
            Public Shared Property OriginalServiceContractName As GridColumn

            ''' <summary>
            ''' Second separator, between the Original and Checked In groups.
            ''' </summary>
            Public Shared Property PostSeparator121305 As GridColumn

            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property ManufactureYear As GridColumn
            Public Shared Property ServiceContractName As GridColumn

            ''' <summary>
            ''' The only column with a menu, and the last one declared, matching its right-pinned
            ''' position.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn

        End Structure

    End Class

End Namespace
