' Builds every control of a view-only list screen for stock item movements: header labels, a
' collapsible filter panel, eighteen filter inputs each paired with a caption label, an export
' button, a grid and a one-tab strip. The constructor does all the work. It first fills the public
' properties that other screen code reads, then assigns the shared column definitions in the
' nested Grid_Columns structure, and only then creates the grid from GetType(Grid_Columns). The
' order matters because the dropdown menu items reference hidden flag columns, and the grid is
' handed only the structure's type. Because the column properties are Shared, each new instance
' replaces the definitions that every other instance sees.
Option Explicit On
Option Strict On
Option Infer Off

Imports GALROREN.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace StockLocationMovement.List

''' <summary>
''' Exposes the screen's controls as public properties so other screen code can place, wire and
''' query them. The constructor assigns every property except AppScreenID, which has its own
''' initializer. None of the controls exist until the constructor has run.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields 'All screen Fields MUST implement IFields

    ''' <summary>
    ''' Stores the configuration passed to the constructor. It is readonly, so it is set once there,
    ''' and its only use here is the cast handed to the tab strip at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The header uses three labels: a title with a fixed caption, a subtitle with no caption, and
    ''' a user line built from the signed-in user.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The subtitle is created without a caption, so it shows nothing until other code assigns one.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The user label's caption is computed once, when the constructor runs, so it does not follow
    ''' later changes to the current user.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The filter panel's chrome holds Filter and Clear actions, paired expanded and collapsed
    ''' titles, collapse and expand buttons, and a label for validation messages.
    ''' </summary>
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Two title labels with the same caption exist so that one can show while the panel is
    ''' expanded and the other, drawn vertically, while it is collapsed.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' The validation label starts with an empty caption, so it takes no visible text until code
    ''' writes a message into it.
    ''' </summary>
    Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' This is a nullable settable property with a fixed initial value, so callers can replace it
    ''' or clear it to Nothing after construction. Nothing in this class reads it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 6042

    ''' <summary>
    ''' The strip holds exactly one tab, GridTab. The constructor passes that tab's name to the
    ''' strip as its initial selection.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
    Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab

    ''' <summary>
    ''' The export button is placed outside the filter set. It shares the "Stock Item Movements"
    ''' security group with the tab, so renaming that group means changing every copy of the string
    ''' in this file.
    ''' </summary>
    Public Property ExportStockLocationMovementReportButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Each filter control from here down has a matching _Label property. The constructor creates
    ''' them in pairs, so adding a filter means adding both properties and both constructor lines.
    ''' </summary>
    Public Property MovementTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property MovementTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ItemStockLocationTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ItemStockLocationTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The From and To locations each get three filters: a location combo box, a stock-location
    ''' combo box and a free-text handling-unit name. These mirror the From and To column groups in
    ''' the grid.
    ''' </summary>
    Public Property FromLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property FromLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FromStockLocationStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property FromStockLocationStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FromHandlingUnitStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property FromHandlingUnitStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ToLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ToLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ToStockLocationStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ToStockLocationStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ToHandlingUnitStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ToHandlingUnitStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The item stock-location name filter is the only filter given placeholder text.
    ''' </summary>
    Public Property ItemStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ItemStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PickListRefFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PickListRefFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StocktakeRefFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StocktakeRefFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' This is the only numeric filter. It is typed as Integer, so the value it holds fits Int32,
    ''' and the constructor narrows its range further.
    ''' </summary>
    Public Property DispatchOrderNoFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property DispatchOrderNoFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageOwnerClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StockCageOwnerClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' This is the only check-box filter. Its caption reads "Internal Only?", and it pairs with the
    ''' visible IsInternal check-box column.
    ''' </summary>
    Public Property IsInternalFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsInternalFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AddedByUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AddedByUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The two date pickers bound the added-date range. They share identical format and limits, and
    ''' nothing in this class checks that the From date is not later than the To date.
    ''' </summary>
    Public Property AddedFromDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property AddedFromDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AddedToDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property AddedToDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The grid is built last, after every Grid_Columns property has been assigned, because it
    ''' receives only GetType(Grid_Columns).
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Creates all controls in a fixed order. It sets labels and buttons first, then filters, then
    ''' hidden and visible grid columns, then dropdown menu items, then the grid and finally the tab
    ''' strip. Moving the grid or menu-item lines above the column assignments would hand them
    ''' Nothing in place of column definitions.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' The configuration is stored first, although the constructor only uses it in its last
        ' statement.
        _cfg = configuration
        'Key Information
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Stock Item Movements"}
        ' Both the title and subtitle fonts come from StyleHelper.GetFont. The subtitle is smaller
        ' (12 point against 14) and drawn in yellow over the header.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
        ' The caption is DisplayName, then " - ", then UserRole, read from the current user when
        ' the constructor runs. AutoSize is off so the label keeps the width it is laid out with,
        ' and top-right alignment keeps the text against the header's right edge even when the
        ' name is short.
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        'Filter Information
        FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White}
        ' Vertical orientation lets the title fit in the narrow strip left when the filter panel
        ' is collapsed. The expanded title keeps the default orientation.
        FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' The collapse and expand buttons use "<<" and ">>" as captions. They share the height of
        ' 29 used by the other panel buttons and the export button.
        FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
        ' In the usual WinForms caption convention, the ampersand marks the following letter as
        ' the access key. That gives F for Filter here, L for Clear below and P for the export
        ' button.
        FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
        ' The validation label uses a bold 8-point font and a fixed RGB colour. The nested CType
        ' calls convert each component to Byte and back to Integer, which leaves 255, 247 and 91
        ' unchanged because all three lie within 0 to 255.
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))}
        ' Only the two title labels and the validation label receive a design permission here. The
        ' header labels and the four panel buttons are left at whatever the control defaults to.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly


        'App Information
        GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Stock Item Movements"}
        ' The tab's security group string also appears on the export button, the grid and most
        ' visible columns. Permission checks keyed on the group therefore treat all of them alike,
        ' as long as the strings stay identical.
        GridTab.ControlPermissions.SecurityGroup = "Stock Item Movements"

        ' IsDataAction is set to False only on this button. The button's Name differs from its
        ' property name, so code that finds the button by Name must use the literal shown here.
        ExportStockLocationMovementReportButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Ex&port to CSV", .Name = "ExportStockLocationMovementReport", .Height = 29, .IsDataAction = False}
        ExportStockLocationMovementReportButton.ControlPermissions.SecurityGroup = "Stock Item Movements"


        ' Every filter input follows the same pattern: Name equal to its property name, IsFilter
        ' True, height 23 and a view-only design permission. No items are loaded into the combo
        ' boxes here, so they start empty until other code fills them.
        MovementTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "MovementTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        MovementTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ' Filter labels are flagged with IsFilterLabel rather than IsFilter, so the framework can
        ' tell captions apart from the inputs that carry filter values.
        MovementTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Movement Type:"}
        MovementTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ItemStockLocationTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ItemStockLocationTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ItemStockLocationTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ' The caption reads "Stock Item Type", which is the wording the grid header for the type
        ' name column also uses. Keep the two in step.
        ItemStockLocationTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Item Type:"}
        ItemStockLocationTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        FromLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "FromLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        FromLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        FromLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Location:"}
        FromLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        FromStockLocationStockLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "FromStockLocationStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ' The From and To stock-location combo boxes sit between the plain location filters and
        ' the handling-unit text filters, matching the three-column order of each location group
        ' in the grid.
        FromStockLocationStockLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Stock Location:"}
        FromStockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ' The handling-unit filters are plain text boxes rather than combo boxes, so the user
        ' types a name instead of picking an ID.
        FromHandlingUnitStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "FromHandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
        FromHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        FromHandlingUnitStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Handling Unit:"}
        FromHandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ToLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ToLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        ToLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ToLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Location:"}
        ToLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ToStockLocationStockLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ToStockLocationStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ToStockLocationStockLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Stock Location:"}
        ToStockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ToHandlingUnitStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ToHandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
        ToHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ToHandlingUnitStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Handling Unit:"}
        ToHandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ' "Super Filter" is placeholder text only. It appears while the box is empty and is not a
        ' value the filter sends.
        ItemStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ItemStockLocationNameFilterTextBox", .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
        ItemStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ' The label reads "Stock Item Ref", the same wording as the grid header for
        ' ItemStockLocationName, although the property is named after a stock-location name.
        ItemStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Item Ref:"}
        ItemStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        PickListRefFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PickListRefFilterTextBox", .IsFilter = True, .Height = 23}
        PickListRefFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ' The caption says "Transfer List Ref" although the property and field are named
        ' PickListRef. The grid header and the dropdown menu item use the same "Transfer List"
        ' wording.
        PickListRefFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Transfer List Ref:"}
        PickListRefFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        StocktakeRefFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StocktakeRefFilterTextBox", .IsFilter = True, .Height = 23}
        StocktakeRefFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        StocktakeRefFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stocktake Ref:"}
        StocktakeRefFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ' "d0" formats the value as a whole number with no decimals. The bounds of plus or minus
        ' 2,000,000,000 sit inside Int32's range of about plus or minus 2,147,483,647, so any
        ' accepted value converts to Integer without overflow. For example, typing 2,100,000,000
        ' falls outside MaxValue.
        DispatchOrderNoFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "DispatchOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
        DispatchOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        DispatchOrderNoFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Dispatch Order No:"}
        DispatchOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ConsignmentClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        ConsignmentClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ' The stock-cage owner filter is captioned "Owner" on the line below, matching the "Owner"
        ' grid header for StockCageOwnerClientName.
        StockCageOwnerClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "StockCageOwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockCageOwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        StockCageOwnerClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner:"}
        StockCageOwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        IsInternalFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsInternalFilterCheckBox", .IsFilter = True, .Height = 23}
        IsInternalFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        IsInternalFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Internal Only?:"}
        IsInternalFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ' The "Movement By" combo box filters on a user ID, while the visible grid column with the
        ' same caption shows the user's initials.
        AddedByUIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AddedByUIDFilterComboBox", .IsFilter = True, .Height = 23}
        AddedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        AddedByUIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Movement By:"}
        AddedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ' CDate parses the limit strings with the current culture. Because day and month are both
        ' 01, the result is 1 January whichever order the culture uses. The pattern "dd/MM/yyyy"
        ' shows two-digit day, two-digit month and four-digit year.
        AddedFromDateFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "AddedFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        AddedFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        AddedFromDateFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Date:"}
        AddedFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

        ' The To-date picker repeats the From-date picker's format and limits exactly. Changing
        ' the allowed range means editing both lines.
        AddedToDateFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "AddedToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        AddedToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
        AddedToDateFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Date:"}
        AddedToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly


        ' The six COLUMN_ entries use literal names rather than data-field constants. All are
        ' hidden text columns with no header, so they are never shown to the user through these
        ' definitions.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other bookkeeping columns, the error button gets a width of 21 and is pinned
        ' to the left. It stays hidden like the rest.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' From here down to ToStockLocationStockLocationID, columns take their names from the
        ' StockLocationMovement_List field constants and are hidden. Their values can be read from
        ' rows without being displayed, and the name must match the data field.
        Grid_Columns.AddedByUID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ADDEDBYUID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.CONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DispatchOrderID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.DISPATCHORDERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FromLocationID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.FROMLOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FromStockLocationStockLocationID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' HasDropdown, HasPickListID and HasStocktakeID are hidden check-box columns. They are
        ' later passed to the dropdown column and its two menu items, so they must be assigned
        ' before those lines run.
        Grid_Columns.HasDropdown = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.HASDROPDOWN, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasPickListID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.HASPICKLISTID, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasStocktakeID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.HASSTOCKTAKEID, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The pallet, handling-unit and stock-cage flags are hidden check-box columns that no
        ' other line in this file references.
        Grid_Columns.IsDeliveryPallet = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ISDELIVERYPALLET, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsDispatchPallet = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ISDISPATCHPALLET, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsHandlingUnit = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ISHANDLINGUNIT, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsStockCage = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ISSTOCKCAGE, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ItemStockLocationID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ITEMSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ItemStockLocationTypeID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ITEMSTOCKLOCATIONTYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The same MOVEMENTID field constant is also passed to the Grid constructor below. A
        ' renamed field would need both places to agree.
        Grid_Columns.MovementID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.MOVEMENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MovementTypeID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.MOVEMENTTYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PickListID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.PICKLISTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageOwnerClientID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.STOCKCAGEOWNERCLIENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StocktakeID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.STOCKTAKEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ToLocationID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.TOLOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ToStockLocationStockLocationID = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.TOSTOCKLOCATIONSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible columns start here, all in the "Stock Item Movements" security group. The
        ' declaration order in Grid_Columns matches this assignment order, so when adding a
        ' column, keep both lists in step.
        Grid_Columns.MovementTypeName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.MOVEMENTTYPENAME, ColumnType.Text, "Movement Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 30, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ItemStockLocationName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ITEMSTOCKLOCATIONNAME, ColumnType.Text, "Stock Item Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 75, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ItemStockLocationTypeName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ITEMSTOCKLOCATIONTYPENAME, ColumnType.Text, "Stock Item Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 25, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator columns are 5 wide, carry no data and are visible. Their names only need to be
        ' unique, because each becomes its own shared property. This one and PostSeparator135018
        ' bracket the From group.
        Grid_Columns.PreSeparator135019 = New GridColumn("PreSeparator135019", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header across two lines, for example "From" above "Location". The
        ' three From headers and three To headers all use this form.
        Grid_Columns.FromLocationName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.FROMLOCATIONNAME, ColumnType.Text, "From" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FromStockLocationStockLocationName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "From" & vbCrLf & "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 75, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FromHandlingUnitStockLocationName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "From" & vbCrLf & "Handling Unit", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 75, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Sits between the From and To groups. A second separator, PostSeparator135026, follows
        ' the To group.
        Grid_Columns.PostSeparator135018 = New GridColumn("PostSeparator135018", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ToLocationName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.TOLOCATIONNAME, ColumnType.Text, "To" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ToStockLocationStockLocationName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "To" & vbCrLf & "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 75, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ToHandlingUnitStockLocationName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.TOHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "To" & vbCrLf & "Handling Unit", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 75, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator135026 = New GridColumn("PostSeparator135026", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The header says "Transfer List Ref" while the field is PICKLISTREF. It and the Stocktake
        ' Ref column below follow the same two-line header pattern.
        Grid_Columns.PickListRef = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.PICKLISTREF, ColumnType.Text, "Transfer List" & vbCrLf & "Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 5, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StocktakeRef = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.STOCKTAKEREF, ColumnType.Text, "Stocktake" & vbCrLf & "Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 5, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only visible numeric column. Its width is 60, it is right-aligned and it has
        ' two format strings. In "################0" the trailing 0 forces at least one digit, so
        ' zero prints as "0", and the # marks add no grouping separators. "d0" renders the value
        ' as a plain integer.
        Grid_Columns.DispatchOrderNo = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.DISPATCHORDERNO, ColumnType.Numeric, "Dispatch" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        Grid_Columns.ConsignmentClientName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageOwnerClientName = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.STOCKCAGEOWNERCLIENTNAME, ColumnType.Text, "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The IsInternal check box is centred in a width of 60. It pairs with the Internal Only?
        ' filter.
        Grid_Columns.IsInternal = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ISINTERNAL, ColumnType.CheckBox, "Internal?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator135047 = New GridColumn("PostSeparator135047", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Shows initials under the header "Movement By". The matching filter selects by
        ' AddedByUID, which is itself a hidden column above.
        Grid_Columns.AddedByUserInitials = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ADDEDBYUSERINITIALS, ColumnType.Text, "Movement By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 4, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The column type is Text, yet it carries date format strings. "HH" is the 24-hour clock,
        ' so a movement at 2 in the afternoon shows as 14, and "MMM" shows the month as an
        ' abbreviated name.
        Grid_Columns.AddedDateTime = New GridColumn(DAL.Silos.StockLocationMovement_List.Fields.ADDEDDATETIME, ColumnType.Text, "Movement" & vbCrLf & " Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Stock Item Movements", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' The button column's name string differs from its property name, so lookups by name must
        ' use the string literal. It is pinned right with width 29, sits in the "Stock Cages"
        ' security group, and is the only column here passing True in the first of the four
        ' Boolean arguments.
        Grid_Columns.EditStockLocation_StockCageButton = New GridColumn("GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ViewOnly, True, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Each menu item names "GridDropdownButton" as the column it belongs to, which matches the
        ' name given to the dropdown column on the next line. Each carries its own security group,
        ' "Transfer Lists" or "Stocktake", and a hidden flag column passed as the last argument.
        Dim pickListMenuItem As New DropDownButtonMenuItem("GRID_EDITPICKLISTBUTTON", "View Transfer List >>", Nothing, "GridDropdownButton", "Transfer Lists", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasPickListID)
        ' The stocktake menu item mirrors the transfer-list item. It uses HasStocktakeID as its
        ' flag column, so that property must already be assigned when this line runs.
        Dim stocktakeMenuItem As New DropDownButtonMenuItem("GRID_EDITSTOCKTAKEBUTTON", "View Stocktake >>", Nothing, "GridDropdownButton", "Stocktake", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasStocktakeID)
        ' The dropdown column holds the two menu items in list order: transfer list first, then
        ' stocktake. It is pinned right at width 100, uses the "Universal Full Access" security
        ' group, and passes HasDropdown as its last argument.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New System.Collections.Generic.List(Of DropDownButtonMenuItem) From {pickListMenuItem, stocktakeMenuItem}, Nothing, Nothing, Grid_Columns.HasDropdown)

        ' The grid receives the structure's type rather than column instances, so it depends on
        ' the shared properties having been assigned by the lines above. The third argument is the
        ' movement ID field name, and the permission is view-only.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), DAL.Silos.StockLocationMovement_List.Fields.MOVEMENTID, PermissionType.ViewOnly, False, False, False, False, False, False, "Stock Item Movements", False, Nothing, Nothing, Nothing, False, False)

        ' The second argument, "Grid", matches GridTab.Name, naming the tab that the strip starts
        ' on among its single-entry list.
        Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {GridTab}, "Grid")
        ' CType raises an exception at runtime if _cfg is not a
        ' RalnoRo.WinForms.Base.Configuration or a type derived from it. This is the only use
        ' of _cfg in the constructor.
        Tabs.UseCustomKeyHandlers(CType(_cfg, RalnoRo.WinForms.Base.Configuration))

    End Sub

    ''' <summary>
    ''' Holds only Shared properties, so the structure carries no per-instance data and acts as a
    ''' named set of column definitions. Every Fields constructor reassigns all of them, and the
    ''' last instance built determines what any reader of these properties sees.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The COLUMN_ bookkeeping entries are declared first, matching their assignment order in
        ''' the constructor.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Hidden ID and flag columns follow, in the same alphabetical order as their assignments.
        ''' </summary>
        Public Shared Property AddedByUID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property DispatchOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromStockLocationStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' These three flag columns drive the dropdown column and its menu items, so renaming them
        ''' means updating the menu-item and dropdown lines in the constructor.
        ''' </summary>
        Public Shared Property HasDropdown As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasPickListID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasStocktakeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsDeliveryPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsDispatchPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsHandlingUnit As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsStockCage As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ItemStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ItemStockLocationTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' This entry shares its field constant with the grid's third constructor argument.
        ''' </summary>
        Public Shared Property MovementID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property MovementTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PickListID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SalesOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockCageOwnerClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StocktakeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToStockLocationStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Visible columns begin here, each declared in the same sequence as in the constructor,
        ''' separators included.
        ''' </summary>
        Public Shared Property MovementTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ItemStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ItemStockLocationTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The separator entries exist only to hold the separator column objects. Their numeric
        ''' suffixes just keep the property names distinct.
        ''' </summary>
        Public Shared Property PreSeparator135019 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromStockLocationStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromHandlingUnitStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator135018 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToStockLocationStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToHandlingUnitStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator135026 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PickListRef As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StocktakeRef As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property DispatchOrderNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockCageOwnerClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsInternal As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator135047 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AddedByUserInitials As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AddedDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The two pinned-right action columns come last, matching the end of the constructor's
        ''' column block.
        ''' </summary>
        Public Shared Property EditStockLocation_StockCageButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The dropdown column's definition carries the two menu items built in the constructor, so
        ''' it is only complete after those items exist.
        ''' </summary>
        Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure

End Class

End Namespace
