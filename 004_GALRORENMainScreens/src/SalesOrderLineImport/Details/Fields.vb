' Builds every visual element of a consignment asset import screen. Header labels, two tabs, five
' command buttons and two grids that list imported rows split into valid and invalid sets are all
' created in the constructor from fixed definitions. Each grid's columns are first assigned to
' shared properties of a nested structure, and then the grid is created from that structure's type
' and an import-line key field. The tab strip is built last, from the two tabs, and is given the
' configuration kept in the constructor. The nullable properties near the end hold screen state
' that this class declares but never sets.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLineImport.Details
''' <summary>
''' Implements IFields, so the rest of the framework can reach these controls through that interface
''' as well as through this concrete class.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Stored before anything else in the constructor, because the tab strip's key handlers are
    ''' wired with it as the constructor's last step.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Creation order matters. The column shared properties are assigned before each grid is
    ''' constructed, because the grid receives only the structure's type. Both tabs exist before the
    ''' TabStrip is built from them, and _cfg is set before UseCustomKeyHandlers reads it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Screen specific field definitions

        Me.HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Consignment Assets Import"}
        ' The subtitle gets a font and colour here but no caption, so it shows blank until
        ' something else assigns its text.
        Me.HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow}
        ' The caption is built once, when the object is created, from the current user's display
        ' name and role joined by " - ". A later change to the current user does not update it.
        ' AutoSize is off, so the text is right-aligned at the top inside a fixed box and does not
        ' resize it.
        Me.HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F, False, False),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight}

        ' The Name given here is the same string passed to the TabStrip below as its selected tab.
        ' Renaming one without the other breaks that match.
        Me.SalesOrderLine_ValidImportTab = New Tab() With
            {.Name = "SalesOrderLine_ValidImport",
             .Caption = "Valid Rows"}
        ' Both tabs, the discard and export buttons, both grids and every visible data column are
        ' gated by "Consignment Asset Import". The commit, cancel and order buttons use
        ' "Consignment Order Details" instead.
        Me.SalesOrderLine_ValidImportTab.ControlPermissions.SecurityGroup = "Consignment Asset Import"
        Me.SalesOrderLine_InvalidImportTab = New Tab() With
            {.Name = "SalesOrderLine_InvalidImport",
             .Caption = "Invalid Rows"}
        Me.SalesOrderLine_InvalidImportTab.ControlPermissions.SecurityGroup = "Consignment Asset Import"

        ' Every button caption has one ampersand before a different letter (A, P, D, L, N), which
        ' in Windows Forms marks the keyboard access key. Keep these letters unique when adding
        ' buttons. All five buttons share a height of 29.
        Me.CommitImportButton = New Button With {
            .Caption = "&Add Assets to Order",
            .Name = "CommitImport",
            .Height = 29,
            .IsDataAction = True}
        ' Committing, cancelling and moving to the order are gated by the order-details group
        ' rather than the import group. A user may therefore see the import tabs without being
        ' able to commit.
        Me.CommitImportButton.ControlPermissions.SecurityGroup = "Consignment Order Details"
        Me.CancelImportButton = New Button With {
            .Caption = "Cancel Im&port",
            .Name = "CancelImport",
            .Height = 29,
            .IsDataAction = True}
        Me.CancelImportButton.ControlPermissions.SecurityGroup = "Consignment Order Details"
        ' Like commit and cancel, discard is flagged IsDataAction True. Export and the order
        ' button below are flagged False.
        Me.DiscardInvalidRowsButton = New Button With {
            .Caption = "&Discard Invalid Row(s)",
            .Name = "DiscardInvalidRows",
            .Height = 29,
            .IsDataAction = True}
        Me.DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Consignment Asset Import"
        ' Unlike the three buttons above, this one and the order button are not marked as data
        ' actions.
        Me.ExportSalesOrderLineImportButton = New Button With {
            .Caption = "Export Inva&lid Assets to Excel",
            .Name = "ExportSalesOrderLineImport",
            .Height = 29,
            .IsDataAction = False}
        Me.ExportSalesOrderLineImportButton.ControlPermissions.SecurityGroup = "Consignment Asset Import"
        ' The ">>" caption suffix is also used on the invalid grid's error-details button column.
        Me.EditSalesOrderButton = New Button With {
            .Caption = "Co&nsignment Order >>",
            .Name = "EditSalesOrder",
            .Height = 29,
            .IsDataAction = False}
        Me.EditSalesOrderButton.ControlPermissions.SecurityGroup = "Consignment Order Details"

        ' The six COLUMN_* definitions are identical in both grids. All are hidden text columns
        ' named by literal strings rather than by field constants, so they are not tied to a field
        ' of the row type the way the data columns are.
        SalesOrderLine_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only one of the six COLUMN_* columns with a width (21) and a left pin, even
        ' though its permission is still Hidden.
        SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This hidden numeric column carries the field that the grid below also uses as its key.
        ' Both must stay in step if the key field changes.
        SalesOrderLine_ValidImportGrid_Columns.ImportOrderLineID = New GridColumn(SalesOrderLine_ValidImport.Fields.IMPORTORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_ValidImport.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the first visible column, pinned left at width 60 and right-aligned. Both format
        ' strings show a plain integer with no decimals and no thousands separator, so an Excel
        ' row such as 1234 appears as "1234". vbCrLf splits the header into two lines.
        SalesOrderLine_ValidImportGrid_Columns.RowNo = New GridColumn(SalesOrderLine_ValidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        ' The separator is 5 wide and pinned left like RowNo, so it stays beside the row number
        ' while the other columns scroll.
        SalesOrderLine_ValidImportGrid_Columns.PostSeparator104340 = New GridColumn("PostSeparator104340", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Text columns carry a number in the same position: 25 for serial number, asset type and
        ' pallet ref, 50 for contract, owner, model and manufacturer, and 103 for the invalid
        ' grid's short error message.
        SalesOrderLine_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_ValidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_ValidImport.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.SuggestedOwnerClientName = New GridColumn(SalesOrderLine_ValidImport.Fields.SUGGESTEDOWNERCLIENTNAME, ColumnType.Text, "Suggested Owner", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_ValidImport.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.AssetModelName = New GridColumn(SalesOrderLine_ValidImport.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_ValidImportGrid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_ValidImport.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This uses the same width and integer formats as RowNo, but it is not pinned, so it
        ' scrolls with the other data columns.
        SalesOrderLine_ValidImportGrid_Columns.ManufactureYear = New GridColumn(SalesOrderLine_ValidImport.Fields.MANUFACTUREYEAR, ColumnType.Numeric, "Year of" & vbCrLf & "Manufacture", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        SalesOrderLine_ValidImportGrid_Columns.ClientPalletRef = New GridColumn(SalesOrderLine_ValidImport.Fields.CLIENTPALLETREF, ColumnType.Text, "Client" & vbCrLf & "Pallet Ref", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid is created from the column structure's type, with IMPORTORDERLINEID as its key
        ' field, Edit permission and the import security group. Because the column properties are
        ' shared, building a second Fields instance overwrites the definitions this grid's type
        ' points to.
        Me.SalesOrderLine_ValidImportGrid = New Grid("SalesOrderLine_ValidImportGrid",
                                                     GetType(SalesOrderLine_ValidImportGrid_Columns),
                                                     SalesOrderLine_ValidImport.Fields.IMPORTORDERLINEID, PermissionType.Edit,
                                                     False, False, False, False, False, False, "Consignment Asset Import", False, Nothing, Nothing, Nothing, False, False)

        ' The invalid grid repeats the valid grid's definitions one for one, but each is built
        ' from SalesOrderLine_InvalidImport.Fields rather than SalesOrderLine_ValidImport.Fields.
        ' A change to one grid's columns usually needs the same change here.
        SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' As in the valid grid, this hidden key column must match the key field given to the grid
        ' constructor below.
        SalesOrderLine_InvalidImportGrid_Columns.ImportOrderLineID = New GridColumn(SalesOrderLine_InvalidImport.Fields.IMPORTORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_InvalidImport.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.RowNo = New GridColumn(SalesOrderLine_InvalidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        ' The separator's name differs from the valid grid's (104360 against 104340), so the two
        ' column structures do not share a member name for it.
        SalesOrderLine_InvalidImportGrid_Columns.PostSeparator104360 = New GridColumn("PostSeparator104360", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_InvalidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_InvalidImport.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.SuggestedOwnerClientName = New GridColumn(SalesOrderLine_InvalidImport.Fields.SUGGESTEDOWNERCLIENTNAME, ColumnType.Text, "Suggested Owner", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_InvalidImport.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.AssetModelName = New GridColumn(SalesOrderLine_InvalidImport.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_InvalidImport.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.ManufactureYear = New GridColumn(SalesOrderLine_InvalidImport.Fields.MANUFACTUREYEAR, ColumnType.Numeric, "Year of" & vbCrLf & "Manufacture", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        SalesOrderLine_InvalidImportGrid_Columns.ClientPalletRef = New GridColumn(SalesOrderLine_InvalidImport.Fields.CLIENTPALLETREF, ColumnType.Text, "Client" & vbCrLf & "Pallet Ref", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This visible error column exists only in the invalid grid. The full ErrorMessage next to
        ' it is hidden, so the grid shows the short text while the full text stays on the row.
        SalesOrderLine_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(SalesOrderLine_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 103, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is hidden with no caption, the same as the COLUMN_* entries. It stays in the row
        ' data without being displayed.
        SalesOrderLine_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(SalesOrderLine_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This button column is named by a literal uppercase string instead of a field constant,
        ' so it has no backing field. It is pinned right at width 121 and has Edit permission,
        ' which no other column in either grid has, and its first Boolean argument is True. That
        ' name is what identifies this column.
        SalesOrderLine_InvalidImportGrid_Columns.EditSalesOrderLineImportButton = New GridColumn("SALESORDERLINE_INVALIDIMPORTGRID_EDITSALESORDERLINEIMPORTBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Import", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This mirrors the valid grid's constructor except for the name and column type. It uses
        ' the same key field, permission and security group.
        Me.SalesOrderLine_InvalidImportGrid = New Grid("SalesOrderLine_InvalidImportGrid",
                                                       GetType(SalesOrderLine_InvalidImportGrid_Columns),
                                                       SalesOrderLine_InvalidImport.Fields.IMPORTORDERLINEID, PermissionType.Edit,
                                                       False, False, False, False, False, False, "Consignment Asset Import", False, Nothing, Nothing, Nothing, False, False)

        ' The list order puts Valid Rows first. The second argument names the valid tab by its
        ' Name string, so it has to match the value set on that tab above.
        Me.Tabs = New TabStrip(New List(Of Tab)({Me.SalesOrderLine_ValidImportTab, Me.SalesOrderLine_InvalidImportTab}), "SalesOrderLine_ValidImport")
        ' This relies on _cfg, which the constructor's first line has already assigned. Moving
        ' that assignment below this call would pass Nothing.
        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' This holds a fixed default and is nullable, so a caller can replace or clear it after
    ''' construction.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4134

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property Tabs As TabStrip

    Public Property SalesOrderLine_ValidImportTab As Tab
    Public Property SalesOrderLine_InvalidImportTab As Tab

    'Command Buttons
    Public Property CommitImportButton As Button
    Public Property CancelImportButton As Button
    Public Property DiscardInvalidRowsButton As Button
    Public Property ExportSalesOrderLineImportButton As Button
    Public Property EditSalesOrderButton As Button

    ''' <summary>
    ''' These state values all start as Nothing, and the Boolean flags are nullable. Nothing
    ''' therefore means not yet determined, which is distinct from False, and code reading them has
    ''' to handle all three states.
    ''' </summary>
    Public Property ConsignmentClientName As String = Nothing
    ''' <summary>
    ''' The three Boolean flags are independent properties, and nothing here keeps them consistent
    ''' with one another or with the grids' contents.
    ''' </summary>
    Public Property HasInvalidImport As Boolean? = Nothing
    Public Property HasNoSalesOrderLineImport As Boolean? = Nothing
    Public Property HasValidImport As Boolean? = Nothing
    Public Property SalesOrderFullName As String = Nothing
    ''' <summary>
    ''' This SalesOrderID is separate from the hidden SalesOrderID grid columns. Nothing in this
    ''' class copies between them.
    ''' </summary>
    Public Property SalesOrderID As Integer? = Nothing
    Public Property SalesOrderNo As Integer? = Nothing

    ''' <summary>
    ''' Each grid is assigned once in the constructor. Replacing one later does not rebuild the
    ''' shared column definitions it was created from.
    ''' </summary>
    Public Property SalesOrderLine_ValidImportGrid As Grid
    Public Property SalesOrderLine_InvalidImportGrid As Grid

    ''' <summary>
    ''' This Friend structure serves only as a holder of shared column definitions that the valid
    ''' grid reads through its type. Its properties are assigned in the constructor, and every
    ''' Fields instance sees the same values.
    ''' </summary>
    Friend Structure SalesOrderLine_ValidImportGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ImportOrderLineID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property RowNo As GridColumn
        Public Shared Property PostSeparator104340 As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property ServiceContractName As GridColumn
        Public Shared Property SuggestedOwnerClientName As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property ManufacturerName As GridColumn
        Public Shared Property ManufactureYear As GridColumn
        Public Shared Property ClientPalletRef As GridColumn
    End Structure

    ''' <summary>
    ''' This holds the invalid grid's columns: the valid grid's set with its own separator name,
    ''' plus the short error, full error and error-details button columns. Its shared properties are
    ''' overwritten each time a Fields instance is constructed.
    ''' </summary>
    Friend Structure SalesOrderLine_InvalidImportGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ImportOrderLineID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property RowNo As GridColumn
        Public Shared Property PostSeparator104360 As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property ServiceContractName As GridColumn
        Public Shared Property SuggestedOwnerClientName As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property ManufacturerName As GridColumn
        Public Shared Property ManufactureYear As GridColumn
        Public Shared Property ClientPalletRef As GridColumn
        Public Shared Property ShortErrorMessage As GridColumn
        Public Shared Property ErrorMessage As GridColumn
        Public Shared Property EditSalesOrderLineImportButton As GridColumn
    End Structure

End Class
End Namespace
