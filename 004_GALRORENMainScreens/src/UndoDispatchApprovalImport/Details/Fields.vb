' Builds the control descriptions for an undo-dispatch-approval import screen and exposes them
' through IFields. These are header labels, a valid-rows tab and an invalid-rows tab, four action
' buttons, two grids and a tab strip. Each grid's columns are first stored in shared properties of
' a nested structure. The grid is then created from that structure's type, with
' UndoDispatchApprovalImportID as its key field. The tab strip is built last from the two tabs and
' given the configuration captured at construction. Access to the tabs, buttons, grids and
' editable columns is tied to named security groups.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common

Namespace UndoDispatchApprovalImport.Details
   ''' <summary>
   ''' Has no behaviour beyond its constructor; callers read the public properties, and the five
   ''' order and import properties stay Nothing because nothing in this class assigns them.
   ''' </summary>
   Public Class Fields
      Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Fields"

      ''' <summary>
      ''' Kept only so the tab strip can receive the same configuration in the constructor's last
      ''' step; it is assigned first so it is ready by then.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

#Region "Accessors"


#Region "Settings"

      ''' <summary>
      ''' The three header labels differ in font size and colour; the subtitle gets no caption here,
      ''' so its text has to be supplied elsewhere.
      ''' </summary>
      Public Property HeaderPanelTitleLabel As Label
      Public Property HeaderPanelSubTitleLabel As Label
      Public Property HeaderPanelUserInfoLabel As Label
      ''' <summary>
      ''' Starts at a fixed screen identifier; because it is nullable, a caller can clear it to
      ''' Nothing.
      ''' </summary>
      Public Property AppScreenID As Integer? = 6052
      Public Property Tabs As TabStrip

      Public Property UndoDispatchApproval_ValidImportTab As Tab
      Public Property UndoDispatchApproval_InvalidImportTab As Tab

      ''' <summary>
      ''' All four buttons are 29 high, and their Name values drop the "Button" suffix used by the
      ''' property names.
      ''' </summary>
      Public Property CommitImportButton As Button
      Public Property CancelImportButton As Button
      Public Property DiscardInvalidRowsButton As Button

      Public Property ExportUndoDispatchApprovalImportButton As Button

      ''' <summary>
      ''' These start as Nothing, so "not yet known" stays distinct from 0, an empty string or
      ''' False; the three Boolean flags are three-state for the same reason.
      ''' </summary>
      Public Property DispatchOrderFullName As String = Nothing
      Public Property DispatchOrderID As Integer? = Nothing
      Public Property HasNoUndoDispatchApprovalImport As Boolean? = Nothing
      Public Property HasUndoDispatchApprovalImport_InvalidImport As Boolean? = Nothing
      Public Property HasUndoDispatchApprovalImport_ValidImport As Boolean? = Nothing

      ''' <summary>
      ''' Each grid pairs with the tab of the same prefix; the valid grid has no error-message,
      ''' separator or error-details columns.
      ''' </summary>
      Public Property UndoDispatchApproval_ValidImportGrid As Grid
      Public Property UndoDispatchApproval_InvalidImportGrid As Grid

#End Region

#End Region

#End Region

#Region "Methods"

      ''' <summary>
      ''' Runs in a fixed order: configuration, labels, tabs, buttons, valid-grid columns then that
      ''' grid, invalid-grid columns then that grid, and finally the tab strip. Each grid is created
      ''' only after all of its shared column properties are assigned, and the tab strip only after
      ''' both tabs exist.
      ''' </summary>
      Public Sub New(configuration As Configuration)

         _cfg = configuration

#Region "Settings"

         HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Undo Dispatch Approval Import"}
         HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
         ' The caption joins the current user's display name and role with " - ", so display name
         ' X and role Y give "X - Y". AutoSize is off, so the label keeps its set width and the
         ' text sits at the top right.
         HeaderPanelUserInfoLabel = New Label With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}


         ' The Name given here, "UndoDispatchApproval_ValidImport", is the same string passed as
         ' the second TabStrip argument below, so the two must change together.
         UndoDispatchApproval_ValidImportTab = New Tab With {.Name = "UndoDispatchApproval_ValidImport", .Caption = "Valid Rows"}
         ' Both tabs use the same security group as the discard and export buttons, both grids and
         ' their visible columns.
         UndoDispatchApproval_ValidImportTab.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"
         UndoDispatchApproval_InvalidImportTab = New Tab With {.Name = "UndoDispatchApproval_InvalidImport", .Caption = "Invalid Rows"}
         UndoDispatchApproval_InvalidImportTab.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"

         ' Commit, cancel and discard are marked IsDataAction True, while export is False. In each
         ' caption the & marks the next letter as the keyboard access key (F, L, D and X), as in
         ' WinForms.
         CommitImportButton = New Button With {.Caption = "Con&firm Import", .Name = "CommitImport", .Height = 29, .IsDataAction = True}
         ' Commit and cancel use the "Dispatch Order Detail" group rather than the import-undo
         ' group used elsewhere, so permission to confirm or cancel follows that group.
         CommitImportButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"
         CancelImportButton = New Button With {.Caption = "Cance&l Import", .Name = "CancelImport", .Height = 29, .IsDataAction = True}
         CancelImportButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"
         DiscardInvalidRowsButton = New Button With {.Caption = "&Discard Invalid Row(s)", .Name = "DiscardInvalidRows", .Height = 29, .IsDataAction = True}
         DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"

         ' This is the only button not flagged as a data action; its caption names invalid rows,
         ' but nothing here links it to either grid.
         ExportUndoDispatchApprovalImportButton = New Button With {.Caption = "E&xport Invalid Row(s) to Excel", .Name = "ExportUndoDispatchApprovalImport", .Height = 29, .IsDataAction = False}
         ExportUndoDispatchApprovalImportButton.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"

         'Grid 1
         '-------
         UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The six COLUMN_* columns are Hidden text columns with no caption and identical settings
         ' in both grids. Of these six, only COLUMN_ERRORBUTTON has a width, 21, and it is pinned
         ' left.
         UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' DispatchOrderID and the key UndoDispatchApprovalImportID are integer columns named from
         ' data-layer field constants and kept Hidden, so they exist in the grid without being
         ' shown.
         UndoDispatchApproval_ValidImportGrid_Columns.DispatchOrderID = New GridColumn(DAL.Silos.UndoDispatchApproval_ValidImport.Fields.DispatchOrderID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_ValidImportGrid_Columns.UndoDispatchApprovalImportID = New GridColumn(DAL.Silos.UndoDispatchApproval_ValidImport.Fields.UndoDispatchApprovalImportID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' vbCrLf splits the header over two lines, "Excel" above "Row No". The column is 60 wide
         ' and right-aligned, and it carries the formats "################0" and "d0". Both
         ' formats render an integer with no separators or decimals, so 1234 shows as 1234.
         UndoDispatchApproval_ValidImportGrid_Columns.RowNo = New GridColumn(DAL.Silos.UndoDispatchApproval_ValidImport.Fields.RowNo, ColumnType.Integer, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval Import Undo", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
         ' Serial No and Row No are the only visible columns in the valid grid, and both are
         ' marked Write under the import-undo group.
         UndoDispatchApproval_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(DAL.Silos.UndoDispatchApproval_ValidImport.Fields.AssetSerialNo, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval Import Undo", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' Created after every shared column property above is assigned. It receives the
         ' structure's type rather than column instances, uses UndoDispatchApprovalImportID as its
         ' key field, and has Read permission under the import-undo group.
         UndoDispatchApproval_ValidImportGrid = New Grid("UndoDispatchApproval_ValidImportGrid",
                                                GetType(UndoDispatchApproval_ValidImportGrid_Columns),
                                                DAL.Silos.UndoDispatchApproval_ValidImport.Fields.UndoDispatchApprovalImportID,
                                                WinForms.Security.PermissionType.Read, False, False, False, False, False, False, "Dispatch Approval Import Undo",
                                                False, Nothing, Nothing, Nothing, False, False)

         'Grid 2
         '-------
         UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' These are the same hidden bookkeeping columns as in the valid grid, but the data-field
         ' names come from the invalid-import data-layer constants.
         UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.DispatchOrderID = New GridColumn(DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.DispatchOrderID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.UndoDispatchApprovalImportID = New GridColumn(DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.UndoDispatchApprovalImportID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' Unlike the valid grid, Row No is pinned left here and followed by a separator 5 wide,
         ' also pinned left. Pinned columns stay in view while the grid scrolls sideways, so the
         ' row number stays visible beside the error columns.
         UndoDispatchApproval_InvalidImportGrid_Columns.RowNo = New GridColumn(DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.RowNo, ColumnType.Integer, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.Left, WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval Import Undo", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.PostSeparator135247 = New GridColumn("PostSeparator135247", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.AssetSerialNo, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval Import Undo", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' ShortErrorMessage is the visible error text, while the full ErrorMessage column below
         ' is Hidden, so the long text stays with the row without taking grid width.
         UndoDispatchApproval_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.ShortErrorMessage, ColumnType.Text, "Error Message", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Write, False, False, False, False, 103, Nothing, Nothing, "Dispatch Approval Import Undo", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         UndoDispatchApproval_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.ErrorMessage, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' This column's name is the grid name and property name in upper case rather than a
         ' data-layer field. It is a Button column captioned "Error Details >>", 121 wide and
         ' pinned right. It is the only column in either grid with Read permission and with the
         ' first of its four flags set True.
         UndoDispatchApproval_InvalidImportGrid_Columns.EditUndoDispatchApprovalImportButton = New GridColumn("UNDODISPATCHAPPROVAL_INVALIDIMPORTGRID_EDITUNDODISPATCHAPPROVALIMPORTBUTTON", ColumnType.Button, "Error Details >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, WinForms.Security.PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval Import Undo", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' Mirrors the valid grid's construction and differs only in the column type, the grid
         ' name and the invalid-import key-field constant.
         UndoDispatchApproval_InvalidImportGrid = New Grid("UndoDispatchApproval_InvalidImportGrid",
                                                           GetType(UndoDispatchApproval_InvalidImportGrid_Columns),
                                                           DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.UndoDispatchApprovalImportID,
                                                           WinForms.Security.PermissionType.Read, False, False, False, False, False, False, "Dispatch Approval Import Undo",
                                                           False, Nothing, Nothing, Nothing, False, False)

         'Tab Strip
         '---------
         Tabs = New TabStrip(New List(Of Tab)({
                        UndoDispatchApproval_ValidImportTab, UndoDispatchApproval_InvalidImportTab
                     }), "UndoDispatchApproval_ValidImport")
         ' Called after the strip is built with the valid tab first and the invalid tab second,
         ' using the configuration stored in _cfg.
         Tabs.UseCustomKeyHandlers(_cfg)


#End Region

      End Sub

#End Region

#Region "Columns"

      ''' <summary>
      ''' The properties are Shared, so there is one set of column objects for the type. Every
      ''' Fields instance writes these same properties, so constructing a second instance replaces
      ''' the columns the first one set.
      ''' </summary>
      Friend Structure UndoDispatchApproval_ValidImportGrid_Columns
         Public Shared Property COLUMN_ISVALID As GridColumn
         Public Shared Property COLUMN_HASCHANGED As GridColumn
         Public Shared Property COLUMN_ISDELETED As GridColumn
         Public Shared Property COLUMN_ERRORFLAG As GridColumn
         Public Shared Property COLUMN_ERRORBUTTON As GridColumn
         Public Shared Property COLUMN_ERRORTEXT As GridColumn
         Public Shared Property DispatchOrderID As GridColumn
         Public Shared Property UndoDispatchApprovalImportID As GridColumn
         Public Shared Property RowNo As GridColumn
         Public Shared Property AssetSerialNo As GridColumn
      End Structure

      ''' <summary>
      ''' Extends the valid-grid set with a separator, the short and full error messages and an
      ''' error-details button column, declared in the order the constructor assigns them.
      ''' </summary>
      Friend Structure UndoDispatchApproval_InvalidImportGrid_Columns
         Public Shared Property COLUMN_ISVALID As GridColumn
         Public Shared Property COLUMN_HASCHANGED As GridColumn
         Public Shared Property COLUMN_ISDELETED As GridColumn
         Public Shared Property COLUMN_ERRORFLAG As GridColumn
         Public Shared Property COLUMN_ERRORBUTTON As GridColumn
         Public Shared Property COLUMN_ERRORTEXT As GridColumn
         Public Shared Property DispatchOrderID As GridColumn
         Public Shared Property UndoDispatchApprovalImportID As GridColumn
         Public Shared Property RowNo As GridColumn
         ''' <summary>
         ''' A layout column of type Separator, 5 wide, rather than a data field; its name is used
         ''' only as the column name.
         ''' </summary>
         Public Shared Property PostSeparator135247 As GridColumn
         Public Shared Property AssetSerialNo As GridColumn
         Public Shared Property ShortErrorMessage As GridColumn
         Public Shared Property ErrorMessage As GridColumn
         Public Shared Property EditUndoDispatchApprovalImportButton As GridColumn
      End Structure

#End Region

   End Class
End Namespace
