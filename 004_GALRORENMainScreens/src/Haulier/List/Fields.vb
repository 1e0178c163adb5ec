Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Services
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace Haulier.List

''' <summary>
''' Builds every control on the Hauliers list screen. Written after Manufacturer.List's fields,
''' with the columns of the Haulier results.
''' </summary>
Public Class Fields
	Implements IFields

    ''' <summary>
    ''' Kept only so the last step of the constructor can hand it to the tab strip's key handling;
    ''' nothing else in this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "IFields Interface"


#Region "Header Panel"

    ''' <summary>
    ''' The header labels are built once in the constructor: the title gets a fixed caption, while
    ''' the subtitle is given no caption there.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Labels.Label
    Public Property HeaderPanelSubTitleLabel As Labels.Label
    Public Property HeaderPanelUserInfoLabel As Labels.Label

#End Region

#Region "Per Form / Screen Items"

    ''' <summary>
    ''' The constructor never assigns this, so it stays Nothing unless something sets it after the
    ''' Fields object is created.
    ''' </summary>
    Public Property AppScreenID As Integer? 'Required for Base Form Functionality.

    ''' <summary>
    ''' Assigned last in the constructor, from a list that holds GridTab alone.
    ''' </summary>
    Public Property Tabs As TabStrip

    Public Property GridTab As Tab
    ''' <summary>
    ''' Both buttons are 29 high with DefaultTabStop False; only the save button is marked as a data
    ''' action and tied to a security group.
    ''' </summary>
    Public Property GridSaveButton As Buttons.Button
    Public Property GridCancelButton As Buttons.Button
    ''' <summary>
    ''' Built only after every Grid_Columns property is assigned, because it is handed the
    ''' Grid_Columns type rather than the column objects themselves.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#End Region

    ''' <summary>
    ''' Order matters here: the Shared column properties are filled before the Grid that receives
    ''' their type, and the TabStrip exists before UseCustomKeyHandlers is called on it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        'Header Panel
        HeaderPanelTitleLabel = New Labels.Label With {
            .Font = StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Color.White,
            .Caption = "Hauliers"
        }

        HeaderPanelSubTitleLabel = New Labels.Label With {
            .Font = StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Color.Yellow
        }

        ' The caption is joined once, here, so it shows the user as of construction, for example
        ' display name A with role B reads "A - B". AutoSize False keeps the label's own bounds,
        ' so TopRight alignment holds the text against its right edge.
        HeaderPanelUserInfoLabel = New Labels.Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        'Tabs
        GridTab = New Tab With {
            .Name = "Grid",
            .Caption = "Hauliers"
        }
        ' "Data Admin" is a literal repeated on this tab, the save button, most columns and the
        ' Grid, so renaming the group means changing every copy.
        GridTab.ControlPermissions.SecurityGroup = "Data Admin"


        'Buttons
        GridCancelButton = New Buttons.Button With
        {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Unlike the cancel button, this button is given no Name.
        GridSaveButton = New Buttons.Button With
        {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        GridSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

        'Grid
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like COLUMN_ISVALID above, the bookkeeping columns use literal names rather than silo
        ' field constants and are all read-only, unpinned text columns; only COLUMN_ERRORBUTTON
        ' differs from the rest.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only bookkeeping column with 21 in the fourth argument and the only one
        ' pinned left, which under Telerik pinning keeps it in view while the grid scrolls
        ' sideways.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Global. is needed because, inside Namespace Haulier.List, the name Haulier binds to the
        ' enclosing Haulier namespace before any Imports are searched. This key field is also the
        ' Grid's third argument, so the two must name the same field.
        Grid_Columns.HaulierID = New GridColumn(Global.GALROREN.Common.DAL.Silos.Haulier.Fields.HAULIERID, ColumnType.Title, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Editable under Data Admin; this column and HaulierTypeID are the only ones with True in
        ' the tenth argument, and this one alone has 50 in the eleventh.
        Grid_Columns.HaulierName = New GridColumn(Global.GALROREN.Common.DAL.Silos.Haulier.Fields.HAULIERNAME, ColumnType.Text, "Haulier Name", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 50, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Referenced without Global., unlike the Haulier constants. The dropdown is handed the
        ' HaulierType silo's ID and name field constants as its last two non-Nothing arguments.
        Grid_Columns.HaulierTypeID = New GridColumn(Global.GALROREN.Common.DAL.Silos.Haulier.Fields.HAULIERTYPEID, ColumnType.Dropdown, "Haulier Type", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, HaulierType.Fields.HAULIERTYPEID, HaulierType.Fields.HAULIERTYPENAME, Nothing, Nothing, Nothing, Nothing)
        ' This is the only centered column and the only one with True in the eighteenth argument.
        Grid_Columns.IsActive = New GridColumn(Global.GALROREN.Common.DAL.Silos.Haulier.Fields.ISACTIVE, ColumnType.bit, "Active?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Read-only, yet still given the Data Admin group, with 25 in the eleventh argument.
        Grid_Columns.LastUpdatedText = New GridColumn(Global.GALROREN.Common.DAL.Silos.Haulier.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Named by a literal, not a silo field. It is pinned right, opposite the left-pinned error
        ' button, and it is the only column with True in the eighth argument.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The name "Grid" matches GridTab's Name and the TabStrip's second argument.
        Grid = New Grid("Grid", GetType(Grid_Columns), Global.GALROREN.Common.DAL.Silos.Haulier.Fields.HAULIERID, PermissionType.Edit, False, False, False, False, False, False, "Data Admin", True, Nothing, Nothing, Nothing, False, False)

        'Tabs
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")

        ' Runs once Tabs exists, passing on the configuration this Fields was built with.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Holds only Shared properties, so one set of columns serves every Fields instance. Each new
    ''' Fields replaces them, which re-points any Hauliers screen built earlier as well.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property HaulierID As GridColumn
        Public Shared Property HaulierName As GridColumn
        Public Shared Property HaulierTypeID As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

End Class

End Namespace
