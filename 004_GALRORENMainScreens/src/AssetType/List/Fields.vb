' Defines the controls for an asset-type list screen: header labels, one grid tab, save and cancel
' buttons, the grid's column definitions and the grid itself. The constructor builds all of them
' in a fixed order: labels, tab, buttons, then every column on Grid_Columns, then the column rule
' links, and finally the Grid and the TabStrip. The columns are stored in shared properties, so
' they are set before the Grid constructor is handed the Grid_Columns type. Because that state is
' shared, building another Fields instance replaces the column objects for every holder of the
' structure.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports GALROREN.Common

Namespace AssetType.List
    ''' <summary>
    ''' Exposes each control as a public property, and all of them are filled in the constructor.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Kept only so the constructor's last step can pass it to Tabs.UseCustomKeyHandlers; no
        ''' other shown member reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Order matters here: IsNotSystem must exist before the RuleColumn links, and the columns
        ''' before the Grid is created.
        ''' </summary>
        Sub New(configuration As Configuration)
            _cfg = configuration
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Asset Types"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is concatenated once, at construction, from the current user's display
            ' name and role, so a later change of user is not reflected in it.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Asset Types"}
            ' Access to the only tab is tied to the "Data Admin" security group, the same group
            ' used by the save button, the editable columns and the grid.
            GridTab.ControlPermissions.SecurityGroup = "Data Admin"
            Dim cancelButton As New Button() With {.Name = "CancelButton", .Caption = "&Cancel"}
            ' Height and DefaultTabStop are set through the BaseControl view of the button; both
            ' buttons get the same height of 29 and are left out of the default tab order.
            DirectCast(cancelButton, BaseControl).Height = 29
            DirectCast(cancelButton, BaseControl).DefaultTabStop = False
            GridCancelButton = cancelButton
            ' Unlike the cancel button, this one is flagged as a data action, gets no Name, and
            ' alone receives a security group below.
            Dim saveButton As New Button() With {.IsDataAction = True, .Caption = "&Save"}
            DirectCast(saveButton, BaseControl).Height = 29
            DirectCast(saveButton, BaseControl).DefaultTabStop = False
            GridSaveButton = saveButton
            DirectCast(GridSaveButton, BaseControl).ControlPermissions.SecurityGroup = "Data Admin"
            ' The six COLUMN_* bookkeeping columns share the same arguments apart from their
            ' names: hidden text columns with no caption, unpinned, and left-aligned.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error button column differs from the other bookkeeping columns by a width of 21
            ' and being pinned to the left.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden numeric column whose field name is also passed to the Grid constructor below
            ' as its key field.
            Grid_Columns.AssetTypeID = New GridColumn(DAL.Silos.AssetType.Fields.ASSETTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden checkbox that the name and reference columns point to as their RuleColumn.
            Grid_Columns.IsNotSystem = New GridColumn(DAL.Silos.AssetType.Fields.ISNOTSYSTEM, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The three editable text columns differ only in field, caption and the numeric
            ' argument (25, 2 and 10 respectively).
            Grid_Columns.AssetTypeName = New GridColumn(DAL.Silos.AssetType.Fields.ASSETTYPENAME, ColumnType.TextBox, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 25, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header into two lines, as in the other multi-line captions.
            Grid_Columns.AssetTypeRef = New GridColumn(DAL.Silos.AssetType.Fields.ASSETTYPEREF, ColumnType.TextBox, "Asset" & vbCrLf & "Type Ref", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 2, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EWCCode = New GridColumn(DAL.Silos.AssetType.Fields.EWCCODE, ColumnType.TextBox, "EWC Code", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 10, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The four checkbox flags are editable, 60 wide and centred, with the same "Data
            ' Admin" group.
            Grid_Columns.HasModuleSerialNo = New GridColumn(DAL.Silos.AssetType.Fields.HASMODULESERIALNO, ColumnType.CheckBox, "Module" & vbCrLf & "Serial No?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasSIM = New GridColumn(DAL.Silos.AssetType.Fields.HASSIM, ColumnType.CheckBox, "SIM?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasSmartMeterGroup = New GridColumn(DAL.Silos.AssetType.Fields.HASSMARTMETERGROUP, ColumnType.CheckBox, "Smart Meter Group?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsCheckInPhotoReq = New GridColumn(DAL.Silos.AssetType.Fields.ISCHECKINPHOTOREQ, ColumnType.CheckBox, "Check In Photo" & vbCrLf & "Applicable?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The audit columns use View permission, so unlike the other visible columns they are
            ' shown but not editable.
            Grid_Columns.AddedText = New GridColumn(DAL.Silos.AssetType.Fields.ADDEDTEXT, ColumnType.TextBox, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LastUpdatedText = New GridColumn(DAL.Silos.AssetType.Fields.LASTUPDATEDTEXT, ColumnType.TextBox, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Not bound to a DAL field; a button column captioned "X", 22 wide, pinned to the
            ' right, and the only column with its eighth argument set to True.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Links both identifying columns to the hidden IsNotSystem flag; this works only
            ' because IsNotSystem was assigned above.
            Grid_Columns.AssetTypeName.RuleColumn = Grid_Columns.IsNotSystem
            Grid_Columns.AssetTypeRef.RuleColumn = Grid_Columns.IsNotSystem
            ' Receives the Grid_Columns type after all its shared properties are set, with
            ' AssetTypeID as the key field and "Data Admin" as the security group.
            Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.AssetType.Fields.ASSETTYPEID, PermissionType.Edit, False, False, False, False, False, False, "Data Admin", False, Nothing, Nothing, Nothing, False, False)
            ' The strip holds just GridTab, and "Grid" matches that tab's Name.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' Last step, using the configuration kept in _cfg.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#Region " Labels "

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

#End Region

#Region " Screen Info "
        ''' <summary>
        ''' Initialised at its declaration, so it already holds this value when the constructor body
        ''' runs.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4594
#End Region

#Region " Tabs "
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
#End Region

#Region " Buttons "
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button
#End Region

#Region " Grids "
        Public Property Grid As Grid

        ''' <summary>
        ''' Holds only Shared properties and is never instantiated in the shown code; it serves as a
        ''' single shared registry of columns, whose type is handed to the Grid.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Unlike the bookkeeping columns above, these fields are named from
            ''' DAL.Silos.AssetType.Fields.
            ''' </summary>
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property IsNotSystem As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetTypeRef As GridColumn
            Public Shared Property EWCCode As GridColumn
            Public Shared Property HasModuleSerialNo As GridColumn
            Public Shared Property HasSIM As GridColumn
            Public Shared Property HasSmartMeterGroup As GridColumn
            Public Shared Property IsCheckInPhotoReq As GridColumn
            Public Shared Property AddedText As GridColumn
            Public Shared Property LastUpdatedText As GridColumn

            ''' <summary>
            ''' Assigned last among the columns, after every data column.
            ''' </summary>
            Public Shared Property DeleteButton As GridColumn
        End Structure
#End Region

    End Class
End Namespace
