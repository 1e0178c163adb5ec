' Declares and builds, in one constructor, every control of a screen that shows imported rows
' split into a valid set and an invalid set: header labels, two tabs, four action buttons, two
' grids and their column definitions. Each control gets a caption, a name and a security group
' string, so permissions depend on those strings matching elsewhere. Column definitions live in
' Shared properties of two nested structures and are all assigned before each Grid is constructed,
' because the grid receives only the structure's Type. The tab strip is built last from the two
' finished tabs and takes its key handling from the configuration stored first. The remaining
' properties are plain screen state, such as client, owner and nullable flags, which start unset.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Domain
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI

Namespace UndoRepatAssetActionImport.Details
    ''' <summary>
    ''' Every control is created inside New, so a Fields instance is fully populated as soon as the
    ''' constructor returns; nothing here is created lazily or later.
    ''' </summary>
    Public Class Fields : Implements IFields
        ''' <summary>
        ''' Read only at the end of the constructor, where the tab strip is given its custom key
        ''' handlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            ' Must be stored before anything else, because the last step of this constructor,
            ' Tabs.UseCustomKeyHandlers, reads it.
            _cfg = configuration

            ' ReSharper disable InconsistentNaming
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Undo Repat Asset Action Import"
                }
            ' No caption is set here, unlike the title label, so whatever text it shows has to be
            ' assigned after construction.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
                }
            ' The caption is formatted once, as "DisplayName - UserRole", from the current user at
            ' construction time, so a later change of user or role does not update it.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = String.Format("{0} - {1}", WFSV.CurrentUser.DisplayName, WFSV.CurrentUser.UserRole),
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
                }

            ' The Name given here is repeated as a literal in the TabStrip call at the end of the
            ' constructor; renaming the tab means changing both strings.
            UndoRepatAssetAction_ValidImportTab = New Tab With {.Name = "UndoRepatAssetAction_ValidImport", .Caption = "Valid Rows"}
            ' The same security group string recurs on both tabs, the discard and export buttons,
            ' both grids and every visible column; changing it in one place but not the others
            ' splits those controls across different permissions.
            UndoRepatAssetAction_ValidImportTab.ControlPermissions.SecurityGroup = "Repat Asset Action Decison Undo"

            UndoRepatAssetAction_InvalidImportTab = New Tab With {.Name = "UndoRepatAssetAction_InvalidImport", .Caption = "Invalid Rows"}
            UndoRepatAssetAction_InvalidImportTab.ControlPermissions.SecurityGroup = "Repat Asset Action Decison Undo"

            ' The ampersand marks the access-key letter in the caption, as in the other three
            ' button captions.
            CommitImportButton = New Button With {.Caption = "Con&firm Import", .Name = "CommitImport", .Height = 29, .IsDataAction = True}
            ' Confirm and cancel are tied to "Asset Repatriation", not to the group used by the
            ' tabs and grids, so a user can hold rights to one set of controls without the other.
            CommitImportButton.ControlPermissions.SecurityGroup = "Asset Repatriation"

            CancelImportButton = New Button With {.Caption = "Cance&l Import", .Name = "CancelImport", .Height = 29, .IsDataAction = True}
            CancelImportButton.ControlPermissions.SecurityGroup = "Asset Repatriation"

            ' Three buttons set IsDataAction to True; the export button below is the only one that
            ' sets it to False.
            DiscardInvalidRowsButton = New Button With {.Caption = "&Discard Invalid Row(s)", .Name = "DiscardInvalidRows", .Height = 29, .IsDataAction = True}
            DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Repat Asset Action Decison Undo"

            ExportUndoRepatAssetActionImportButton = New Button With {.Caption = "E&xport Invalid Row(s) to Excel", .Name = "ExportUndoRepatAssetActionImport", .Height = 29, .IsDataAction = False}
            ExportUndoRepatAssetActionImportButton.ControlPermissions.SecurityGroup = "Repat Asset Action Decison Undo"

            ' The six COLUMN_ entries are text columns with no caption and Unrestricted
            ' permission, and they are declared the same way in both grids. Because these are
            ' Shared properties, every new Fields instance overwrites them, so all instances end
            ' up referring to the GridColumn objects created most recently.
            UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other five COLUMN_ entries, this one passes 21 as its fourth argument and
            ' is pinned left.
            UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The name comes from the Silos field constant rather than a literal, so it follows
            ' the data field name; it is numeric and has no caption, like the import ID column
            ' below.
            UndoRepatAssetAction_ValidImportGrid_Columns.OwnerClientID = New GridColumn(Silos.UndoRepatAssetAction_ValidImport.Fields.OWNERCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_ValidImportGrid_Columns.UndoRepatAssetActionImportID = New GridColumn(Silos.UndoRepatAssetAction_ValidImport.Fields.UNDOREPATASSETACTIONIMPORTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The vbNewLine splits the header into two lines, "Excel" over "Row No". The column is
            ' pinned left and right aligned, and the two format strings both describe a whole
            ' number with no decimals and no group separators.
            UndoRepatAssetAction_ValidImportGrid_Columns.RowNo = New GridColumn(Silos.UndoRepatAssetAction_ValidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbNewLine & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ColumnAccess, False, False, False, False, Nothing, Nothing, Nothing, "Repat Asset Action Decison Undo", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Separator names carry a numeric suffix that differs between the two grids, which
            ' keeps the member names distinct; it is pinned left like RowNo, so the two stay
            ' together when the grid scrolls horizontally.
            UndoRepatAssetAction_ValidImportGrid_Columns.PostSeparator134788 = New GridColumn("PostSeparator134788", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ColumnAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The eleventh argument holds a number only on visible text columns: 25 here, 35 and
            ' 50 on the next two, and 103 on the short error message in the invalid grid; hidden
            ' columns pass Nothing.
            UndoRepatAssetAction_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(Silos.UndoRepatAssetAction_ValidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ColumnAccess, False, False, False, False, 25, Nothing, Nothing, "Repat Asset Action Decison Undo", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These two "Current" columns exist only in the valid-row grid; the invalid-row grid
            ' shows error message columns in their place.
            UndoRepatAssetAction_ValidImportGrid_Columns.RepatAssetDecisionName = New GridColumn(Silos.UndoRepatAssetAction_ValidImport.Fields.REPATASSETDECISIONNAME, ColumnType.Text, "Current" & vbNewLine & "Decision", Nothing, PinnedColumnPosition.None, PermissionType.ColumnAccess, False, False, False, False, 35, Nothing, Nothing, "Repat Asset Action Decison Undo", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_ValidImportGrid_Columns.AssetStatusName = New GridColumn(Silos.UndoRepatAssetAction_ValidImport.Fields.ASSETSTATUSNAME, ColumnType.Text, "Current" & vbNewLine & "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.ColumnAccess, False, False, False, False, 50, Nothing, Nothing, "Repat Asset Action Decison Undo", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ReSharper restore InconsistentNaming
            UndoRepatAssetAction_ValidImportGrid = New Grid("UndoRepatAssetAction_ValidImportGrid", GetType(UndoRepatAssetAction_ValidImportGrid_Columns), Silos.UndoRepatAssetAction_ValidImport.Fields.UNDOREPATASSETACTIONIMPORTID, PermissionType.ControlAccess, False, False, False, False, False, False, "Repat Asset Action Decison Undo", False, Nothing, Nothing, Nothing, False, False)

            ' ReSharper disable InconsistentNaming
            UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here on the invalid-row columns take their field names from
            ' Silos.UndoRepatAssetAction_InvalidImport rather than the valid-import constants, so
            ' each grid refers to its own set of field names.
            UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.OwnerClientID = New GridColumn(Silos.UndoRepatAssetAction_InvalidImport.Fields.OWNERCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.UndoRepatAssetActionImportID = New GridColumn(Silos.UndoRepatAssetAction_InvalidImport.Fields.UNDOREPATASSETACTIONIMPORTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.RowNo = New GridColumn(Silos.UndoRepatAssetAction_InvalidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbNewLine & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ColumnAccess, False, False, False, False, Nothing, Nothing, Nothing, "Repat Asset Action Decison Undo", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The suffix here differs from the one on the valid grid's separator; each structure
            ' declares its own member name.
            UndoRepatAssetAction_InvalidImportGrid_Columns.PostSeparator134794 = New GridColumn("PostSeparator134794", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ColumnAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(Silos.UndoRepatAssetAction_InvalidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ColumnAccess, False, False, False, False, 25, Nothing, Nothing, "Repat Asset Action Decison Undo", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The short message is the visible error column, with a caption and the security
            ' group, while the full ErrorMessage on the next line has no caption and Unrestricted
            ' permission, like the other hidden columns.
            UndoRepatAssetAction_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(Silos.UndoRepatAssetAction_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.ColumnAccess, False, False, False, False, 103, Nothing, Nothing, "Repat Asset Action Decison Undo", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            UndoRepatAssetAction_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(Silos.UndoRepatAssetAction_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Unrestricted, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only Button column and the only one pinned right. Its name is a literal
            ' made from the grid and column names instead of a Silos field, and it is the only
            ' column that passes True as its seventh argument, using ControlAccess like the grids
            ' themselves.
            UndoRepatAssetAction_InvalidImportGrid_Columns.EditUndoRepatAssetActionButton = New GridColumn("UNDOREPATASSETACTION_INVALIDIMPORTGRID_EDITUNDOREPATASSETACTIONBUTTON", ColumnType.Button,
                "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.ControlAccess, True, False, False, False, Nothing, Nothing, Nothing, "Repat Asset Action Decison Undo", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ReSharper restore InconsistentNaming
            UndoRepatAssetAction_InvalidImportGrid = New Grid("UndoRepatAssetAction_InvalidImportGrid", GetType(UndoRepatAssetAction_InvalidImportGrid_Columns), Silos.UndoRepatAssetAction_InvalidImport.Fields.UNDOREPATASSETACTIONIMPORTID, PermissionType.ControlAccess, False, False, False, False, False, False, "Repat Asset Action Decison Undo", False, Nothing, Nothing, Nothing, False, False)

            ' Both tabs must already exist when the strip is built; the final argument matches the
            ' Name of the valid-rows tab. UseCustomKeyHandlers is called only after the strip
            ' exists, with the configuration stored at the start.
            Tabs = New TabStrip(New List(Of Tab) From {UndoRepatAssetAction_ValidImportTab,
                UndoRepatAssetAction_InvalidImportTab}, "UndoRepatAssetAction_ValidImport")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Defaults to a fixed screen identifier; the type is nullable, so callers can clear it to
        ''' Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 6031
        ''' <summary>
        ''' Set only once the two tab properties below have been assigned in the constructor.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property UndoRepatAssetAction_ValidImportTab As Tab
        Public Property UndoRepatAssetAction_InvalidImportTab As Tab
        Public Property CommitImportButton As Button
        Public Property CancelImportButton As Button
        Public Property DiscardInvalidRowsButton As Button
        Public Property ExportUndoRepatAssetActionImportButton As Button
        ''' <summary>
        ''' The client and owner properties start as Nothing and are not set anywhere in this class.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ClientName As String = Nothing
        ''' <summary>
        ''' These three flags are nullable Booleans starting at Nothing, so code that reads them has
        ''' to handle an unset third state besides True and False.
        ''' </summary>
        Public Property HasNoUndoRepatAssetActionImport As Boolean? = Nothing
        Public Property HasUndoRepatAssetActionImport_InvalidImport As Boolean? = Nothing
        Public Property HasUndoRepatAssetActionImport_ValidImport As Boolean? = Nothing
        Public Property OwnerClientID As Integer? = Nothing
        ''' <summary>
        ''' Both grids are built in the constructor from their column structures; assigning a new
        ''' Grid later does not update the Shared column properties.
        ''' </summary>
        Public Property UndoRepatAssetAction_ValidImportGrid As Grid
        Public Property UndoRepatAssetAction_InvalidImportGrid As Grid

        ''' <summary>
        ''' Holds only Shared properties, so values live on the type rather than on any instance,
        ''' and the grid is given GetType of this structure instead of an object. Friend keeps it
        ''' inside the assembly.
        ''' </summary>
        Friend Structure UndoRepatAssetAction_ValidImportGrid_Columns
            ''' <summary>
            ''' The six COLUMN_ members are identical in both structures; the data-bound members
            ''' below them differ.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Owner and import ID are the data columns without captions; the import ID field is
            ''' also the one passed to each Grid constructor.
            ''' </summary>
            Public Shared Property OwnerClientID As GridColumn
            Public Shared Property UndoRepatAssetActionImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            ''' <summary>
            ''' The member name must match the suffixed name assigned in the constructor exactly.
            ''' </summary>
            Public Shared Property PostSeparator134788 As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            ''' <summary>
            ''' These two members exist only here; the invalid structure has the error message and
            ''' button members instead.
            ''' </summary>
            Public Shared Property RepatAssetDecisionName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
        End Structure

        ''' <summary>
        ''' Same layout as the valid structure up to AssetSerialNo, then error message columns and a
        ''' button column in place of the two "Current" columns.
        ''' </summary>
        Friend Structure UndoRepatAssetAction_InvalidImportGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property OwnerClientID As GridColumn
            Public Shared Property UndoRepatAssetActionImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            ''' <summary>
            ''' Suffix differs from the valid structure's separator; keep it in step with the
            ''' assignment in the constructor.
            ''' </summary>
            Public Shared Property PostSeparator134794 As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            ''' <summary>
            ''' Both message members must be assigned before the invalid grid is constructed, like
            ''' every other member of this structure.
            ''' </summary>
            Public Shared Property ShortErrorMessage As GridColumn
            Public Shared Property ErrorMessage As GridColumn
            ''' <summary>
            ''' Holds the Button column pinned right; it has no Silos field behind it, unlike the
            ''' data-bound members.
            ''' </summary>
            Public Shared Property EditUndoRepatAssetActionButton As GridColumn
        End Structure

    End Class
End Namespace
