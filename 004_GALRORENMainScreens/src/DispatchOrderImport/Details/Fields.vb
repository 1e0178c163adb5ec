' Builds the controls for a dispatch-order import screen and holds them in public properties, for
' the screen that uses this class through IFields. The constructor does all the work in one pass:
' it creates the header labels, then two tabs for valid and invalid rows, then five action
' buttons, then the column sets and grids for each tab, and finally a tab strip over both tabs.
' The order matters because the tab strip needs both tabs, and each grid is given its column
' structure's type only after that structure's shared columns are set. The column structures are
' Shared, so every new instance overwrites the same column objects.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports D = GALROREN.Common.DAL.Silos
Imports GALROREN.Common

Namespace DispatchOrderImport.Details
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Kept from the constructor argument, but used only once, when the tab strip's key
        ''' handlers are set up at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stays Nothing until the last steps of the constructor, so anything that reads it during
        ''' construction sees no strip.
        ''' </summary>
        Public Property Tabs As TabStrip
        ''' <summary>Header panel title label.</summary>
        Public Property HeaderPanelTitleLabel As Label

        ''' <summary>Header panel sub-title label.</summary>
        Public Property HeaderPanelSubTitleLabel As Label

        ''' <summary>Header panel user information label.</summary>
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' A nullable screen identifier with a fixed default that callers may overwrite; nothing in
        ''' this class reads it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5639

        ''' <summary>
        ''' Both tabs are restricted to the "Dispatch Approval" security group, and each tab's Name
        ''' must match the strings the tab strip is given.
        ''' </summary>
        Public Property DispatchOrder_ValidImportTab As Tab
        Public Property DispatchOrder_InvalidImportTab As Tab

        ' Actions
        Public Property CommitImportButton As Button
        ''' <summary>
        ''' The constructor gives all five buttons the same height of 29. Only commit, cancel and
        ''' discard are marked as data actions.
        ''' </summary>
        Public Property CancelImportButton As Button
        Public Property DiscardInvalidRowsButton As Button
        Public Property ExportDispatchOrderImportButton As Button
        Public Property EditDispatchOrderButton As Button

        ' Hidden Fields
        Public Property DispatchOrderID As Integer? = Nothing

        ' Text Fields
        Public Property HasInvalidImport As Boolean? = Nothing
        ''' <summary>
        ''' These nullable flags start as Nothing, which is distinct from False, so code that reads
        ''' them must handle the "not yet known" case. Nothing in this class ever sets them.
        ''' </summary>
        Public Property HasNoDispatchOrderImport As Boolean? = Nothing
        Public Property HasValidImport As Boolean? = Nothing
        ''' <summary>
        ''' Starts as Nothing. The subtitle label built in the constructor gets no caption here, so
        ''' this text has to be applied to it elsewhere before anything shows.
        ''' </summary>
        Public Property SubtitleText As String = Nothing

        ' Grids
        Public Property DispatchOrder_ValidImportGrid As Grid
        ''' <summary>
        ''' Column definitions for the valid-rows grid, held as Shared properties. There is one set
        ''' for the whole application rather than one per Fields instance, so building a second
        ''' Fields replaces the columns the first one created.
        ''' </summary>
        Friend Structure DispatchOrder_ValidImportGrid_Columns
            ''' <summary>
            ''' The COLUMN_ entries are named with NameOf, so each column's name is the property
            ''' name itself, for example "COLUMN_ISVALID". The data columns use field-name constants
            ''' from the data layer instead.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property DispatchOrderID As GridColumn
            Public Shared Property DispatchOrderImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
        End Structure
        Public Property DispatchOrder_InvalidImportGrid As Grid
        ''' <summary>
        ''' Holds the same ten columns as the valid-rows set, plus a short error text, a full error
        ''' text and a button column for opening error details.
        ''' </summary>
        Friend Structure DispatchOrder_InvalidImportGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property DispatchOrderID As GridColumn
            Public Shared Property DispatchOrderImportID As GridColumn
            Public Shared Property RowNo As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property ShortErrorMessage As GridColumn
            Public Shared Property ErrorMessage As GridColumn
            Public Shared Property EditDispatchOrderImportButton As GridColumn
        End Structure

        ''' <summary>Constructor for Fields class. </summary>
        Public Sub New(configuration As Configuration)

            ' Stored first, though nothing reads it until the tab strip is configured at the end.
            _cfg = configuration

            ' Modifying Labels in Header Panel (DONE BELOW)
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Dispatch Order Import"
            }

            ' Created without a caption. Only its font (12 rather than the title's 14) and yellow
            ' colour are fixed here.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' The caption is built once at construction by joining the current user's display name
            ' and role with " - ". If the current user changes later, the label keeps the old
            ' text. AutoSize is off, so the text is right-aligned inside whatever width the label
            ' is given.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The name "DispatchOrder_ValidImport" is also passed to the TabStrip constructor at
            ' the end, so both places must change together.
            DispatchOrder_ValidImportTab = New Tab With {.Name = "DispatchOrder_ValidImport",
                .Caption = "Valid Rows"
            }
            DispatchOrder_ValidImportTab.ControlPermissions.SecurityGroup = "Dispatch Approval"

            DispatchOrder_InvalidImportTab = New Tab With {.Name = "DispatchOrder_InvalidImport",
                .Caption = "Invalid Rows"
            }
            DispatchOrder_InvalidImportTab.ControlPermissions.SecurityGroup = "Dispatch Approval"

            ' The letter after each & follows the WinForms access-key convention. Across the five
            ' buttons the letters are d, l, n, a and p, all different, so a new button needs a
            ' letter not already used. Commit, cancel and edit use the "Dispatch Order Detail"
            ' group, and discard and export use "Dispatch Approval".
            CommitImportButton = New Button() With {
                .Caption = "A&dd Assets to Order",
                .Name = "CommitImport",
                .Height = 29,
                .IsDataAction = True
            }
            CommitImportButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"

            CancelImportButton = New Button() With {
                .Caption = "Cance&l Import",
                .Name = "CancelImport",
                .Height = 29,
                .IsDataAction = True
            }
            CancelImportButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"

            DiscardInvalidRowsButton = New Button() With {
                .Caption = "Discard I&nvalid Row(s)",
                .Name = "DiscardInvalidRows",
                .Height = 29,
                .IsDataAction = True
            }
            DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Dispatch Approval"

            ' Not marked as a data action, unlike commit, cancel and discard.
            ExportDispatchOrderImportButton = New Button() With {
                .Caption = "Export Inv&alid Assets to Excel",
                .Name = "ExportDispatchOrderImport",
                .Height = 29,
                .IsDataAction = False
            }
            ExportDispatchOrderImportButton.ControlPermissions.SecurityGroup = "Dispatch Approval"

            EditDispatchOrderButton = New Button() With {
                .Caption = "Dis&patch Order >>",
                .Name = "EditDispatchOrder",
                .Height = 29,
                .IsDataAction = False
            }
            EditDispatchOrderButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"


            ' Grids
            DispatchOrder_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn(NameOf(DispatchOrder_ValidImportGrid_Columns.COLUMN_ISVALID), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn(NameOf(DispatchOrder_ValidImportGrid_Columns.COLUMN_HASCHANGED), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn(NameOf(DispatchOrder_ValidImportGrid_Columns.COLUMN_ISDELETED), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn(NameOf(DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORFLAG), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn(NameOf(DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORBUTTON), ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn(NameOf(DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORTEXT), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two ID columns are Number columns named by data-layer field constants. Like the
            ' COLUMN_ entries, they have no caption and PermissionType.None.
            DispatchOrder_ValidImportGrid_Columns.DispatchOrderID = New GridColumn(D.DispatchOrder_ValidImport.Fields.DISPATCHORDERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_ValidImportGrid_Columns.DispatchOrderImportID = New GridColumn(D.DispatchOrder_ValidImport.Fields.DISPATCHORDERIMPORTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The vbCrLf splits the caption into "Excel" and "Row No" on two lines, to fit the
            ' 60-wide column, and the values are right-aligned. Both format strings print whole
            ' numbers only: "d0" is the standard integer format, and the custom pattern's final 0
            ' always shows at least one digit, so row 7 shows "7".
            DispatchOrder_ValidImportGrid_Columns.RowNo = New GridColumn(D.DispatchOrder_ValidImport.Fields.ROWNO, ColumnType.Number, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite,
                False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Captioned "Serial No" and ReadWrite. It carries 25 in the slot where the error-text
            ' column later carries 103, and uses the same "Dispatch Approval" string that gates
            ' the tabs.
            DispatchOrder_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(D.DispatchOrder_ValidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite,
                False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid gets its name through NameOf and the structure's type rather than a list of
            ' columns, so every shared column above must already be assigned. The third argument
            ' is the same import-ID field constant behind the DispatchOrderImportID column. The
            ' grid itself is Read even though some of its columns are ReadWrite.
            DispatchOrder_ValidImportGrid = New Grid(NameOf(DispatchOrder_ValidImportGrid),
                                   GetType(DispatchOrder_ValidImportGrid_Columns),
                                   D.DispatchOrder_ValidImport.Fields.DISPATCHORDERIMPORTID,
                                   PermissionType.Read,
                                   False, False, False, False, False, False,
                                   "Dispatch Approval",
                                   False, Nothing, Nothing, Nothing, False, False)

            ' Grids
            DispatchOrder_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn(NameOf(DispatchOrder_InvalidImportGrid_Columns.COLUMN_ISVALID), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn(NameOf(DispatchOrder_InvalidImportGrid_Columns.COLUMN_HASCHANGED), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn(NameOf(DispatchOrder_InvalidImportGrid_Columns.COLUMN_ISDELETED), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn(NameOf(DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORFLAG), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn(NameOf(DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON), ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn(NameOf(DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORTEXT), ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here the field constants come from the invalid-import source rather than the
            ' valid one, so each grid binds to its own set of fields even where the column names
            ' match.
            DispatchOrder_InvalidImportGrid_Columns.DispatchOrderID = New GridColumn(D.DispatchOrder_InvalidImport.Fields.DISPATCHORDERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_InvalidImportGrid_Columns.DispatchOrderImportID = New GridColumn(D.DispatchOrder_InvalidImport.Fields.DISPATCHORDERIMPORTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_InvalidImportGrid_Columns.RowNo = New GridColumn(D.DispatchOrder_InvalidImport.Fields.ROWNO, ColumnType.Number, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite,
                False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            DispatchOrder_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(D.DispatchOrder_InvalidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite,
                False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The short error text is the column captioned "Error Message", while the full
            ' ErrorMessage column below has no caption and PermissionType.None.
            DispatchOrder_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(D.DispatchOrder_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite,
                False, False, False, False, 103, Nothing, Nothing, "Dispatch Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchOrder_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(D.DispatchOrder_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The name is a literal string, not NameOf or a field constant, so it differs from the
            ' property name, and any lookup by name must use this exact string. It is the only
            ' Button-type column and the only column whose first Boolean is True. It is pinned
            ' right at width 121, so it stays opposite the left-pinned error button.
            DispatchOrder_InvalidImportGrid_Columns.EditDispatchOrderImportButton = New GridColumn("DISPATCHORDER_INVALIDIMPORTGRID_EDITDISPATCHORDERIMPORTBUTTON", ColumnType.Button, "Error Details >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read,
                True, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Built the same way as the valid-rows grid, but from the invalid-rows column
            ' structure and the invalid-import key field.
            DispatchOrder_InvalidImportGrid = New Grid(NameOf(DispatchOrder_InvalidImportGrid),
                                   GetType(DispatchOrder_InvalidImportGrid_Columns),
                                   D.DispatchOrder_InvalidImport.Fields.DISPATCHORDERIMPORTID,
                                   PermissionType.Read,
                                   False, False, False, False, False, False,
                                   "Dispatch Approval",
                                   False, Nothing, Nothing, Nothing, False, False)


            ' Must come after both tabs exist. The list order puts valid rows first, and the
            ' second argument repeats the valid tab's Name.
            Tabs = New TabStrip(New List(Of Tab)({DispatchOrder_ValidImportTab, DispatchOrder_InvalidImportTab}), "DispatchOrder_ValidImport")
            ' Uses the stored configuration, and needs the strip just created, so it has to stay
            ' the last step.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
