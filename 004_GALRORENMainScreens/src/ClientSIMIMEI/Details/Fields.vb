' Builds the layout for a client SIM IMEI import screen. It holds header labels, a two-tab strip
' that splits imported rows into valid and invalid sets, four action buttons and one grid for each
' tab. Everything is created in the constructor. Each grid's column definitions are written to
' shared properties of a nested structure, and only then is the grid built from that structure's
' type. The configuration is stored first because the tab strip is wired to it at the end. The
' client and import-state properties start as Nothing, and the constructor leaves them as they
' are.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Drawing
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Labels

Namespace ClientSIMIMEI.Details

    ''' <summary>
    ''' Implements IFields by exposing each control as a public property. Apart from the members the
    ''' constructor fills, only AppScreenID has a default value that is not Nothing.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Creates controls in dependency order: labels, tabs, buttons, then each grid's columns
        ''' followed by that grid, and last the tab strip that refers to both tabs. Each
        ''' construction reassigns the shared column properties, so every Fields instance sees the
        ''' definitions made by the latest one.
        ''' </summary>
        Public Sub New(ByVal configuration As RalnoRo.WinForms.Base.Configuration)
            ' Assigned before anything else because UseCustomKeyHandlers at the end of the
            ' constructor needs it. The field is ReadOnly, so only the constructor can set it.
            _cfg = configuration

            Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client SIM IMEI Number Import"}
            ' Created without a Caption, so this label shows no text until something assigns one.
            Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The user text is built once, from WFSV.CurrentUser, when this object is constructed,
            ' so a later change of user or role does not show here. AutoSize is off so the label
            ' keeps its own size and the TopRight alignment places the text inside it.
            Me.HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

            ' The valid tab's Name is the same string later passed to the TabStrip. Both tabs, and
            ' the discard and export buttons, use the "Clients" security group.
            Me.ClientSIMIMEI_ValidImportTab = New Tab With {.Name = "ClientSIMIMEI_ValidImport", .Caption = "Valid Rows"}
            Me.ClientSIMIMEI_ValidImportTab.ControlPermissions.SecurityGroup = "Clients"
            Me.ClientSIMIMEI_InvalidImportTab = New Tab With {.Name = "ClientSIMIMEI_InvalidImport", .Caption = "Invalid Rows"}
            Me.ClientSIMIMEI_InvalidImportTab.ControlPermissions.SecurityGroup = "Clients"
            ' Only Commit and Cancel use the "Client SIM IMEI Numbers" security group, so
            ' confirming or abandoning an import can be permitted separately from viewing and
            ' cleaning rows. All four buttons share a height of 29.
            Me.CommitImportButton = New Button With {.Caption = "Con&firm Import", .Name = "CommitImport", .Height = 29, .IsDataAction = True}
            Me.CommitImportButton.ControlPermissions.SecurityGroup = "Client SIM IMEI Numbers"
            Me.CancelImportButton = New Button With {.Caption = "Ca&ncel Import", .Name = "CancelImport", .Height = 29, .IsDataAction = True}
            Me.CancelImportButton.ControlPermissions.SecurityGroup = "Client SIM IMEI Numbers"
            ' Discard is flagged as a data action, as Commit and Cancel are; the export button
            ' below is the only one with IsDataAction False.
            Me.DiscardInvalidRowsButton = New Button With {.Caption = "&Discard Invalid Row(s)", .Name = "DiscardInvalidRows", .Height = 29, .IsDataAction = True}
            Me.DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Clients"
            Me.ExportClientSIMIMEI_InvalidImportButton = New Button With {.Caption = "Export Inv&alid Row(s) to Excel", .Name = "ExportClientSIMIMEI_InvalidImport", .Height = 29, .IsDataAction = False}
            Me.ExportClientSIMIMEI_InvalidImportButton.ControlPermissions.SecurityGroup = "Clients"

            ' The six COLUMN_ entries are given literal names, no caption and PermissionType.None.
            ' That sets them apart from the data columns, which carry captions, Read permission
            ' and the Clients group.
            ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Among the bookkeeping columns, only this one has a width (21) and is pinned left, so
            ' it stays at the grid's left edge while the rest scroll sideways.
            ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.[String], Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two ID columns take their names from the silo field constants rather than
            ' literal strings, so they follow the data layer's field names. Both have no caption
            ' and PermissionType.None.
            ClientSIMIMEI_ValidImportGrid_Columns.ClientID = New GridColumn(ClientSIMIMEI_ValidImport.Fields.CLIENTID, ColumnType.Int32, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_ValidImportGrid_Columns.ClientSIMIMEIImportID = New GridColumn(ClientSIMIMEI_ValidImport.Fields.CLIENTSIMIMEIIMPORTID, ColumnType.Int32, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the caption over two lines. Both format strings print the number with
            ' no decimals or separators, so 1234 appears as "1234". In this grid RowNo is not
            ' pinned, unlike in the invalid grid.
            ClientSIMIMEI_ValidImportGrid_Columns.RowNo = New GridColumn(ClientSIMIMEI_ValidImport.Fields.ROWNO, ColumnType.Int32, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ClientSIMIMEI_ValidImportGrid_Columns.SIMIMEINo = New GridColumn(ClientSIMIMEI_ValidImport.Fields.SIMIMEINO, ColumnType.[String], "SIM IMEI No", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Grid receives the structure's type, not an instance, so the columns it can reach are
            ' the shared properties. They are all assigned above so they are set when the type is
            ' handed over. The key and group match the column definitions.
            Me.ClientSIMIMEI_ValidImportGrid = New Grid("ClientSIMIMEI_ValidImportGrid", GetType(ClientSIMIMEI_ValidImportGrid_Columns), ClientSIMIMEI_ValidImport.Fields.CLIENTSIMIMEIIMPORTID, PermissionType.Write, False, False, False, False, False, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

            ' The invalid grid repeats the same six bookkeeping columns and the two ID columns,
            ' bound to ClientSIMIMEI_InvalidImport.Fields instead of the valid table's fields.
            ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.[String], Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.ClientID = New GridColumn(ClientSIMIMEI_InvalidImport.Fields.CLIENTID, ColumnType.Int32, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.ClientSIMIMEIImportID = New GridColumn(ClientSIMIMEI_InvalidImport.Fields.CLIENTSIMIMEIIMPORTID, ColumnType.Int32, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Here RowNo is pinned left, and the 5-wide separator defined next is pinned left too.
            ' The Excel row number therefore stays in place beside a small gap while the error
            ' columns scroll.
            ClientSIMIMEI_InvalidImportGrid_Columns.RowNo = New GridColumn(ClientSIMIMEI_InvalidImport.Fields.ROWNO, ColumnType.Int32, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' A Separator-type column with a literal name; it is bound to no silo field.
            ClientSIMIMEI_InvalidImportGrid_Columns.PostSeparator132178 = New GridColumn("PostSeparator132178", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.SIMIMEINo = New GridColumn(ClientSIMIMEI_InvalidImport.Fields.SIMIMEINO, ColumnType.[String], "SIM IMEI No", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ShortErrorMessage is the captioned error text with Read permission. The full
            ' ErrorMessage column below is set up like the bookkeeping columns, with no caption
            ' and PermissionType.None.
            ClientSIMIMEI_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(ClientSIMIMEI_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.[String], "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientSIMIMEI_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(ClientSIMIMEI_InvalidImport.Fields.ERRORMESSAGE, ColumnType.[String], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only Button-type column and the only column with Write permission. It is
            ' pinned right at width 121 so it stays at the right edge. Its name is a literal
            ' string, not a silo field constant.
            ClientSIMIMEI_InvalidImportGrid_Columns.EditClientSIMIMEIButton = New GridColumn("CLIENTSIMIMEI_INVALIDIMPORTGRID_EDITCLIENTSIMIMEIBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.Write, True, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Keyed on the invalid table's import ID, in the same way as the valid grid.
            Me.ClientSIMIMEI_InvalidImportGrid = New Grid("ClientSIMIMEI_InvalidImportGrid", GetType(ClientSIMIMEI_InvalidImportGrid_Columns), ClientSIMIMEI_InvalidImport.Fields.CLIENTSIMIMEIIMPORTID, PermissionType.Write, False, False, False, False, False, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

            ' Lists the valid tab first. The last argument is the same string as the valid tab's
            ' Name.
            Me.Tabs = New TabStrip(New List(Of Tab) From {ClientSIMIMEI_ValidImportTab, ClientSIMIMEI_InvalidImportTab}, "ClientSIMIMEI_ValidImport")
            ' Must come after the TabStrip is created, and uses the configuration stored at the
            ' top of the constructor.
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub


        Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' A nullable Integer with a fixed default, so it can still be cleared to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5872
        Public Property Tabs As TabStrip
        Public Property ClientSIMIMEI_ValidImportTab As Tab
        Public Property ClientSIMIMEI_InvalidImportTab As Tab

        Public Property CommitImportButton As Button
        Public Property CancelImportButton As Button
        Public Property DiscardInvalidRowsButton As Button
        Public Property ExportClientSIMIMEI_InvalidImportButton As Button

        ''' <summary>
        ''' ClientID, ClientName and the three Has flags below are nullable and start as Nothing. An
        ''' unset value therefore stays distinct from 0, an empty string or False.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ClientName As String = Nothing
        Public Property HasClientSIMIMEIImport_InvalidImport As Boolean? = Nothing
        Public Property HasClientSIMIMEIImport_ValidImport As Boolean? = Nothing
        Public Property HasNoClientSIMIMEIImport As Boolean? = Nothing

        REM  Grids are keyed to the table's primary key, not Columns.ClientID
        Public Property ClientSIMIMEI_ValidImportGrid As Grid
        ''' <summary>
        ''' The structure holds only Shared properties, so an instance carries no data. The values
        ''' exist once and are shared by every Fields object. Friend limits its use to this
        ''' assembly. It defines the ten columns of the valid grid.
        ''' </summary>
        Friend Structure ClientSIMIMEI_ValidImportGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientID As GridColumn
            Public Shared Property ClientSIMIMEIImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property SIMIMEINo As GridColumn

        End Structure

        ''' <summary>
        ''' The grid for rows that failed validation; its columns come from the structure below.
        ''' </summary>
        Public Property ClientSIMIMEI_InvalidImportGrid As Grid
        ''' <summary>
        ''' Holds the same ten columns as the valid structure plus four: the separator,
        ''' ShortErrorMessage, ErrorMessage and the edit button column. Like the other structure,
        ''' its Shared properties are reassigned by each Fields construction.
        ''' </summary>
        Friend Structure ClientSIMIMEI_InvalidImportGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientID As GridColumn
            Public Shared Property ClientSIMIMEIImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property PostSeparator132178 As GridColumn
            Public Shared Property SIMIMEINo As GridColumn
            Public Shared Property ShortErrorMessage As GridColumn
            Public Shared Property ErrorMessage As GridColumn
            Public Shared Property EditClientSIMIMEIButton As GridColumn

        End Structure

    End Class

End Namespace
