' Builds every visual element of a screen listing imported asset-transfer rows for a sales order,
' split into a valid set and an invalid set. The elements are header labels, two tabs, five action
' buttons and two grids whose column definitions live in nested structures. All of the work
' happens in the constructor, in a fixed order: labels, tabs, buttons, each grid's columns before
' that grid, and the tab strip last. The configuration object is stored first because the final
' step wires the tab strip's key handlers from it. The nullable page fields only receive their
' declared defaults; nothing in this class reads or assigns them afterwards.
Imports RalnoRo
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.GroupBox
Imports RalnoRo.WinForms.Controls.GroupBox
Imports RalnoRo.WinForms.Data
Imports RalnoRo.WinForms.Controls

Namespace SalesOrderTransferLineImport.Details

    ''' <summary>
    ''' Exposes every control as a public property, so an instance is a container of ready-built
    ''' controls; apart from the constructor it has no methods.
    ''' </summary>
    Public Class Fields
        Implements WinForms.Interfaces.IFields

        ''' <summary>
        ''' Assigned as the constructor's first statement so that the closing UseCustomKeyHandlers
        ''' call receives it already set; it is not used anywhere else in the class.
        ''' </summary>
        Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration

#Region "Common Fields"

        ''' <summary>
        ''' Only the title and user-info labels get a Caption in the constructor; the subtitle label
        ''' receives font and colour only.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The only page-level value that starts with something other than Nothing; being Integer?,
        ''' it can still be set to Nothing later.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4800

        ''' <summary>
        ''' Created only after both tabs exist, because the TabStrip constructor receives the two
        ''' Tab instances themselves.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

#End Region

#Region "Page Tabs"

        ''' <summary>
        ''' Both tabs are given the security group Consignment Asset Import, the same string passed
        ''' to both grids.
        ''' </summary>
        Public Property SalesOrderTransferLine_ValidImportTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property SalesOrderTransferLine_InvalidImportTab As RalnoRo.WinForms.Layout.Tabs.Tab

#End Region

#Region "Page Buttons"

        ''' <summary>
        ''' Commit, Cancel and EditSalesOrder use the Consignment Order Details group, while
        ''' DiscardInvalidRows and the export button use Consignment Asset Import.
        ''' </summary>
        Public Property CommitImportButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property CancelImportButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property DiscardInvalidRowsButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property ExportSalesOrderTransferLine_InvalidImportButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property EditSalesOrderButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

#Region "Page Fields"

        ''' <summary>
        ''' These flags are Boolean? and start as Nothing, so a reader must check HasValue or
        ''' compare with True; reading .Value while they are still Nothing throws
        ''' InvalidOperationException.
        ''' </summary>
        Public Property HasInvalidTransferImport As Boolean? = Nothing
        Public Property HasNoSalesOrderTransferLineImport As Boolean? = Nothing
        Public Property HasValidTransferImport As Boolean? = Nothing
        ''' <summary>
        ''' Both start as Nothing, and no code in this class sets them.
        ''' </summary>
        Public Property SalesOrderFullName As String = Nothing
        Public Property SalesOrderID As Integer? = Nothing

#End Region


        ' Page Grids

        Public Property SalesOrderTransferLine_ValidImportGrid As WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' Serves only as a holder of Shared column properties, and its type is handed to the Grid
        ''' constructor. Because the properties are Shared, each new Fields instance overwrites
        ''' them, so after a second construction the structure holds that instance's column objects,
        ''' not the first one's.
        ''' </summary>
        Friend Structure SalesOrderTransferLine_ValidImportGrid_Columns

            ''' <summary>
            ''' The six COLUMN_ members are named by literal strings rather than data-layer field
            ''' constants, are all Hidden text columns, and appear in the same order in both
            ''' structures.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' The row's two identifiers are Hidden number columns bound to the valid-import field
            ''' names.
            ''' </summary>
            Public Shared Property ImportTransferOrderLineID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            ''' <summary>
            ''' RowNo and the separator after it are the two visible members pinned to the left
            ''' edge.
            ''' </summary>
            Public Shared Property RowNo As GridColumn
            Public Shared Property PostSeparator115810 As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property ServiceContractName As GridColumn
        End Structure
        Public Property SalesOrderTransferLine_InvalidImportGrid As WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' Matches the valid-grid structure member for member, except for the separator's name, and
        ''' then adds three more at the end: a short error message, a full error message and a
        ''' button column.
        ''' </summary>
        Friend Structure SalesOrderTransferLine_InvalidImportGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ImportTransferOrderLineID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property PostSeparator115791 As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            ''' <summary>
            ''' ShortErrorMessage is the visible error column; ErrorMessage, declared next, is
            ''' Hidden.
            ''' </summary>
            Public Shared Property ShortErrorMessage As GridColumn
            Public Shared Property ErrorMessage As GridColumn
            ''' <summary>
            ''' The only button column in either grid; its name is a literal string, not a
            ''' data-layer field.
            ''' </summary>
            Public Shared Property EditSalesOrderTransferLineImportButton As GridColumn
        End Structure
        ''' <summary>
        ''' The configuration must be non-null and usable, since UseCustomKeyHandlers receives it at
        ''' the end. Each grid's columns are assigned before the Grid that takes their structure
        ''' type.
        ''' </summary>
        Public Sub New(configuration As RalnoRo.WinForms.Base.Configuration)
            _cfg = configuration

            ' Sizes go 14 for the title, 12 for the subtitle and 8.25F for the user line, the last
            ' being the standard WinForms default font size.
            HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label() With {
              .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
              .ForeColor = Color.White,
              .Caption = "Transfer Assets Import"
              }
            HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label() With {
              .Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False),
              .ForeColor = Color.Yellow
              }
            ' The caption is read from the current user once, at construction, so a later change
            ' to that user does not update it. VB's & turns a Nothing operand into an empty
            ' string, so a missing display name gives " - " followed by the role instead of an
            ' exception.
            HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label() With {
              .Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole,
              .AutoSize = False,
              .Font = WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
              .ForeColor = Color.White,
              .TextAlignment = Drawing.ContentAlignment.TopRight
              }

            ' Page Tabs
            SalesOrderTransferLine_ValidImportTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {
              .Name = "SalesOrderTransferLine_ValidImport",
              .Caption = "Valid Rows"
              }
            ' The security group is a property of the nested ControlPermissions object, so it is
            ' set after creation: a VB object initializer can only assign the new object's own
            ' members.
            SalesOrderTransferLine_ValidImportTab.ControlPermissions.SecurityGroup = "Consignment Asset Import"
            SalesOrderTransferLine_InvalidImportTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {
              .Name = "SalesOrderTransferLine_InvalidImport",
              .Caption = "Invalid Rows"
              }
            SalesOrderTransferLine_InvalidImportTab.ControlPermissions.SecurityGroup = "Consignment Asset Import"

            ' Page Buttons


            CommitImportButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
              .Caption = "Tr&ansfer Assets to Order",
              .Name = "CommitImport",
              .Height = 29,
              .IsDataAction = True
              }
            ' Same pattern as the tabs: permission group set after the With block because it sits
            ' on a nested object.
            CommitImportButton.ControlPermissions.SecurityGroup = "Consignment Order Details"

            ' Each button caption has one ampersand, and under the usual WinForms mnemonic
            ' convention the letter after it becomes the Alt shortcut. The five letters are a, p,
            ' d, l and n, so a new caption should pick a letter not already used.
            CancelImportButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
              .Caption = "Cancel Im&port",
              .Name = "CancelImport",
              .Height = 29,
              .IsDataAction = True
              }
            CancelImportButton.ControlPermissions.SecurityGroup = "Consignment Order Details"


            ' All five buttons share Height 29, so they line up when laid out together.
            DiscardInvalidRowsButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
              .Caption = "&Discard Invalid Row(s)",
              .Name = "DiscardInvalidRows",
              .Height = 29,
              .IsDataAction = True
              }
            DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Consignment Asset Import"


            ' Export and EditSalesOrder are the only buttons built with IsDataAction False;
            ' Commit, Cancel and Discard are True.
            ExportSalesOrderTransferLine_InvalidImportButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
              .Caption = "Export Inva&lid Assets to Excel",
              .Name = "ExportSalesOrderTransferLine_InvalidImport",
              .Height = 29,
              .IsDataAction = False
              }
            ExportSalesOrderTransferLine_InvalidImportButton.ControlPermissions.SecurityGroup = "Consignment Asset Import"

            ' The same security group as Commit and Cancel, unlike the export and discard buttons.
            EditSalesOrderButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
              .Caption = "Co&nsignment Order >>",
              .Name = "EditSalesOrder",
              .Height = 29,
              .IsDataAction = False
              }
            EditSalesOrderButton.ControlPermissions.SecurityGroup = "Consignment Order Details"

            ' Page Grids
            SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Among the hidden columns, only COLUMN_ERRORBUTTON has 21 as its fourth argument and
            ' is pinned left, on the same side as RowNo and the separator.
            SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Bound columns take their names from SalesOrderTransferLine_ValidImport.Fields, so
            ' renaming a field there renames the column's binding here.
            SalesOrderTransferLine_ValidImportGrid_Columns.ImportTransferOrderLineID = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_ValidImport.Fields.IMPORTTRANSFERORDERLINEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_ValidImportGrid_Columns.SalesOrderID = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_ValidImport.Fields.SALESORDERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header into "Excel" and "Row No" on two lines, and MiddleRight
            ' aligns the numbers. In the custom format every # is an optional digit and the final
            ' 0 is required, so 7 shows as "7" and 0 shows as "0" rather than blank. "d0" is the
            ' standard integer format with no zero padding.
            SalesOrderTransferLine_ValidImportGrid_Columns.RowNo = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_ValidImport.Fields.ROWNO, ColumnType.Number, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Telerik keeps left-pinned columns in view during horizontal scrolling, so this
            ' 5-wide separator stays fixed beside RowNo, with the data columns scrolling to its
            ' right.
            SalesOrderTransferLine_ValidImportGrid_Columns.PostSeparator115810 = New GridColumn("PostSeparator115810", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_ValidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_ValidImportGrid_Columns.AssetTypeName = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_ValidImport.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_ValidImportGrid_Columns.ServiceContractName = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_ValidImport.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Called only after every column property above is set. The Grid receives the
            ' structure type rather than column instances, so the Shared properties are the only
            ' place it can reach them. The key field passed third is the same
            ' IMPORTTRANSFERORDERLINEID name used by the hidden identifier column. The grid is
            ' ReadOnly even though several of its columns are declared ReadWrite.
            SalesOrderTransferLine_ValidImportGrid = New WinForms.Controls.Grids.Grid("SalesOrderTransferLine_ValidImportGrid", GetType(SalesOrderTransferLine_ValidImportGrid_Columns), Common.DAL.Silos.SalesOrderTransferLine_ValidImport.Fields.IMPORTTRANSFERORDERLINEID, PermissionType.ReadOnly, False, False, False, False, False, False, "Consignment Asset Import", False, Nothing, Nothing, Nothing, False, False)

            ' The invalid grid repeats the same six hidden columns with identical arguments; only
            ' the bound columns below change their data-layer source.
            SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Bound columns here must come from SalesOrderTransferLine_InvalidImport.Fields.
            ' Mixing in a ValidImport constant would point a column at the other list's field
            ' names.
            SalesOrderTransferLine_InvalidImportGrid_Columns.ImportTransferOrderLineID = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.IMPORTTRANSFERORDERLINEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.SalesOrderID = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.SALESORDERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Identical to the valid grid's RowNo, including the two-line header, the left pin and
            ' both format strings.
            SalesOrderTransferLine_InvalidImportGrid_Columns.RowNo = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.ROWNO, ColumnType.Number, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.PostSeparator115791 = New GridColumn("PostSeparator115791", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.AssetTypeName = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderTransferLine_InvalidImportGrid_Columns.ServiceContractName = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column carries the visible caption "Error Message" and is the only column in
            ' either grid with a value (103) in the eleventh argument.
            SalesOrderTransferLine_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 103, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The full message stays Hidden with no caption, so only the short form is shown in
            ' the grid.
            SalesOrderTransferLine_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned right, so it stays visible at the far edge while the other columns scroll. It
            ' is ReadOnly and the only column passing True as its seventh argument. Its caption
            ' "Error Details >>" uses the same >> marker as the EditSalesOrder button.
            SalesOrderTransferLine_InvalidImportGrid_Columns.EditSalesOrderTransferLineImportButton = New GridColumn("SALESORDERTRANSFERLINE_INVALIDIMPORTGRID_EDITSALESORDERTRANSFERLINEIMPORTBUTTON", ColumnType.Button, "Error Details >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Built like the valid grid but from the invalid structure and silo, so the two grids
            ' share the same key field name, permission and security group.
            SalesOrderTransferLine_InvalidImportGrid = New WinForms.Controls.Grids.Grid("SalesOrderTransferLine_InvalidImportGrid", GetType(SalesOrderTransferLine_InvalidImportGrid_Columns), Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.IMPORTTRANSFERORDERLINEID, PermissionType.ReadOnly, False, False, False, False, False, False, "Consignment Asset Import", False, Nothing, Nothing, Nothing, False, False)

            ' Tabs appear in list order, valid first. The trailing string equals the valid tab's
            ' Name, so it names that tab.
            Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab) From {
              SalesOrderTransferLine_ValidImportTab, SalesOrderTransferLine_InvalidImportTab
                                                    }, "SalesOrderTransferLine_ValidImport")

            ' The last statement of the constructor, run after the strip and both tabs exist,
            ' using the configuration stored at the start.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub



    End Class

End Namespace
