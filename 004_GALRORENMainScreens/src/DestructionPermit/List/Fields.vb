' Builds the controls for the destruction permit list screen: header labels, one tab, one grid and
' the grid's column definitions. The constructor creates them in a fixed order: labels, tab,
' columns, grid, then tab strip. The column definitions sit in shared properties of a nested
' structure, and the grid is given that structure's type rather than the column objects. Because
' those properties are shared, each new instance replaces the columns seen by every instance.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Main.Settings
Imports WFS = RalnoRo.WinForms

Namespace DestructionPermit.List
Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Kept from the constructor so the tab strip's key handlers can be wired at its end.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Property HeaderPanelTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label


    Public Property AppScreenID As Integer? = 5426


    Public Property Tabs As Layout.Tabs.TabStrip
    Public Property GridTab As Layout.Tabs.Tab


    Public Property Grid As Controls.Grids.Grid
    ''' <summary>
    ''' There is one set of shared columns for the whole application. The first six COLUMN_ entries
    ''' hold per-row state and error details, and the rest map to permit data fields.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn


        Public Shared Property DestructionPermitID As Controls.Grids.GridColumn
        Public Shared Property PermitNo As Controls.Grids.GridColumn
        Public Shared Property FromDate As Controls.Grids.GridColumn
        Public Shared Property ToDate As Controls.Grids.GridColumn
        Public Shared Property IsWEEE As Controls.Grids.GridColumn

    End Structure


    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Destruction Permits"}
        ' No caption is set here, so the subtitle stays blank until other code fills it.
        HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The user's name and role are read once, at construction. AutoSize is off so the text can
        ' right-align within the label's set width.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

        GridTab = New Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Destruction Permits"}
        ' This security group string matches the one given to the data columns and the grid, so
        ' all of them fall under one permission group.
        GridTab.ControlPermissions.SecurityGroup = "Destruction Permits"

        ' All six state columns are text with full permission. Only the error button gets a width
        ' of 21 and is pinned left, so it stays visible while the grid scrolls.
        Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, , , , WFS.Security.PermissionType.Full)
        Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, , , , WFS.Security.PermissionType.Full)
        Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, , , , WFS.Security.PermissionType.Full)
        Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, , , , WFS.Security.PermissionType.Full)
        Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, WFS.Security.PermissionType.Full)
        Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, , , , WFS.Security.PermissionType.Full)

        ' Column names come from the data layer's field constants, so grid columns line up with
        ' the permit record's fields.
        Grid_Columns.DestructionPermitID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DestructionPermit.Fields.DESTRUCTIONPERMITID, Controls.Grids.ColumnType.ID, , , , WFS.Security.PermissionType.Full)
        Grid_Columns.PermitNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DestructionPermit.Fields.PERMITNO, Controls.Grids.ColumnType.Text, "Permit No", , , , , , , , 25, , , "Destruction Permits")
        ' The date columns use the text type and are displayed as a two-digit day, abbreviated
        ' month and four-digit year.
        Grid_Columns.FromDate = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DestructionPermit.Fields.FROMDATE, Controls.Grids.ColumnType.Text, "From Date", 90, , , , , , , , , , "Destruction Permits", , , , , System.Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
        Grid_Columns.ToDate = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DestructionPermit.Fields.TODATE, Controls.Grids.ColumnType.Text, "To Date", 90, , , , , , , , , , "Destruction Permits", , , , , System.Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
        Grid_Columns.IsWEEE = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DestructionPermit.Fields.ISWEEE, Controls.Grids.ColumnType.CheckBox, "WEEE?", 60, , , , , , , , , , "Destruction Permits", , , , , System.Drawing.ContentAlignment.MiddleCenter)

        ' This call must come after the shared columns are assigned, since the grid only receives
        ' their type. Rows are keyed by the permit ID field, and the grid as a whole is read-only.
        Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.DestructionPermit.Fields.DESTRUCTIONPERMITID, WFS.Security.PermissionType.Read, , , , , , , "Destruction Permits")

        ' The "Grid" argument matches GridTab's Name.
        Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({GridTab}), "Grid")
        ' Relies on _cfg, which is assigned at the start of the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub


End Class
End Namespace
