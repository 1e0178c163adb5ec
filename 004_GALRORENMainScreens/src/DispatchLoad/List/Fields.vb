' Builds the whole control set for a dispatch-load list screen: header labels, a collapsible
' filter panel, filter inputs with matching labels, a single grid tab with add and export buttons,
' the grid's column definitions and the tab strip that holds it. Everything is created and
' configured in the constructor and exposed through public properties, so the screen code works
' with ready-made objects. Column definitions live in shared properties of the nested Grid_Columns
' structure, and the Grid receives that structure's type rather than column instances. The
' constructor's order matters: columns first, then the Grid, then the tab strip, and finally the
' key handlers.
Option Explicit On
Option Strict On
Option Infer On

Imports GALROREN.Common
Imports SiloFields = GALROREN.Common.DAL.Silos.DispatchLoad_List.Fields

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Interfaces

Namespace DispatchLoad.List

    ''' <summary>
    ''' Satisfies IFields by holding every control as a public settable property. Nothing is created
    ''' lazily, so all properties are populated once the constructor returns, and other code can
    ''' still replace any of them afterwards.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' The configuration's only use in this class is the final Tabs.UseCustomKeyHandlers call.
        ''' Being ReadOnly, it can be assigned only in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Later steps depend on earlier ones. The dropdown menu items read Grid_Columns.IsAllOpen,
        ''' the Grid is handed GetType(Grid_Columns) after every column is assigned, the TabStrip
        ''' wraps the already built GridTab, and the key handlers need Tabs to exist.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' The property is declared Integer? but is given a fixed value here, so it is never
            ' Nothing after construction.
            AppScreenID = 5651
            _cfg = configuration

            ' The title uses the same 14-size font call and white colour as the two "Filters"
            ' labels. Only the caption differs.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Dispatch Loads"
            }

            ' The subtitle is given a font and a yellow colour but no caption in this constructor.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            'User Info Panel
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            'Filter Panel Controls
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }
            ' Mirrors the expanded "Filters" label with the same caption and font, but drawn
            ' vertically. The expanded/collapsed labels and the << / >> buttons form pairs, one
            ' for each state of the filter panel.
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }
            ' All four filter-panel buttons share height 29, the same height as the add and export
            ' buttons on the grid tab.
            FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29
            }
            FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29
            }
            ' The ampersand follows the WinForms access-key convention: "&Filter" marks F and
            ' "C&lear" marks l, which keeps the two buttons' keys distinct.
            FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29
            }
            FilterPanelClearButton = New Button With {
                .Caption = "C&lear",
                .Height = 29
            }
            ' Uses a smaller 8-size font with the second font flag set, unlike the other labels.
            ' Color.FromArgb with three arguments builds an opaque colour from red 255, green 247
            ' and blue 91.
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            'Set Security On Filters Panel
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' Read is set as the design permission on the expanded label (just above), on this
            ' collapsed label and on the validation label. The four filter-panel buttons get no
            ' permission setting here.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' After this line every label in the filter panel carries a Read design permission.
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Read

            'Grid Tab
            GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "Dispatch Loads"
            }
            ' The tab, both of its buttons, every visible data column and the Grid itself all use
            ' the security group string "Dispatch". Renaming the group means changing each
            ' occurrence.
            GridTab.ControlPermissions.SecurityGroup = "Dispatch"
            'Add Dispatch Load Button
            AddDispatchLoadButton = New Button With {
                .Caption = "&Add Dispatch Load",
                .Name = "AddDispatchLoad",
                .Height = 29,
                .IsDataAction = True
            }
            ' Apart from caption and name, the add and export buttons differ only in IsDataAction:
            ' True here and False on the export button.
            AddDispatchLoadButton.ControlPermissions.SecurityGroup = "Dispatch"
            'Export to Excel Button
            ExportDispatchLoadButton = New Button With {
                .Caption = "Ex&port to Excel",
                .Name = "ExportDispatchLoad",
                .Height = 29,
                .IsDataAction = False
            }
            ' Same security group as the add button and the tab, so all three controls are
            ' governed by the one group.
            ExportDispatchLoadButton.ControlPermissions.SecurityGroup = "Dispatch"

            'Filters
            DispatchLoadNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "DispatchLoadNoFilterTextBox",
                .FormatString = "d0",
                .MinValue = -2000000000,
                .MaxValue = 2000000000,
                .PlaceholderText = "Super Filter",
                .IsFilter = True,
                .Height = 23
            }
            ' The mask accepts -2,000,000,000 to 2,000,000,000, which lies inside Integer's range
            ' of about ±2,147,483,647, so any accepted value fits the Of Integer type without
            ' overflow. "d0" shows plain digits, so 1234 is shown as "1234".
            DispatchLoadNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' Each filter control is followed by its own label, marked IsFilterLabel and given
            ' white text. Both halves of every pair get a Read design permission.
            DispatchLoadNoFilterTextBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Dispatch Load Ref:"
            }
            ' Read is applied to the label separately from its text box because each control
            ' carries its own ControlPermissions.
            DispatchLoadNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

            ' Created with no items. The status choices are not loaded anywhere in this
            ' constructor.
            FilterDispatchLoadStatusIDFilterComboBox = New ComboBox With {
                .Name = "FilterDispatchLoadStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ' Every filter control in this file receives the same Read design permission as its
            ' label.
            FilterDispatchLoadStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            FilterDispatchLoadStatusIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Status:"
            }
            FilterDispatchLoadStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

            ' Same setup as the status combo: no items, IsFilter set, height 23 like all the
            ' filter inputs.
            LoadTypeIDFilterComboBox = New ComboBox With {
                .Name = "LoadTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ' Read permission on the load-type combo, matching its label below.
            LoadTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            LoadTypeIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Load Type:"
            }
            LoadTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

            ' Haulier combo, configured identically to the other two combo boxes apart from its
            ' name.
            HaulierIDFilterComboBox = New ComboBox With {
                .Name = "HaulierIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ' Read permission for the haulier filter.
            HaulierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            HaulierIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Haulier:"
            }
            HaulierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

            ' Both bounds read "01/01" for day and month, so CDate returns the same date whether
            ' the current culture parses day-first or month-first. The display format puts the day
            ' first.
            DateFromFilterDatePicker = New DatePicker With {
                .Name = "DateFromFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23
            }

            ' Read permission, matching the other filter inputs.
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read
            DateFromFilterDatePicker_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Dispatch Date From:"
            }
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

            ' Same format and bounds as the From picker. Nothing in this class checks that the
            ' From date precedes the To date.
            DateToFilterDatePicker = New DatePicker With {
                .Name = "DateToFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23
            }

            ' Read permission for the upper date bound.
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read
            DateToFilterDatePicker_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Dispatch Date To:"
            }
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

            ' The check box is a filter input like the others, with height 23.
            IsChargeableFilterCheckBox = New CheckBox With {
                .Name = "IsChargeableFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }

            ' Read permission for the chargeable-only filter.
            IsChargeableFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            IsChargeableFilterCheckBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Transport Chargeable Only?:"
            }
            ' Last filter label. Every filter control now has a labelled, read-only-design
            ' partner.
            IsChargeableFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

            'Fields
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The hidden bookkeeping columns use literal names rather than SiloFields constants.
            ' Each is a Text column with PermissionType.Hidden, no caption and no pinning.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike its hidden siblings, the error-button column gets the number 21 in the fourth
            ' argument and is pinned to the left edge.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The hidden data columns take their names from SiloFields constants. This column's
            ' constant, DISPATCHLOADID, is also the key argument given to the Grid, so the two
            ' stay tied together.
            Grid_Columns.DispatchLoadID = New GridColumn(SiloFields.DISPATCHLOADID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DispatchLoadNo = New GridColumn(SiloFields.DISPATCHLOADNO, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterDispatchLoadStatusID = New GridColumn(SiloFields.FILTERDISPATCHLOADSTATUSID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HaulierID = New GridColumn(SiloFields.HAULIERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only hidden Boolean column. Both dropdown menu items below receive this column
            ' object, so it must be assigned before they are built.
            Grid_Columns.IsAllOpen = New GridColumn(SiloFields.ISALLOPEN, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LoadTypeID = New GridColumn(SiloFields.LOADTYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(SiloFields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible data columns use PermissionType.Write and security group "Dispatch". The
            ' eleventh argument varies per column (8, 25, 50, 15, 164) and is Nothing on the
            ' centred and numeric columns.
            Grid_Columns.DispatchLoadNoText = New GridColumn(SiloFields.DISPATCHLOADNOTEXT, ColumnType.Text, "Dispatch Load Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 8, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LoadTypeName = New GridColumn(SiloFields.LOADTYPENAME, ColumnType.Text, "Load Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The date column is centred and passes "dd MMM yyyy" in two consecutive format
            ' positions, with 90 in the fourth argument.
            Grid_Columns.DispatchDate = New GridColumn(SiloFields.DISPATCHDATE, ColumnType.Text, "Dispatch Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.HaulierName = New GridColumn(SiloFields.HAULIERNAME, ColumnType.Text, "Haulier", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HaulierBookingRef = New GridColumn(SiloFields.HAULIERBOOKINGREF, ColumnType.Text, "Hauiler Booking Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DriverName = New GridColumn(SiloFields.DRIVERNAME, ColumnType.Text, "Driver", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.VehicleReg = New GridColumn(SiloFields.VEHICLEREG, ColumnType.Text, "Vehicle Reg", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 15, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbNewLine splits the header across two lines, "Transport" above "Chargeable?". It is
            ' a Boolean column, centred, with 60 in the fourth argument.
            Grid_Columns.IsChargeable = New GridColumn(SiloFields.ISCHARGEABLE, ColumnType.Boolean, "Transport" & vbNewLine & "Chargeable?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Right-aligned, with "n0" in both format slots. Under a culture that groups with
            ' commas, 1234 is shown as "1,234" with no decimals.
            Grid_Columns.DispatchPalletCount = New GridColumn(SiloFields.DISPATCHPALLETCOUNT, ColumnType.Number, "No Of" & vbNewLine & "Dispatch Pallets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.DispatchToClientNameText = New GridColumn(SiloFields.DISPATCHTOCLIENTNAMETEXT, ColumnType.Text, "Dispatch To Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DispatchToShortAddress = New GridColumn(SiloFields.DISPATCHTOSHORTADDRESS, ColumnType.Text, "Dispatch Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 164, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DispatchLoadStatusName = New GridColumn(SiloFields.DISPATCHLOADSTATUSNAME, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The per-row edit column is a Button type captioned ">>", pinned right and set to
            ' Read rather than Write. It is the only column here with True in the seventh
            ' argument.
            Grid_Columns.EditDispatchLoadButton = New GridColumn("GRID_EDITDISPATCHLOADBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "Dispatch", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.Dropdown, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
                New List(Of DropDownButtonMenuItem) From {
                    New DropDownButtonMenuItem("GRID_EDITSTOCKLOCATION_ASSIGNDISPATCHLOADBUTTON", "Assign Dispatch Pallets >>", Nothing, NameOf(Grid_Columns.GridDropdownButton), "Dispatch Pallets", False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsAllOpen),
                    New DropDownButtonMenuItem("GRID_DISPATCHBUTTON", "Dispatch", Nothing, NameOf(Grid_Columns.GridDropdownButton), "Dispatch", False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsAllOpen)
                }, Nothing, Nothing, Nothing)

            ' Receives the Grid_Columns type, not a list of column objects, and is built only
            ' after every shared column property is assigned. The key name is the same SiloFields
            ' constant used for the hidden DispatchLoadID column.
            Grid = New Grid("Grid",
                            GetType(Grid_Columns),
                            SiloFields.DISPATCHLOADID,
                            PermissionType.Read,
                            False, False, True, False, False, False,
                            "Dispatch",
                            False,
                            Nothing, Nothing, Nothing,
                            False, False)

            'Add to Parent
            Tabs = New TabStrip(New List(Of Tab) From {
                                GridTab
                                }, "Grid")

            ' Must follow the Tabs assignment, because calling it while Tabs is still Nothing
            ' would throw a NullReferenceException. This is the only place the stored
            ' configuration is used.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub


#Region "Fields"

#Region "Controls"

#Region "Layout"

#Region "Header"

        ''' <summary>
        ''' The three header labels are created at the top of the constructor.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        ''' <summary>
        ''' The caption is built once, during construction, as the current user's display name, " -
        ''' ", then the role. A later change to the current user does not update it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label
#End Region

#Region "Filter Panel"

        ''' <summary>
        ''' The filter-panel buttons carry captions and heights only. Any click handling is wired
        ''' outside this class.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

        ''' <summary>
        ''' Starts with an empty caption and the distinct colour set in the constructor.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label
#End Region

#Region "Tabs"

        ''' <summary>
        ''' Nullable by type, but always holds the number assigned in the constructor.
        ''' </summary>
        Public Property AppScreenID As Integer?
        ''' <summary>
        ''' Holds a single tab, GridTab. The "Grid" string passed with it equals GridTab.Name.
        ''' </summary>
        Public Property Tabs As TabStrip

        ''' <summary>
        ''' Its caption matches the header title "Dispatch Loads".
        ''' </summary>
        Public Property GridTab As Tab

        ''' <summary>
        ''' Both buttons share GridTab's security group.
        ''' </summary>
        Public Property AddDispatchLoadButton As Button
        Public Property ExportDispatchLoadButton As Button

        ''' <summary>
        ''' Each filter input below is paired with a _Label property, and both halves of every pair
        ''' carry Read design permission.
        ''' </summary>
        Public Property DispatchLoadNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property DispatchLoadNoFilterTextBox_Label As Label
        Public Property FilterDispatchLoadStatusIDFilterComboBox As ComboBox
        Public Property FilterDispatchLoadStatusIDFilterComboBox_Label As Label
        Public Property LoadTypeIDFilterComboBox As ComboBox
        Public Property LoadTypeIDFilterComboBox_Label As Label
        Public Property HaulierIDFilterComboBox As ComboBox
        Public Property HaulierIDFilterComboBox_Label As Label
        Public Property DateFromFilterDatePicker As DatePicker
        Public Property DateFromFilterDatePicker_Label As Label
        Public Property DateToFilterDatePicker As DatePicker
        Public Property DateToFilterDatePicker_Label As Label
        Public Property IsChargeableFilterCheckBox As CheckBox
        Public Property IsChargeableFilterCheckBox_Label As Label
#End Region

#Region "Grid"

        ''' <summary>
        ''' The grid is keyed on the dispatch load id and reads its columns from Grid_Columns.
        ''' </summary>
        Public Property Grid As Grid


#End Region

#End Region

#End Region
#End Region

#Region "Grid Columns"

        ''' <summary>
        ''' Because the structure holds only Shared properties, there is one set of column
        ''' definitions for the type, not one per Fields instance. Each new Fields overwrites them,
        ''' so they always reflect the most recently constructed instance.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The hidden id and flag columns from here to TrafficLightID are not shown to the
            ''' user. IsAllOpen is also referenced by the dropdown menu items.
            ''' </summary>
            Public Shared Property DispatchLoadID As GridColumn
            Public Shared Property DispatchLoadNo As GridColumn
            Public Shared Property FilterDispatchLoadStatusID As GridColumn
            Public Shared Property HaulierID As GridColumn
            Public Shared Property IsAllOpen As GridColumn
            Public Shared Property LoadTypeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            ''' <summary>
            ''' The visible data columns from here to DispatchLoadStatusName all use Write
            ''' permission and the "Dispatch" group.
            ''' </summary>
            Public Shared Property DispatchLoadNoText As GridColumn
            Public Shared Property LoadTypeName As GridColumn
            Public Shared Property DispatchDate As GridColumn
            Public Shared Property HaulierName As GridColumn
            Public Shared Property HaulierBookingRef As GridColumn
            Public Shared Property DriverName As GridColumn
            Public Shared Property VehicleReg As GridColumn
            Public Shared Property IsChargeable As GridColumn
            Public Shared Property DispatchPalletCount As GridColumn
            Public Shared Property DispatchToClientNameText As GridColumn
            Public Shared Property DispatchToShortAddress As GridColumn
            Public Shared Property DispatchLoadStatusName As GridColumn
            ''' <summary>
            ''' The two action columns are pinned right and read-only. The dropdown alone uses a
            ''' different security group.
            ''' </summary>
            Public Shared Property EditDispatchLoadButton As GridColumn
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

#End Region
    End Class

End Namespace
