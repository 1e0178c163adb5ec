' Builds the layout definition for a list screen of invoice line types: header labels, a single
' tab, an Excel export button and a read-only grid whose columns are described one by one.
' Everything is created eagerly in the constructor and exposed through settable properties, so
' nothing exists until an instance is built. Column definitions live in shared properties of the
' nested Grid_Columns structure, and the grid receives that structure's type rather than the
' column objects. Every secured element is tagged with the same "Invoice Line Types" security
' group string.
Imports System.Drawing
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace InvoiceLineType.List
''' <summary>
''' Holds the screen's control definitions; each instance rebuilds all of them, and the shared
''' column properties are overwritten on every construction.
''' </summary>
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Kept only so it can be handed to the tab strip's key handler setup at the end of the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The order matters: the shared columns are assigned before the grid is constructed from their
    ''' type, and the tab strip is built from GridTab after that tab exists.
    ''' </summary>
    Sub New(configuration As Configuration)

        ' Nullable integer on the property; the constructor always sets it, so consumers of a
        ' constructed instance see a value.
        AppScreenID = 5860

        _cfg = configuration

        'Setup Header Info
        HeaderPanelTitleLabel = New Label With
            {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Invoice Line Types"
            }

        ' Created with font and colour but no caption, so it renders empty until something assigns
        ' one.
        HeaderPanelSubTitleLabel = New Label With
            {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

        ' The user's display name and role are read once here, so a later change of current user
        ' is not reflected. Construction fails with a null reference if CurrentUser is Nothing.
        ' AutoSize is off so the top-right alignment has a fixed area to align within.
        HeaderPanelUserInfoLabel = New Label With
            {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(fontSize:=8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

        'Setup Tabs
        GridTab = New Tab With
            {
                .Name = "Grid",
                .Caption = "Invoice Line Types"
            }
        ' Same security group string as the button, the visible columns and the grid; renaming it
        ' in one place but not the others splits the screen across two groups.
        GridTab.ControlPermissions.SecurityGroup = "Invoice Line Types"

        'Setup Grid

        ExportToExcelButton = New Button With
            {
                .Caption = "Export to Exce&l",
                .Name = "ExportToExcel",
                .Height = 29,
                .IsDataAction = False
            }
        ' The cast reaches ControlPermissions through BaseControl, and throws InvalidCastException
        ' if the Button type does not derive from it. The ampersand in the caption follows the
        ' Windows mnemonic convention, marking L as the access key.
        DirectCast(ExportToExcelButton, BaseControl).ControlPermissions.SecurityGroup = "Invoice Line Types"

        ' The six COLUMN_ columns use literal names rather than field constants and are all hidden
        ' text columns with no caption or security group.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only bookkeeping column given a width (21) and pinned left, yet it is hidden like
        ' the others.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Hidden number column; its field constant is also passed to the grid constructor, so the
        ' two must stay in step.
        Grid_Columns.InvoiceLineTypeID = New GridColumn(InvoiceLineType_List.Fields.INVOICELINETYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible text columns share one pattern: View permission, a caption, an integer in the
        ' eleventh argument (15, 100, 20, 15, 100, 103, 8 across the visible text columns) and the
        ' security group.
        Grid_Columns.InvoiceTypeName = New GridColumn(InvoiceLineType_List.Fields.INVOICETYPENAME, ColumnType.Text, "Invoice Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 15, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoiceLineTypeName = New GridColumn(InvoiceLineType_List.Fields.INVOICELINETYPENAME, ColumnType.Text, "Invoice Line Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 100, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoiceLineFormatName = New GridColumn(InvoiceLineType_List.Fields.INVOICELINEFORMATNAME, ColumnType.Text, "Line Format", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 20, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoicePriceBasisName = New GridColumn(InvoiceLineType_List.Fields.INVOICEPRICEBASISNAME, ColumnType.Text, "Price Basis", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 15, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PriceDesc = New GridColumn(InvoiceLineType_List.Fields.PRICEDESC, ColumnType.Text, "Price Basis Desc", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 100, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Check box columns have a fixed width of 60, are centred, and split their caption over
        ' two header lines with vbCrLf.
        Grid_Columns.IsInvoiceToManufacturerClient = New GridColumn(InvoiceLineType_List.Fields.ISINVOICETOMANUFACTURERCLIENT, ColumnType.CheckBox, "Invoice To" & vbCrLf & "Manufacturer Client?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsPriceByAssetType = New GridColumn(InvoiceLineType_List.Fields.ISPRICEBYASSETTYPE, ColumnType.CheckBox, "Price By" & vbCrLf & "Asset Type?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsAllowNegativePrice = New GridColumn(InvoiceLineType_List.Fields.ISALLOWNEGATIVEPRICE, ColumnType.CheckBox, "Allow" & vbCrLf & "Negative Price?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortInternalDesc = New GridColumn(InvoiceLineType_List.Fields.SHORTINTERNALDESC, ColumnType.Text, "Internal Description", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 103, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The full description stays hidden while the short one above is shown under the caption
        ' "Internal Description".
        Grid_Columns.InternalDesc = New GridColumn(InvoiceLineType_List.Fields.INTERNALDESC, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.NominalCode = New GridColumn(InvoiceLineType_List.Fields.NOMINALCODE, ColumnType.Text, "Nominal Code", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 8, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only column with Read permission and the only one whose seventh argument is True; it
        ' is pinned right at width 29.
        Grid_Columns.EditInvoiceLineTypeButton = New GridColumn("GRID_EDITINVOICELINETYPEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "Invoice Line Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Receives GetType(Grid_Columns), so the columns it sees are whatever the shared
        ' properties hold when it reads them; all flag arguments are False and the permission is
        ' Read.
        Grid = New Grid(
                "Grid",
                GetType(Grid_Columns),
                InvoiceLineType_List.Fields.INVOICELINETYPEID,
                PermissionType.Read,
                False,
                False,
                False,
                False,
                False,
                False,
                "Invoice Line Types",
                False,
                Nothing,
                Nothing,
                Nothing,
                False,
                False
            )

        'Setup Tab Strip
        Tabs = New TabStrip(
                New List(Of Tab)({GridTab}),
                "Grid"
            )
        ' The second TabStrip argument above repeats GridTab's Name "Grid", so renaming one means
        ' renaming the other. This call is the only use of the stored configuration.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub


    ''' <summary>
    ''' Title is fixed at construction; the label can still be replaced because the property is
    ''' settable.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label

    Public Property HeaderPanelSubTitleLabel As Label

    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' Declared nullable although this class always fills it.
    ''' </summary>
    Public Property AppScreenID As Integer?

    Public Property Tabs As TabStrip

    Public Property GridTab As Tab

    Public Property ExportToExcelButton As Button

    Public Property Grid As Grid

    ''' <summary>
    ''' Contains only shared properties, so it works as a type-level registry of columns rather than
    ''' a value; a second Fields instance replaces the columns any earlier instance reads through
    ''' this type.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' Hidden bookkeeping columns, assigned first in the constructor.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Data columns, each named by an InvoiceLineType_List.Fields constant.
        ''' </summary>
        Public Shared Property InvoiceLineTypeID As GridColumn
        Public Shared Property InvoiceTypeName As GridColumn
        Public Shared Property InvoiceLineTypeName As GridColumn
        Public Shared Property InvoiceLineFormatName As GridColumn
        Public Shared Property InvoicePriceBasisName As GridColumn
        Public Shared Property PriceDesc As GridColumn
        Public Shared Property IsInvoiceToManufacturerClient As GridColumn
        Public Shared Property IsPriceByAssetType As GridColumn
        Public Shared Property IsAllowNegativePrice As GridColumn
        Public Shared Property ShortInternalDesc As GridColumn
        Public Shared Property InternalDesc As GridColumn
        Public Shared Property NominalCode As GridColumn

        ''' <summary>
        ''' Button column pinned right; assigned last, before the grid is built.
        ''' </summary>
        Public Shared Property EditInvoiceLineTypeButton As GridColumn

    End Structure

End Class
End Namespace
