' Builds, once in its constructor, the controls for a screen that reviews an imported batch of
' stocktake asset audit rows. It creates header labels, a two-tab strip for valid and invalid
' rows, four action buttons and two grids. Each grid's columns are assigned to shared properties
' of a nested structure before the grid is built from that structure's type. Because those column
' properties are Shared, every Fields instance writes the same slots, so building a second
' instance replaces the column objects the first instance's grids were given. Flag, stocktake and
' report properties are not set here.
Imports GALROREN.Common.DAL.Factories
Imports RalnoRo.Database.Enums
Imports RalnoRo.WinForms.Appenders
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Context
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Tools
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Reports

Namespace StocktakeAssetAudit.Details

    ''' <summary>
    ''' Exposes every screen element as a public property through IFields. Only AppScreenID and the
    ''' Nothing defaults come from initializers; the labels, tabs, buttons and grids exist only
    ''' after New has run.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Only the tab strip's key-handler setup reads this in the code shown, and ReadOnly keeps
        ''' it fixed after construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Steps run top to bottom: labels, then tabs, then buttons, then the column sets each
        ''' followed by its grid, and last the tab strip that needs both tabs already built.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            ' The title caption is fixed text in 14 point, while the subtitle below gets a font
            ' and yellow colour but no caption, so it stays empty until other code fills it.
            HeaderPanelTitleLabel = New Label With {
                 .Font = StyleHelper.GetFont(14, False, False),
                 .ForeColor = Color.White,
                 .Caption = "Stocktake Asset Audit Import"
            }
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The interpolated caption is evaluated once, here, so a later change to
            ' WFSV.CurrentUser is not reflected unless Caption is reassigned.
            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}",
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }
            ' Each tab's Name must stay in step with the string passed to the TabStrip at the end
            ' of the constructor.
            StocktakeAssetAudit_ValidImportTab = New Tab() With {
                .Name = "StocktakeAssetAudit_ValidImport",
                .Caption = "Valid Rows"
            }
            ' Every tab and button in this class uses the same "Stocktake" security group, so
            ' changing access for one element means editing each assignment separately.
            StocktakeAssetAudit_ValidImportTab.ControlPermissions.SecurityGroup = "Stocktake"

            StocktakeAssetAudit_InvalidImportTab = New Tab() With {
                .Name = "StocktakeAssetAudit_InvalidImport",
                .Caption = "Invalid Rows"
            }
            StocktakeAssetAudit_InvalidImportTab.ControlPermissions.SecurityGroup = "Stocktake"

            ' Under the WinForms convention, the ampersand in each caption marks the access
            ' letter, and the four buttons use different letters (f, l, D, x).
            CommitImportButton = New Button() With {
                .Caption = "Con&firm Import",
                .Name = "CommitImport",
                .Height = 29,
                .IsDataAction = True
                }
            CommitImportButton.ControlPermissions.SecurityGroup = "Stocktake"

            CancelImportButton = New Button() With {
                .Caption = "Cance&l Import",
                .Name = "CancelImport",
                .Height = 29,
                .IsDataAction = True
            }
            CancelImportButton.ControlPermissions.SecurityGroup = "Stocktake"

            DiscardInvalidRowsButton = New Button() With {
                .Caption = "&Discard Invalid Row(s)",
                .Name = "DiscardInvalidRows",
                .Height = 29,
                .IsDataAction = True
            }
            DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Stocktake"

            ' This is the only button built with IsDataAction False; the other three set it True.
            ExportStocktakeAssetAudit_InvalidImportButton = New Button() With {
                .Caption = "E&xport Invalid Row(s) to Excel",
                .Name = "ExportStocktakeAssetAudit_InvalidImport",
                .Height = 29,
                .IsDataAction = False
            }
            ExportStocktakeAssetAudit_InvalidImportButton.ControlPermissions.SecurityGroup = "Stocktake"

            ' The six COLUMN_ bookkeeping columns use literal names rather than silo field
            ' constants and are all PermissionType.Hidden. The same six are repeated with
            ' identical arguments for the invalid grid.
            StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other bookkeeping columns, the error button column passes 21 in the
            ' fourth argument and pins to the left.
            StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns take their names from the ValidImport silo's field constants. The
            ' invalid grid uses the InvalidImport silo's constants, so each grid stays tied to its
            ' own data source.
            StocktakeAssetAudit_ValidImportGrid_Columns.StocktakeAssetAuditImportID = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_ValidImport.Fields.STOCKTAKEASSETAUDITIMPORTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_ValidImportGrid_Columns.StocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_ValidImport.Fields.STOCKTAKEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The caption joins two strings with vbCrLf, giving the two-line header "Excel" over
            ' "Row No". The numeric format "################0" and "d0" both show whole numbers
            ' with no decimals. In this grid RowNo is not pinned.
            StocktakeAssetAudit_ValidImportGrid_Columns.RowNo = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_ValidImport.Fields.ROWNO, ColumnType.Integer, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The separator's string name must match its structure property name, and the numeric
            ' suffix differs from the invalid grid's separator.
            StocktakeAssetAudit_ValidImportGrid_Columns.PostSeparator130847 = New GridColumn("PostSeparator130847", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Only RowNo and AssetSerialNo are visible to the user in the valid grid; both are
            ' ReadOnly and both carry the "Stocktake" group.
            StocktakeAssetAudit_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_ValidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The third argument is the same import ID field constant used for the hidden
            ' StocktakeAssetAuditImportID column. GetType hands the grid the nested structure
            ' whose shared column properties were filled just above, which is why those
            ' assignments must come first.
            StocktakeAssetAudit_ValidImportGrid = New Grid("StocktakeAssetAudit_ValidImportGrid", GetType(StocktakeAssetAudit_ValidImportGrid_Columns), GALROREN.Common.DAL.Silos.StocktakeAssetAudit_ValidImport.Fields.STOCKTAKEASSETAUDITIMPORTID, PermissionType.Edit, False, False, False, False, False, False, "Stocktake", False, Nothing, Nothing, Nothing, False, False)

            ' This grid's column set starts with the same hidden bookkeeping columns as the valid
            ' grid but draws its field names from the InvalidImport silo.
            StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.StocktakeAssetAuditImportID = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.STOCKTAKEASSETAUDITIMPORTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.StocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.STOCKTAKEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Here RowNo and its separator are pinned Left, whereas in the valid grid both are
            ' PinnedColumnPosition.None.
            StocktakeAssetAudit_InvalidImportGrid_Columns.RowNo = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.ROWNO, ColumnType.Integer, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.PostSeparator130852 = New GridColumn("PostSeparator130852", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Only the short message is visible (ReadOnly, with 103 in the argument where
            ' AssetSerialNo has 25); the full ErrorMessage on the next line is Hidden.
            StocktakeAssetAudit_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StocktakeAssetAudit_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(GALROREN.Common.DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column with PermissionType.Edit and a True seventh argument is a Button
            ' column pinned Right at width argument 121. Its literal name combines the grid and
            ' column names in upper case, unlike the property name it is stored under.
            StocktakeAssetAudit_InvalidImportGrid_Columns.EditStocktakeAssetAuditButton = New GridColumn("STOCKTAKEASSETAUDIT_INVALIDIMPORTGRID_EDITSTOCKTAKEASSETAUDITBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This grid is built the same way as the valid grid, keyed on the InvalidImport silo's
            ' import ID constant and given the invalid column structure type.
            StocktakeAssetAudit_InvalidImportGrid = New Grid("StocktakeAssetAudit_InvalidImportGrid", GetType(StocktakeAssetAudit_InvalidImportGrid_Columns), GALROREN.Common.DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.STOCKTAKEASSETAUDITIMPORTID, PermissionType.Edit, False, False, False, False, False, False, "Stocktake", False, Nothing, Nothing, Nothing, False, False)

            ' // Automatically bind the tabs.
            Tabs = New TabStrip(New List(Of Tab) From {StocktakeAssetAudit_ValidImportTab, StocktakeAssetAudit_InvalidImportTab}, "StocktakeAssetAudit_ValidImport")

            '' // Be sure to enable the CustomKeyHandler so we can set focus to KeyDown/Up.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
        Public Property HeaderPanelTitleLabel As Label

        ''' <summary>
        ''' Holds the subtitle label, which the constructor creates without a caption.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' Nullable and preset by its initializer, not by the constructor, so any caller can read
        ''' it before or after New without change.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5816 ' // ManageStocktakeAssetAuditImport

        Public Property Tabs As TabStrip

        Public Property StocktakeAssetAudit_ValidImportTab As Tab

        Public Property StocktakeAssetAudit_InvalidImportTab As Tab

        ''' <summary>
        ''' The constructor never assigns this, so it stays Nothing until other code sets it, and
        ''' any use before then must allow for that.
        ''' </summary>
        Public Property StocktakeAssetAudit_InvalidImportReport_TabReport As StocktakeAssetAudit_InvalidImport.Excel.Report

        Public Property CommitImportButton As Button

        Public Property CancelImportButton As Button

        Public Property DiscardInvalidRowsButton As Button

        Public Property ExportStocktakeAssetAudit_InvalidImportButton As Button

        ''' <summary>
        ''' These three flags are Boolean? starting at Nothing, which lets callers tell "never set"
        ''' apart from an explicit False.
        ''' </summary>
        Public Property HasNoStocktakeAssetAuditImport As Boolean? = Nothing

        Public Property HasStocktakeAssetAuditImport_InvalidImport As Boolean? = Nothing

        Public Property HasStocktakeAssetAuditImport_ValidImport As Boolean? = Nothing

        ''' <summary>
        ''' Starts as Nothing and is never assigned by the constructor, so code reading it must
        ''' handle the Nothing case.
        ''' </summary>
        Public Property StocktakeID As Integer? = Nothing

        ''' <summary>
        ''' Like StocktakeID, this starts as Nothing and is not filled in by the constructor.
        ''' </summary>
        Public Property StocktakeRef As String = Nothing

        Public Property StocktakeAssetAudit_ValidImportGrid As Grid

        ''' <summary>
        ''' Friend structure used only as a holder of Shared column properties. Its type, not an
        ''' instance, is passed to the valid grid, so each property here must be assigned in the
        ''' constructor before that grid is created.
        ''' </summary>
        Friend Structure StocktakeAssetAudit_ValidImportGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn

            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property StocktakeAssetAuditImportID As GridColumn

            Public Shared Property StocktakeID As GridColumn

            Public Shared Property RowNo As GridColumn

            ''' <summary>
            ''' Keep this property name in step with the literal "PostSeparator130847" used when the
            ''' column is built.
            ''' </summary>
            Public Shared Property PostSeparator130847 As GridColumn

            Public Shared Property AssetSerialNo As GridColumn

        End Structure

        Public Property StocktakeAssetAudit_InvalidImportGrid As Grid

        ''' <summary>
        ''' The invalid grid's column holder has the same pattern as the valid one plus
        ''' ShortErrorMessage, ErrorMessage and the button column. Adding a column means declaring
        ''' it here and assigning it in the constructor before the invalid grid is built.
        ''' </summary>
        Friend Structure StocktakeAssetAudit_InvalidImportGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn

            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property StocktakeAssetAuditImportID As GridColumn

            Public Shared Property StocktakeID As GridColumn

            Public Shared Property RowNo As GridColumn

            ''' <summary>
            ''' Keep this property name in step with the literal "PostSeparator130852" used when the
            ''' column is built; the suffix differs from the valid grid's separator.
            ''' </summary>
            Public Shared Property PostSeparator130852 As GridColumn

            Public Shared Property AssetSerialNo As GridColumn

            Public Shared Property ShortErrorMessage As GridColumn

            Public Shared Property ErrorMessage As GridColumn

            ''' <summary>
            ''' Stored under a short property name, but the GridColumn itself is built with the long
            ''' upper-case literal name, so a rename must update both.
            ''' </summary>
            Public Shared Property EditStocktakeAssetAuditButton As GridColumn
        End Structure

    End Class
End Namespace
