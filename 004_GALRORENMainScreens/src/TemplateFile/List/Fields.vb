' Builds the controls for a template-file list screen: a header with title, subtitle and user
' labels, an add button, and a grid on a single tab. The constructor first creates the labels, tab
' and button, then assigns every column to the shared properties of Grid_Columns, and only then
' builds the Grid from that structure's type, keyed on the template file ID. The TabStrip is
' created last so it can wrap the finished GridTab. Permissions come from security group names:
' most controls use "Template Files", while adding and editing use "System".
Option Strict On
Option Explicit On

Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security

Namespace TemplateFile.List

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers once the tab strip
        ''' exists.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            'Fields
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Template Files"}
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is read once here, so a later change to the current user does not update
            ' it. A display name "A" and role "B" give "A - B".
            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid",
                                                                           .Caption = "Template Files"}
            ' Grants or withholds the grid tab through the "Template Files" group, the same group
            ' the grid and its visible columns name.
            GridTab.ControlPermissions.SecurityGroup = "Template Files"

            'Buttons
            AddTemplateFileButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add Template File", .Name = "AddTemplateFile", .Height = 29, .IsDataAction = True}
            ' Unlike the list itself, adding a template needs the "System" group, which the edit
            ' column at the end of the grid also uses.
            AddTemplateFileButton.ControlPermissions.SecurityGroup = "System"

            'Grid
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, , , , , , , , , , , , , ColumnSummaryType.None)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, , , , , , , , , , , , , ColumnSummaryType.None)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, , , , , , , , , , , , , ColumnSummaryType.None)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, , , , , , , , , , , , , ColumnSummaryType.None)
            ' The error button column is pinned left, while the action buttons below are pinned
            ' right.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, , , , , , , , , , , , , ColumnSummaryType.None)
            ' The two ID columns get only a name and type, with no caption, permission or security
            ' group.
            Grid_Columns.FileRefID = New GridColumn(GALROREN.Common.DAL.Silos.TemplateFile.Fields.FILEREFID, ColumnType.LongInteger)
            Grid_Columns.TemplateFileID = New GridColumn(GALROREN.Common.DAL.Silos.TemplateFile.Fields.TEMPLATEFILEID, ColumnType.LongInteger)
            Grid_Columns.TemplateName = New GridColumn(GALROREN.Common.DAL.Silos.TemplateFile.Fields.TEMPLATENAME, ColumnType.String, "Template", , , PermissionType.NoEdit, , , , , 50, , , "Template Files")
            Grid_Columns.TemplateDesc = New GridColumn(GALROREN.Common.DAL.Silos.TemplateFile.Fields.TEMPLATEDESC, ColumnType.String, "Description", , , PermissionType.NoEdit, , , , , 200, , , "Template Files")
            Grid_Columns.FileRefFullName = New GridColumn(GALROREN.Common.DAL.Silos.TemplateFile.Fields.FILEREFFULLNAME, ColumnType.String, "File Name", , , PermissionType.NoEdit, , , , , 1035, , , "Template Files")
            Grid_Columns.AddedText = New GridColumn(GALROREN.Common.DAL.Silos.TemplateFile.Fields.ADDEDTEXT, ColumnType.String, "Added By", , , PermissionType.NoEdit, , , , , 25, , , "Template Files")
            Grid_Columns.LastUpdatedText = New GridColumn(GALROREN.Common.DAL.Silos.TemplateFile.Fields.LASTUPDATEDTEXT, ColumnType.String, "Last Updated By", , , PermissionType.NoEdit, , , , , 25, , , "Template Files")
            ' The three button columns are pinned right with read-only permission, so they remain
            ' clickable actions rather than editable data.
            Grid_Columns.DownloadFileButton = New GridColumn("GRID_DOWNLOADFILEBUTTON", ColumnType.Button, "Download File", 101, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.[ReadOnly], , , , , , , , "Template Files")
            Grid_Columns.ViewFileButton = New GridColumn("GRID_VIEWFILEBUTTON", ColumnType.Button, "View File", 75, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.[ReadOnly], , , , , , , , "Template Files")
            ' The ">>" edit column uses the "System" group, matching AddTemplateFileButton, so
            ' users without it lose both add and edit.
            Grid_Columns.EditTemplateFileButton = New GridColumn("GRID_EDITTEMPLATEFILEBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.[ReadOnly], True, , , , , , , "System")


            ' Must come after all Grid_Columns assignments, because the grid receives only the
            ' structure's type, not the column objects. Rows are keyed on TEMPLATEFILEID.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.TemplateFile.Fields.TEMPLATEFILEID, , , , , , , , "Template Files")

            ' "Grid" matches GridTab.Name, which makes the only tab the selected one.
            Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
        ''' <summary>
        ''' The properties are Shared, so each new Fields instance replaces the columns seen by
        ''' every other instance and by any grid built from this type.
        ''' </summary>
        <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend Structure Grid_Columns
            'Not exposed Silo property so must be defined.
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property FileRefID As GridColumn
            Public Shared Property TemplateFileID As GridColumn
            Public Shared Property TemplateName As GridColumn
            Public Shared Property TemplateDesc As GridColumn
            Public Shared Property FileRefFullName As GridColumn
            Public Shared Property AddedText As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            Public Shared Property DownloadFileButton As GridColumn
            Public Shared Property ViewFileButton As GridColumn
            Public Shared Property EditTemplateFileButton As GridColumn
        End Structure
        Public WithEvents GridTab As Tab
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label 'Name used by code so not prefixed.
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label 'Name used by code so not prefixed.
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label 'Name used by code so not prefixed.
        ''' <summary>
        ''' Starts at 5364 for every instance. Nothing in this class changes it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5364
        'Tabs
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        'Buttons
        Public WithEvents AddTemplateFileButton As RalnoRo.WinForms.Controls.Buttons.Button
        'Grid
        Public WithEvents Grid As RalnoRo.WinForms.Controls.Grids.Grid
    End Class
End Namespace
