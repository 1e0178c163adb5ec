' Creates every control the stocktake list screen is built from, all in one constructor: header
' labels, filter-panel buttons and captions, the filter inputs with their paired labels, an add
' button, a grid tab, the grid's columns, the grid and a tab strip. The grid columns live in
' shared properties of a nested structure rather than on the instance. They are all assigned
' before the Grid is constructed with that structure's type and StocktakeID as its key field. The
' tab strip is built last, wrapping the grid tab, and then gets key handling from the
' configuration passed to the constructor.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Groups
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panel
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.External
Imports GALROREN.Common


Namespace Stocktake.List


    ''' <summary>
    ''' Holds no logic beyond construction: every public property is populated by New, so a caller
    ''' reading them afterwards gets ready-made controls and can lay them out or wire events as it
    ''' needs.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept from the constructor argument; the only use here is the final UseCustomKeyHandlers
        ''' call on the tab strip.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The title has a fixed caption, while the subtitle is created with font and colour but no
        ''' caption, so its text must be set after construction if it is to show anything.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label

        ''' <summary>
        ''' Clear and Filter both use the 29-pixel button height shared by the other action buttons
        ''' in this class.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button

        ''' <summary>
        ''' Two labels with the same "Filters" caption: the collapsed one is drawn with vertical
        ''' text, matching a narrow collapsed panel, and the "&lt;&lt;" and "&gt;&gt;" buttons pair
        ''' with the two states.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

        ''' <summary>
        ''' Starts with an empty caption and a bold 8-point font, so it takes no visible text until
        ''' something writes a message into it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Nullable, so it can be cleared to Nothing; until changed it keeps the value given in its
        ''' initializer.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5717

        ''' <summary>
        ''' Populated at the end of the constructor with a single tab, GridTab.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property AddStocktakeButton As Button

        ''' <summary>
        ''' Each filter input has a matching _Label property; every input gets IsFilter = True and a
        ''' height of 23, and every label gets IsFilterLabel = True with white text.
        ''' </summary>
        Public Property StocktakeRefFilterTextBox As NonMaskedTextBox
        Public Property StocktakeRefFilterTextBox_Label As Label
        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label
        Public Property StocktakeTypeIDFilterComboBox As ComboBox
        Public Property StocktakeTypeIDFilterComboBox_Label As Label
        Public Property ConsignmentClientIDFilterComboBox As ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Label
        Public Property StocktakeStatusIDFilterComboBox As ComboBox
        Public Property StocktakeStatusIDFilterComboBox_Label As Label
        Public Property DateFromFilterDatePicker As DatePicker
        Public Property DateFromFilterDatePicker_Label As Label
        Public Property DateToFilterDatePicker As DatePicker
        Public Property DateToFilterDatePicker_Label As Label

        ''' <summary>
        ''' Only shared properties are declared, so the columns belong to the type, not to a Fields
        ''' instance: constructing a second Fields replaces the columns the first one set. The
        ''' structure itself is never instantiated here; its type is what gets handed to the Grid.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Housekeeping columns named by literal strings rather than data-layer field names;
            ''' they carry no caption and use the HiddenText type.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Data columns whose names come from DAL.Silos.Stocktake_List.Fields, so a grid column
            ''' lines up with a list field of the same name.
            ''' </summary>
            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property StocktakeID As GridColumn
            Public Shared Property StocktakeStatusID As GridColumn
            Public Shared Property StocktakeTypeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property StocktakeRef As GridColumn
            Public Shared Property StocktakeDate As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property StocktakeTypeName As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property StocktakeStatusName As GridColumn
            Public Shared Property EditStocktakeButton As GridColumn
        End Structure
        Public Property [Grid] As Grid
        ''' <summary>
        ''' Order matters at two points: all Grid_Columns entries are assigned before the Grid is
        ''' created from that type, and GridTab exists before the TabStrip that lists it.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            [_cfg] = configuration
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .Caption = "Stocktakes"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = System.Drawing.Color.Yellow}
            ' The caption is built once from the current user when the object is constructed; with
            ' VB's & operator a Nothing part becomes an empty string instead of raising an error.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White}
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' Under the usual WinForms convention the & marks the next letter as the Alt access
            ' key, giving F for Filter and L for Clear.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' The three-argument FromArgb overload treats the values as red, green and blue with
            ' full opacity, giving a pale yellow.
            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}
            ' Only the display labels of the filter panel get the Optional design permission; the
            ' four panel buttons are left at whatever default the Button control has.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional

            ' The Name "Grid" is the same string later given to the TabStrip as its second
            ' argument.
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Stocktakes"}
            GridTab.ControlPermissions.SecurityGroup = "Stocktake"

            ' Uses its own security group, "Stocktake Add", separate from the "Stocktake" group on
            ' the tab and grid, so adding can be granted apart from viewing.
            AddStocktakeButton = New Button() With {.Caption = "&Add Stocktake", .Name = "AddStocktake", .Height = 29, .IsDataAction = True}
            AddStocktakeButton.ControlPermissions.SecurityGroup = "Stocktake Add"

            ' Each filter control's Name repeats its property name, and both control and label are
            ' marked Optional for design permissions.
            StocktakeRefFilterTextBox = New NonMaskedTextBox() With {.Name = "StocktakeRefFilterTextBox", .IsFilter = True, .Height = 23}
            StocktakeRefFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            StocktakeRefFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Stocktake Ref:"}
            StocktakeRefFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            LocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Location:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            StocktakeTypeIDFilterComboBox = New ComboBox() With {.Name = "StocktakeTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            StocktakeTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            StocktakeTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Stocktake Type:"}
            StocktakeTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            ConsignmentClientIDFilterComboBox = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Consignment Client:"}
            ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            StocktakeStatusIDFilterComboBox = New ComboBox() With {.Name = "StocktakeStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            StocktakeStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            StocktakeStatusIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Status:"}
            StocktakeStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            ' Entry uses day-first format; the limits are given as strings, and since day and
            ' month are both 01, either reading order yields 1 January of those years.
            DateFromFilterDatePicker = New DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            DateFromFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Stocktake Date From:"}
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            ' Same format and limits as the From picker, so the two bound a range over the same
            ' span.
            DateToFilterDatePicker = New DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional
            DateToFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Stocktake Date To:"}
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Optional

            ' All four flag columns share the same shape: hidden text, no caption, no width,
            ' unpinned, ReadWrite.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.HiddenText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.HiddenText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.HiddenText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.HiddenText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            ' The only housekeeping column given a width (21) and pinned to the left.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.HiddenText, Nothing, 21, PinnedColumnPosition.Left, PermissionType.ReadWrite)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.HiddenText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)

            Grid_Columns.ConsignmentClientID = New GridColumn(DAL.Silos.Stocktake_List.Fields.ConsignmentClientID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            Grid_Columns.LocationID = New GridColumn(DAL.Silos.Stocktake_List.Fields.LocationID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            ' Uses the longer overload to set left alignment; this field is also the key column
            ' passed to the Grid constructor below.
            Grid_Columns.StocktakeID = New GridColumn(DAL.Silos.Stocktake_List.Fields.StocktakeID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType._Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft)
            Grid_Columns.StocktakeStatusID = New GridColumn(DAL.Silos.Stocktake_List.Fields.StocktakeStatusID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            Grid_Columns.StocktakeTypeID = New GridColumn(DAL.Silos.Stocktake_List.Fields.StocktakeTypeID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            Grid_Columns.TrafficLightID = New GridColumn(DAL.Silos.Stocktake_List.Fields.TrafficLightID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite)
            ' The columns from here to StocktakeStatusName carry captions and are Readonly, unlike
            ' the ReadWrite ID and flag columns above them.
            Grid_Columns.StocktakeRef = New GridColumn(DAL.Silos.Stocktake_List.Fields.StocktakeRef, ColumnType.HiddenText, "Stocktake Ref", Nothing, PinnedColumnPosition.None, PermissionType.Readonly, False, False, False, False, 5, Nothing, Nothing, "Stocktake")
            ' Fixed at 90 wide and centred; both format strings are "dd MMM yyyy", a two-digit
            ' day, abbreviated month name and four-digit year.
            Grid_Columns.StocktakeDate = New GridColumn(DAL.Silos.Stocktake_List.Fields.StocktakeDate, ColumnType.HiddenText, "Stocktake Date", 90, PinnedColumnPosition.None, PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType._Nothing, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy")
            Grid_Columns.LocationName = New GridColumn(DAL.Silos.Stocktake_List.Fields.LocationName, ColumnType.HiddenText, "Location", Nothing, PinnedColumnPosition.None, PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stocktake", ColumnSummaryType._Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft)
            Grid_Columns.StocktakeTypeName = New GridColumn(DAL.Silos.Stocktake_List.Fields.StocktakeTypeName, ColumnType.HiddenText, "Stocktake Type", Nothing, PinnedColumnPosition.None, PermissionType.Readonly, False, False, False, False, 35, Nothing, Nothing, "Stocktake", ColumnSummaryType._Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft)
            ' Uses the shorter overload, so unlike Location and Status it sets no alignment.
            Grid_Columns.ConsignmentClientName = New GridColumn(DAL.Silos.Stocktake_List.Fields.ConsignmentClientName, ColumnType.HiddenText, "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stocktake")
            Grid_Columns.StocktakeStatusName = New GridColumn(DAL.Silos.Stocktake_List.Fields.StocktakeStatusName, ColumnType.HiddenText, "Status", Nothing, PinnedColumnPosition.None, PermissionType.Readonly, False, False, False, False, 25, Nothing, Nothing, "Stocktake", ColumnSummaryType._Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft)
            ' Named by a literal instead of a data-layer field, given no column type, a ">>"
            ' caption, 29 wide and pinned to the right edge, with Optional permission rather than
            ' Readonly.
            Grid_Columns.EditStocktakeButton = New GridColumn("GRID_EDITSTOCKTAKEBUTTON", Nothing, ">>", 29, PinnedColumnPosition.Right, PermissionType.Optional, True, False, False, False, Nothing, Nothing, Nothing, "Stocktake")

            ' Built after every shared column above is set; StocktakeID is passed as the key
            ' field, and the "Stocktake" string matches the group name used on the columns and on
            ' GridTab.
            [Grid] = New Grid("Grid", GetType(Fields.Grid_Columns), DAL.Silos.Stocktake_List.Fields.StocktakeID, PermissionType.Optional, False, False, True, False, False, False, "Stocktake", False, Nothing, Nothing, Nothing, False, False)

            ' "Grid" here matches GridTab.Name; the custom key handlers are attached only after
            ' the strip holds its tab.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
