' Builds the whole layout for the title list screen in one constructor: header labels, a single
' "Grid" tab with Save and Cancel buttons, and a grid whose columns live in the shared properties
' of Grid_Columns. The order matters: every Grid_Columns property is assigned before the Grid is
' created, and the Grid is handed only GetType(Grid_Columns), so it sees whatever those shared
' properties hold. Because those properties are Shared, each new Fields instance overwrites the
' columns for every other instance. The tab, the save button, the TitleName column and the grid
' are all tied to the "Data Admin" security group.
Namespace Title.List

  Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Private Variables"

    ''' <summary>
    ''' Read-only and only used once, when the tab strip's custom key handlers are wired at the end
    ''' of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructor/Load"

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
        .ForeColor = Color.White,
        .Caption = "Titles"}
      ' No caption is set here, unlike the title label, so its text stays empty until something
      ' outside this class assigns it.
      HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
        .ForeColor = Color.Yellow}
      ' The caption is built once at construction as "DisplayName - UserRole" from the current
      ' user, so it does not follow a later change of user. AutoSize is off with top-right
      ' alignment, so the text hugs the right edge of whatever size the label is given.
      HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
        .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F),
        .ForeColor = Color.White,
        .TextAlignment = ContentAlignment.TopRight}
      GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {
        .Name = "Grid",
        .Caption = "Titles"}
      ' The same "Data Admin" literal is repeated on the save button, the TitleName column and the
      ' grid, so renaming the group means changing all four strings.
      GridTab.ControlPermissions.SecurityGroup = "Data Admin"
      GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
        .Name = "CancelButton",
        .Caption = "&Cancel",
        .Height = 29,
        .DefaultTabStop = False}
      ' Unlike the cancel button, this button is given no Name and is flagged IsDataAction.
      GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False}
      GridSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

      ' The six COLUMN_ state columns use literal names rather than data-layer field constants.
      ' All are Text columns open to Everyone and share one argument list, apart from the error
      ' button column.
      Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This is the only state column that passes 21 and is pinned to the left. The other five
      ' pass Nothing there and are unpinned.
      Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Everyone,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Uses the data-layer TITLEID constant as its name, the same constant later passed to the
      ' Grid constructor. It is the only Int column.
      Grid_Columns.TitleID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Title.Fields.TITLEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Everyone,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The only column with a header text and a security-group permission. It also passes True
      ' and 15 where the state columns pass False and Nothing.
      Grid_Columns.TitleName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Title.Fields.TITLENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Title Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.SecurityGroup,
        False, False, False, True, 15, Nothing, Nothing, "Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Must stay after every Grid_Columns assignment, because the grid receives the type rather
      ' than the column objects.
      Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.Title.Fields.TITLEID, RalnoRo.WinForms.Security.PermissionType.SecurityGroup,
        False, False, False, False, False, False, "Data Admin", True, Nothing, Nothing, Nothing, False, False)

      ' The strip holds only GridTab, and the "Grid" argument matches GridTab.Name.
      Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {GridTab}, "Grid")
      ' Must run after Tabs is assigned, or the call would hit Nothing.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub


#End Region

#Region "Tab Property"

    ''' <summary>
    ''' A Structure holding only Shared properties, so it is never instantiated here. Its column
    ''' values persist across screens until the next Fields constructor replaces them.
    ''' </summary>
    Friend Structure Grid_Columns
      Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

      Public Shared Property TitleID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property TitleName As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure

#End Region

#Region "Properties"

    ''' <summary>
    ''' Nullable, with its default applied before the constructor body runs.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4057
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

#Region "Tab Property"

    Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

#End Region

#End Region

  End Class

End Namespace
