' Builds and holds the control definitions for a two-tab import review screen: header labels, a
' valid-rows tab and an invalid-rows tab, five action buttons, and two grids. Each grid's columns
' are described by a nested structure. Everything is created once in the constructor, in a fixed
' order: labels, tabs and buttons first, then each grid's columns before the grid that receives
' their structure's type, and last the tab strip, which needs both tabs and the stored
' configuration. The column definitions are Shared properties, so every new instance replaces the
' columns seen through both structures. ClientID and the import flags are left as Nothing for
' other code to set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Settings

Namespace ClientAssetImport_TorviNo.Details

    ''' <summary>
    ''' Holds the control definitions for the TorviNo asset import screen. The constructor builds
    ''' every label, tab, button, column and grid, so nothing here is Nothing once an instance
    ''' exists.
    ''' </summary>
    Public Class Fields
        Implements IFields

        'Purpose      : READONLY gives access to the configuration.
        Private ReadOnly _cfg As Configuration

#Region "Headers"

        ''' <summary>
        ''' The three header labels are styled in the constructor, but only the title and user-info
        ''' labels get captions there.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

#End Region

#Region "Buttons"

        ''' <summary>
        ''' Nullable with a default value, so it is already set once an instance exists even though
        ''' the constructor never assigns it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5577
        ''' <summary>
        ''' Assigned last in the constructor, after both tabs exist, so it is still Nothing while
        ''' the earlier construction steps run.
        ''' </summary>
        Public Property Tabs As TabStrip

        ''' <summary>
        ''' Both tabs use the same security group, and the valid tab's Name is repeated as the
        ''' string passed to the TabStrip constructor.
        ''' </summary>
        Public Property ClientAssetImport_TorviNo_ValidImportTab As Tab
        Public Property ClientAssetImport_TorviNo_InvalidImportTab As Tab

        ''' <summary>
        ''' Commit and cancel are assigned the Asset Library security group, not the import group
        ''' used by the discard and export buttons, so the two pairs are permissioned independently.
        ''' </summary>
        Public Property CommitImportButton As Button
        Public Property CancelImportButton As Button

        ''' <summary>
        ''' Discard is flagged IsDataAction True, like commit and cancel, while export and the
        ''' client-details button are False.
        ''' </summary>
        Public Property DiscardInvalidRowsButton As Button
        Public Property ExportClientAssetImport_TorviNo_InvalidRowsButton As Button
        Public Property EditClientButton As Button

#End Region

#Region "Import Flags"

        ''' <summary>
        ''' ClientID and the three flags below start as Nothing and are never set by the
        ''' constructor, so any code reading them must treat Nothing as a separate state rather than
        ''' as False or zero.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property HasClientAssetImport_TorviNo_InvalidImport As Boolean? = Nothing 'These 3 flags will help guide what is showing (buttons and tabs)
        Public Property HasClientAssetImport_TorviNo_ValidImport As Boolean? = Nothing
        Public Property HasNoClientAssetImport_TorviNo As Boolean? = Nothing 'These 3 flags will help guide what is showing (buttons and tabs)

#End Region

#Region "Grids"

        ''' <summary>
        ''' Each grid is created only after every column in its structure has been assigned, because
        ''' the grid receives the structure's type rather than the column instances.
        ''' </summary>
        Public Property ClientAssetImport_TorviNo_ValidImportGrid As Grid
        Public Property ClientAssetImport_TorviNo_InvalidImportGrid As Grid

#End Region

        ''' <summary>
        ''' Column set for the valid-rows grid. Its members are Shared, so they belong to the
        ''' structure type rather than to a Fields instance, and constructing a second Fields
        ''' replaces the columns that an earlier instance's grid type refers to. Six COLUMN_
        ''' bookkeeping entries come first, followed by the data columns.
        ''' </summary>
        Friend Structure ClientAssetImport_TorviNo_ValidImportGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ImportID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property SerialNumber As GridColumn
            Public Shared Property AssetType As GridColumn
            Public Shared Property IsAdd As GridColumn
            Public Shared Property IsUpdate As GridColumn
        End Structure

        ''' <summary>
        ''' Column set for the invalid-rows grid. It shares the six COLUMN_ entries and the
        ''' ImportID, RowNo, SerialNumber and AssetType columns with the valid grid. It drops
        ''' TrafficLightID, IsAdd and IsUpdate, and adds two error-message columns and a button
        ''' column.
        ''' </summary>
        Friend Structure ClientAssetImport_TorviNo_InvalidImportGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property SerialNumber As GridColumn
            Public Shared Property AssetType As GridColumn
            Public Shared Property ErrorMessage As GridColumn
            Public Shared Property ShortErrorMessage As GridColumn
            Public Shared Property EditClientAssetImport_TorviNoButton As GridColumn
        End Structure

        'Purpose      : Initialise any NEW control instances for default
        Public Sub New(ByVal configuration As Configuration)

            ' Stored first because the last line of the constructor passes it to
            ' UseCustomKeyHandlers.
            _cfg = configuration

            ' Font sizes step down from 14 for the title, to 12 for the subtitle, to 8.25 for the
            ' user line.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Drawing.Color.White,
                .Caption = "Import TorviNo Limited Assets"
            }
            ' Given no caption here, so it shows nothing until other code assigns one.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Drawing.Color.Yellow
            }
            ' The caption is read from the current user once, at construction: display name, a
            ' spaced hyphen, then role. Later changes to the current user do not update it. With
            ' AutoSize off, the label keeps its given size and TopRight alignment places the text
            ' in the upper right of that box.
            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F),
                .ForeColor = Drawing.Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The Name given here is repeated as the second argument to the TabStrip constructor
            ' at the end of this method, so rename both together.
            ClientAssetImport_TorviNo_ValidImportTab = New Tab With {.Name = "ClientAssetImport_TorviNo_ValidImport", .Caption = "Valid Rows"}
            ClientAssetImport_TorviNo_ValidImportTab.ControlPermissions.SecurityGroup = "Import TorviNo Asset Owner Library"

            ' The literal "Import TorviNo Asset Owner Library" is repeated on both tabs, the
            ' discard and export buttons, every visible column and both grids. Changing the group
            ' means changing every copy.
            ClientAssetImport_TorviNo_InvalidImportTab = New Tab With {.Name = "ClientAssetImport_TorviNo_InvalidImport", .Caption = "Invalid Rows"}
            ClientAssetImport_TorviNo_InvalidImportTab.ControlPermissions.SecurityGroup = "Import TorviNo Asset Owner Library"


            ' An ampersand in a caption marks the next letter as the access key in the usual
            ' WinForms way. The five buttons use A, P, D, L and N, so a new caption should pick an
            ' unused letter. All five buttons share a height of 29.
            CommitImportButton = New Button With {.Caption = "Commit TorviNo &Asset Owner Library", .Name = "CommitImport", .Height = 29, .IsDataAction = True}
            CommitImportButton.ControlPermissions.SecurityGroup = "Asset Library"
            CancelImportButton = New Button With {.Caption = "Cancel Im&port", .Name = "CancelImport", .Height = 29, .IsDataAction = True}
            CancelImportButton.ControlPermissions.SecurityGroup = "Asset Library"

            DiscardInvalidRowsButton = New Button With {.Caption = "&Discard Invalid Row(s)", .Name = "DiscardInvalidRows", .Height = 29, .IsDataAction = True}
            DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Import TorviNo Asset Owner Library"
            ExportClientAssetImport_TorviNo_InvalidRowsButton = New Button With {.Caption = "Export Inva&lid Row(s) to Excel", .Name = "ExportClientAssetImport_TorviNo_InvalidRows", .Height = 29, .IsDataAction = False}
            ExportClientAssetImport_TorviNo_InvalidRowsButton.ControlPermissions.SecurityGroup = "Import TorviNo Asset Owner Library"
            ' Tied to the Clients security group, which is separate from both the import group and
            ' the Asset Library group.
            EditClientButton = New Button With {.Caption = "Clie&nt Details >>", .Name = "EditClient", .Height = 29, .IsDataAction = False}
            EditClientButton.ControlPermissions.SecurityGroup = "Clients"

            'Mapping grid 1

            'IMPORT / VALID TAB 

            ClientAssetImport_TorviNo_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ISVALID above and the COLUMN_ entries here and below are hidden text columns
            ' named with literals rather than data-layer field constants. Their arguments are
            ' identical, except for COLUMN_ERRORBUTTON.
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column with a numeric value (21) and a pinned position (Left),
            ' even though it is still Hidden.
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21,
                        Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' From here on, column names come from the data layer's field constants, so they
            ' follow any rename there. ImportID stays hidden, and the same IMPORTID constant is
            ' passed as the third argument when the grid is built.
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.ImportID = New GridColumn(ClientAssetImport_TorviNo_ValidImport.Fields.IMPORTID, ColumnType.Integer, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TrafficLightID exists only in the valid grid's structure and is hidden.
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.TrafficLightID = New GridColumn(ClientAssetImport_TorviNo_ValidImport.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The caption spans two lines through vbNewLine. The custom pattern
            ' "################0" prints at least one digit with no grouping separator, so 0 shows
            ' as 0 and 1234 as 1234. "d0" is the standard decimal integer format, which also turns
            ' 1234 into 1234.
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.RowNo = New GridColumn(ClientAssetImport_TorviNo_ValidImport.Fields.ROWNO, ColumnType.Integer, "Excel" & vbNewLine & "Row No", 60,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Visible and Read columns pass the import security group string in the argument slot
            ' just before ColumnSummaryType, while every Hidden column passes Nothing there.
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.SerialNumber = New GridColumn(ClientAssetImport_TorviNo_ValidImport.Fields.SERIALNUMBER, ColumnType.Text, "Serial Number", Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 250, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.AssetType = New GridColumn(ClientAssetImport_TorviNo_ValidImport.Fields.ASSETTYPE, ColumnType.Text, "Asset Type", Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 250, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Add? and Update? use the CheckBox column type and MiddleCenter alignment, unlike the
            ' text and integer columns around them.
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.IsAdd = New GridColumn(ClientAssetImport_TorviNo_ValidImport.Fields.ISADD, ColumnType.CheckBox, "Add?", 60,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_ValidImportGrid_Columns.IsUpdate = New GridColumn(ClientAssetImport_TorviNo_ValidImport.Fields.ISUPDATE, ColumnType.CheckBox, "Update?", 60,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Apart from its name, column type and key field, this grid's arguments differ from
            ' the invalid grid's in just one place: the third Boolean after PermissionType.Read is
            ' True here and False there.
            ClientAssetImport_TorviNo_ValidImportGrid = New Grid("ClientAssetImport_TorviNo_ValidImportGrid", GetType(ClientAssetImport_TorviNo_ValidImportGrid_Columns), ClientAssetImport_TorviNo_ValidImport.Fields.IMPORTID,
                            PermissionType.Read, False, False, True, False, False, False, "Import TorviNo Asset Owner Library",
                            False, Nothing, Nothing, Nothing, False, False)

            'IMPORT / INVALID TAB 

            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The invalid grid repeats the same hidden bookkeeping columns as separate GridColumn
            ' objects held in its own structure, so changing one grid's column does not affect the
            ' other.
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21,
                        Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Uses the invalid-import field constants, so a field renamed in only one of the two
            ' data-layer classes affects only this grid.
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.ImportID = New GridColumn(ClientAssetImport_TorviNo_InvalidImport.Fields.IMPORTID, ColumnType.Integer, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Kept identical to the valid grid's RowNo column, with the same two-line caption,
            ' right alignment and format strings. Change both together so the two tabs stay
            ' consistent.
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.RowNo = New GridColumn(ClientAssetImport_TorviNo_InvalidImport.Fields.ROWNO, ColumnType.Integer, "Excel" & vbNewLine & "Row No", 60,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.SerialNumber = New GridColumn(ClientAssetImport_TorviNo_InvalidImport.Fields.SERIALNUMBER, ColumnType.Text, "Serial Number", Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 250, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.AssetType = New GridColumn(ClientAssetImport_TorviNo_InvalidImport.Fields.ASSETTYPE, ColumnType.Text, "Asset Type", Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 250, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The full error message is Hidden, while ShortErrorMessage below is the visible
            ' "Error Message" column, so the complete text is held in a column without being
            ' displayed.
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(ClientAssetImport_TorviNo_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(ClientAssetImport_TorviNo_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing,
                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 103, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The only Button-type column. Its name is a literal combining the grid and column
            ' names rather than a data-layer field constant. It is pinned right, uses
            ' PermissionType.Read instead of View, and is the only column whose first Boolean
            ' argument is True.
            ClientAssetImport_TorviNo_InvalidImportGrid_Columns.EditClientAssetImport_TorviNoButton = New GridColumn("CLIENTASSETIMPORT_TORVINO_INVALIDIMPORTGRID_EDITCLIENTASSETIMPORT_TORVINOBUTTON", ColumnType.Button, "Error Details >>", 121,
                        Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "Import TorviNo Asset Owner Library",
                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ClientAssetImport_TorviNo_InvalidImportGrid = New Grid("ClientAssetImport_TorviNo_InvalidImportGrid", GetType(ClientAssetImport_TorviNo_InvalidImportGrid_Columns), ClientAssetImport_TorviNo_InvalidImport.Fields.IMPORTID,
                            PermissionType.Read, False, False, False, False, False, False,
                            "Import TorviNo Asset Owner Library",
                            False, Nothing, Nothing, Nothing, False, False)

            ' Built last because it takes both tab instances in a new list, valid first, plus the
            ' valid tab's Name as its second argument.
            Tabs = New TabStrip(New List(Of Tab)({ClientAssetImport_TorviNo_ValidImportTab, ClientAssetImport_TorviNo_InvalidImportTab}), "ClientAssetImport_TorviNo_ValidImport")
            ' Depends on _cfg, which is why the configuration is stored at the top of the
            ' constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class


End Namespace
