' Builds the controls for a list screen that summarises confirmed foreign assets per originator
' client: header labels, a one-tab strip, a toolbar emailer button and a grid with a row actions
' menu. The constructor first fills the shared properties of Grid_Columns and then gives the Grid
' only that structure's type, so the grid's columns are whatever those shared properties hold at
' that moment. The configuration passed in is kept and used to install custom key handling on the
' tab strip. Nearly every control, column and menu item is placed under the "Foreign Asset
' Handling" security group.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports DalFields = GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetConfirmedSummaryList.Fields
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.RalnoRo
Imports GALROREN.Common.Enums
Imports Telerik.WinControls.UI
Imports System.Drawing

Namespace SalesOrderLine_ForeignAssetConfirmedSummary.List
''' <summary>
''' Implements IFields. Each instance builds its own labels, tab, button and grid, but the columns
''' live in shared properties, so constructing a second instance replaces the columns seen through
''' Grid_Columns for every instance.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Stored by the constructor; in this class its only use is the call to
    ''' Tabs.UseCustomKeyHandlers at the end of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label
    ''' <summary>
    ''' Nullable and preset to 5579 before the constructor body runs; the constructor never changes
    ''' it, but callers can set it to another value or Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5579
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property ForeignAssetOriginatorClientEmailer_AllClientsButton As Button
    Public Property Grid As Grid

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title has a fixed caption, while the subtitle is created empty in yellow at 12
        ' point.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Foreign Assets (Confirmed)"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is built once, when the instance is constructed, from WFSV.CurrentUser: a
        ' DisplayName of "A" and a UserRole of "B" give "A - B". It does not follow later changes
        ' to the current user. AutoSize is off, so the text is aligned top-right inside whatever
        ' bounds the label is given.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}


        ' The name "Grid" is the same string passed as the second argument to the TabStrip below,
        ' so renaming one means renaming the other.
        GridTab = New Tab With {.Name = "Grid", .Caption = "Foreign Assets (Confirmed)"}
        GridTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

        ' The button is set up through a local and then stored in the property; both refer to the
        ' same object, so the security group set through the property applies to this button.
        Dim newToolbarButton = New Button With {.Caption = "Em&ail All Originator Clients", .Name = "ForeignAssetOriginatorClientEmailer_AllClients", .Height = 29}
        newToolbarButton.IsDataAction = True
        ForeignAssetOriginatorClientEmailer_AllClientsButton = newToolbarButton
        ForeignAssetOriginatorClientEmailer_AllClientsButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

        ' These six columns use literal names rather than DalFields constants, are hidden and have
        ' no caption. Only COLUMN_ERRORBUTTON is pinned left and gets 21 as its fourth argument,
        ' where the other five pass Nothing.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Both hidden checkbox columns are also passed to the first two Related Actions menu
        ' items, so they must be assigned before GridDropdownButton is built; if assigned later,
        ' Nothing would be passed.
        Grid_Columns.HasOriginatorEmailNotSent = New GridColumn(DalFields.HASORIGINATOREMAILNOTSENT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasOriginatorEmailSent = New GridColumn(DalFields.HASORIGINATOREMAILSENT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden numeric column named by the same DalFields.ORIGINATORCLIENTID constant that the
        ' Grid constructor receives.
        Grid_Columns.OriginatorClientID = New GridColumn(DalFields.ORIGINATORCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only visible text column: read-only, captioned "Originator", and given 50 in an
        ' argument slot that the numeric columns leave as Nothing.
        Grid_Columns.OriginatorClientName = New GridColumn(DalFields.ORIGINATORCLIENTNAME, ColumnType.Text, "Originator", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The caption is split over two lines with vbNewLine. "n0" is the standard .NET number
        ' format with no decimals and group separators, so 1234 appears as "1,234" under an
        ' English culture. The column also asks for ColumnSummaryType.DataAggregation.
        Grid_Columns.ForeignAssetConfirmedCount = New GridColumn(DalFields.FOREIGNASSETCONFIRMEDCOUNT, ColumnType.Numeric, "Total Foreign" & vbNewLine & "Assets (Confirmed)", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.DataAggregation, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' Read-only separator column placed between the confirmed total and the five status
        ' counts.
        Grid_Columns.PostSeparator124741 = New GridColumn("PostSeparator124741", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' These five counts share one shape: read-only, right-aligned, "n0" formatted, aggregated
        ' and set to 60 in the fourth argument. Only the field constant and the caption differ.
        Grid_Columns.OriginatorEmailNotSentCount = New GridColumn(DalFields.ORIGINATOREMAILNOTSENTCOUNT, ColumnType.Numeric, "Originator Email" & vbNewLine & "Not Sent", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.DataAggregation, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.OriginatorEmailSentCount = New GridColumn(DalFields.ORIGINATOREMAILSENTCOUNT, ColumnType.Numeric, "Originator Email" & vbNewLine & "Sent", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.DataAggregation, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.OriginatorDaysExpiredCount = New GridColumn(DalFields.ORIGINATORDAYSEXPIREDCOUNT, ColumnType.Numeric, "Notification" & vbNewLine & "Expired", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.DataAggregation, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.ApprovedForDispatchCount = New GridColumn(DalFields.APPROVEDFORDISPATCHCOUNT, ColumnType.Numeric, "Dispatch" & vbNewLine & "Approved", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.DataAggregation, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.ApprovedForDestructionCount = New GridColumn(DalFields.APPROVEDFORDESTRUCTIONCOUNT, ColumnType.Numeric, "Destruction" & vbNewLine & "Approved", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.DataAggregation, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' Pinned right, and the only column with Modify permission, under "Universal Full Access".
        ' Each menu item carries its own group: "Foreign Asset Handling" for the first three and
        ' "Clients" for the client details item. The first two items receive the hidden email
        ' checkbox columns as their last argument; the other two receive Nothing. Each item's
        ' fourth argument repeats this column's name.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "Related Actions >>", 118, PinnedColumnPosition.Right, PermissionType.Modify, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
                                                         New List(Of DropDownButtonMenuItem) From {
                                                             New DropDownButtonMenuItem("GRID_FOREIGNASSETORIGINATORCLIENTEMAILERBUTTON", "Email Originator Client", Nothing, "GridDropdownButton", "Foreign Asset Handling", False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasOriginatorEmailNotSent),
                                                             New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_FOREIGNASSETCONFIRMEDDISPATCHBUTTON", "Foreign Assets (Dispatch and Destruction) >>", Nothing, "GridDropdownButton", "Foreign Asset Handling", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasOriginatorEmailSent),
                                                             New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_FOREIGNASSETCONFIRMEDBREAKDOWNBUTTON", "Foreign Assets (Confirmed) Breakdown >>", Nothing, "GridDropdownButton", "Foreign Asset Handling", True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                                             New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Originator Client Details >>", Nothing, "GridDropdownButton", "Clients", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
                                                         }, Nothing, Nothing, Nothing)

        ' The grid gets the Grid_Columns type rather than column objects, so every shared property
        ' above must already be assigned here. The originator client ID constant is passed with
        ' it, and the grid itself is set to Modify under "Foreign Asset Handling".
        Grid = New Grid("Grid", GetType(Grid_Columns), DalFields.ORIGINATORCLIENTID, PermissionType.Modify, False, False, False, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)

        ' A strip holding just the one tab; the string "Grid" matches GridTab.Name.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        ' Needs the configuration held in _cfg, which is why that field is assigned at the top of
        ' the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Holds the columns only as shared GridColumn properties, with no instance data; the Grid is
    ''' given this type. Adding a column means adding a property here and assigning it in the
    ''' constructor before the Grid is created.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' Used by the dropdown menu items as well as by the grid, so removing it affects the
        ''' Related Actions menu.
        ''' </summary>
        Public Shared Property HasOriginatorEmailNotSent As GridColumn
        Public Shared Property HasOriginatorEmailSent As GridColumn
        Public Shared Property OriginatorClientID As GridColumn
        Public Shared Property OriginatorClientName As GridColumn


        Public Shared Property ForeignAssetConfirmedCount As GridColumn

        ''' <summary>
        ''' Its name is a literal string, not a DalFields constant.
        ''' </summary>
        Public Shared Property PostSeparator124741 As GridColumn

        Public Shared Property OriginatorEmailNotSentCount As GridColumn
        Public Shared Property OriginatorEmailSentCount As GridColumn
        Public Shared Property OriginatorDaysExpiredCount As GridColumn
        Public Shared Property ApprovedForDispatchCount As GridColumn
        Public Shared Property ApprovedForDestructionCount As GridColumn

        ''' <summary>
        ''' Assigned last among the columns because its menu items read the two checkbox properties
        ''' above.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn

    End Structure

End Class
End Namespace
