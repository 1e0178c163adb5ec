' Sets up the controls for a screen that reviews imported foreign asset actions: header labels, a
' tab each for valid and invalid rows, four action buttons, and two read-only grids. The
' constructor builds everything in a fixed order. It creates the labels, then the tabs and
' buttons, then each grid's columns followed by the grid itself, and finally the tab strip that
' joins the two tabs. Column definitions live in Shared fields of two nested structures, and each
' grid is given its structure's type. The security group "Foreign Asset Handling" is attached to
' every tab, button and grid, and to each column that has a caption. The client, consignment and
' flag properties only get their declared defaults here.
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings.WFSV
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Dropdowns
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Checkers
Imports RalnoRo.WinForms.Controls.Misc
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ForeignAssetActionImport.Details
	''' <summary>
	''' Holds the screen's controls as public properties, all created in the constructor.
	''' </summary>
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

		''' <summary>
		''' Stored only so the constructor can pass it to the tab strip's key-handler setup.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Column definitions for the valid-rows grid, all Shared. Every Fields instance writes new
		''' GridColumn objects into these same fields, so constructing a second Fields replaces the
		''' columns seen through this type.
		''' </summary>
		Friend Structure ForeignAssetAction_ValidImportGrid_Columns
			Public Shared COLUMN_ISVALID As GridColumn
			Public Shared COLUMN_HASCHANGED As GridColumn
			Public Shared COLUMN_ISDELETED As GridColumn
			''' <summary>
			''' The six COLUMN_* fields are built identically in both structures: text columns
			''' marked PermissionType.Hidden. Only the error-button one is pinned left and gets the
			''' numeric argument 21 instead of Nothing.
			''' </summary>
			Public Shared COLUMN_ERRORFLAG As GridColumn
			Public Shared COLUMN_ERRORBUTTON As GridColumn
			Public Shared COLUMN_ERRORTEXT As GridColumn
			Public Shared ConsignmentClientID As GridColumn
			Public Shared ImportForeignAssetActionID As GridColumn
			Public Shared RowNo As GridColumn
			''' <summary>
			''' The separator's name carries a numeric suffix that differs from the invalid grid's
			''' separator, so the two grids never share this column name.
			''' </summary>
			Public Shared PostSeparator124691 As GridColumn
			Public Shared AssetSerialNo As GridColumn
			Public Shared ActionText As GridColumn
		End Structure

		''' <summary>
		''' Same layout as the valid-rows structure, plus three error-related columns. It is also
		''' Shared, so it is overwritten each time a Fields is constructed.
		''' </summary>
		Friend Structure ForeignAssetAction_InvalidImportGrid_Columns
			Public Shared COLUMN_ISVALID As GridColumn
			Public Shared COLUMN_HASCHANGED As GridColumn
			Public Shared COLUMN_ISDELETED As GridColumn
			Public Shared COLUMN_ERRORFLAG As GridColumn
			Public Shared COLUMN_ERRORBUTTON As GridColumn
			Public Shared COLUMN_ERRORTEXT As GridColumn
			Public Shared ConsignmentClientID As GridColumn
			Public Shared ImportForeignAssetActionID As GridColumn
			Public Shared RowNo As GridColumn
			Public Shared PostSeparator124696 As GridColumn
			Public Shared AssetSerialNo As GridColumn
			Public Shared ActionText As GridColumn
			''' <summary>
			''' Visible, captioned text column for the error; ErrorMessage below is marked Hidden,
			''' so only this short form is meant for display.
			''' </summary>
			Public Shared ShortErrorMessage As GridColumn
			Public Shared ErrorMessage As GridColumn
			''' <summary>
			''' The only button column in either grid, pinned to the right edge.
			''' </summary>
			Public Shared EditForeignAssetActionButton As GridColumn
		End Structure


		Public Property HeaderPanelTitleLabel As Label

        Public Property HeaderPanelSubTitleLabel As Label

        ''' <summary>
        ''' Its caption is built once, in the constructor, from CurrentUser, so a later change to
        ''' the current user does not reach this label.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' Property initializers run before the constructor body, so this default is in place on
        ''' every new instance unless a caller sets it afterwards.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5578

        ''' <summary>
        ''' Created last in the constructor, from the two tab properties below, so it must not be
        ''' read before construction finishes.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property ForeignAssetAction_ValidImportTab As Tab

        Public Property ForeignAssetAction_InvalidImportTab As Tab

        Public Property CommitImportButton As Button

        Public Property CancelImportButton As Button

        ''' <summary>
        ''' Together with the export button, this acts on rows in the invalid grid; nothing in this
        ''' class links buttons to grids beyond sharing the same security group.
        ''' </summary>
        Public Property DiscardInvalidRowsButton As Button

        ''' <summary>
        ''' The only one of the four buttons created with IsDataAction = False.
        ''' </summary>
        Public Property ExportForeignAssetActionImportButton As Button

        ''' <summary>
        ''' Not assigned anywhere in this class, so it stays Nothing until a caller sets it.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ClientName As String = Nothing

        Public Property ConsignmentClientID As Integer? = Nothing

        ''' <summary>
        ''' Nullable so it can hold three states; all three Has* flags start as Nothing rather than
        ''' False, and callers must handle that case.
        ''' </summary>
        Public Property HasForeignAssetActionImport_InvalidImport As Boolean? = Nothing

        Public Property HasForeignAssetActionImport_ValidImport As Boolean? = Nothing

        Public Property HasNoForeignAssetActionImport As Boolean? = Nothing

        ''' <summary>
        ''' Built from the column structure's type, so the column objects it sees are those in the
        ''' Shared fields at the time it is created.
        ''' </summary>
        Public Property ForeignAssetAction_ValidImportGrid As Grid

        Public Property ForeignAssetAction_InvalidImportGrid As Grid

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Labels come first; they depend on nothing else in the constructor.
            HeaderPanelTitleLabel = New Label() With
            {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Drawing.Color.White,
            .Caption = "Foreign Assets Action Import"
            }

            ' No caption is set, so the subtitle stays empty until a caller assigns one.
            HeaderPanelSubTitleLabel = New Label() With
            {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Drawing.Color.Yellow
            }

            ' AutoSize is turned off with top-right alignment, so the text stays right-aligned
            ' within whatever bounds the layout gives the label.
            HeaderPanelUserInfoLabel = New Label() With
            {
            .Caption = CurrentUser.DisplayName & " - " & CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Drawing.Color.White,
            .TextAlignment = Drawing.ContentAlignment.TopRight
            }
            ' This Name string is repeated as the second argument of the TabStrip constructor at
            ' the end; renaming one without the other breaks that match.
            ForeignAssetAction_ValidImportTab = New Tab() With
            {
            .Name = "ForeignAssetAction_ValidImport",
            .Caption = "Valid Rows"
            }
            ' Each tab and button gets its security group straight after creation, since
            ' ControlPermissions is only reachable once the object exists.
            ForeignAssetAction_ValidImportTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            ForeignAssetAction_InvalidImportTab = New Tab() With
            {
            .Name = "ForeignAssetAction_InvalidImport",
            .Caption = "Invalid Rows"
            }
            ForeignAssetAction_InvalidImportTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            ' The ampersand in each of the four captions sits before a different letter (P, N, A,
            ' L), so no two captions share one.
            CommitImportButton = New Button() With
            {
            .Caption = "Confirm Im&port",
            .Name = "CommitImport",
            .Height = 29,
            .IsDataAction = True
            }
            CommitImportButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            ' Same height and IsDataAction setting as the commit button; only the caption and name
            ' differ.
            CancelImportButton = New Button() With
            {
            .Caption = "Ca&ncel Import",
            .Name = "CancelImport",
            .Height = 29,
            .IsDataAction = True
            }
            CancelImportButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            DiscardInvalidRowsButton = New Button() With
            {
            .Caption = "Disc&ard Invalid Row(s)",
            .Name = "DiscardInvalidRows",
            .Height = 29,
            .IsDataAction = True
            }
            DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            ' Unlike the other three buttons, this one is created with IsDataAction = False.
            ExportForeignAssetActionImportButton = New Button() With
            {
            .Caption = "Export Inva&lid Row(s) to Excel",
            .Name = "ExportForeignAssetActionImport",
            .Height = 29,
            .IsDataAction = False
            }
            ExportForeignAssetActionImportButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' The valid grid's columns are filled in before the grid is created a few lines down,
            ' so the Shared fields already hold this instance's columns when the grid reads its
            ' structure type.
            ForeignAssetAction_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data-bound columns take their names from ForeignAssetAction_ValidImport.Fields
            ' constants, not literals, so they follow whatever names that class defines.
            ForeignAssetAction_ValidImportGrid_Columns.ConsignmentClientID = New GridColumn(ForeignAssetAction_ValidImport.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_ValidImportGrid_Columns.ImportForeignAssetActionID = New GridColumn(ForeignAssetAction_ValidImport.Fields.IMPORTFOREIGNASSETACTIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The caption holds vbCrLf, giving a two-line header. The two format strings are a
            ' custom pattern that always prints at least one digit with no grouping, and the
            ' standard "d0"; for example, a row number of 7 shows as "7".
            ForeignAssetAction_ValidImportGrid_Columns.RowNo = New GridColumn(ForeignAssetAction_ValidImport.Fields.ROWNO, ColumnType.Integer, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' Pinned left like RowNo and the error button, so these three stay fixed while the
            ' other columns scroll.
            ForeignAssetAction_ValidImportGrid_Columns.PostSeparator124691 = New GridColumn("PostSeparator124691", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The argument 25 here and 103 on the invalid grid's error column sit in a position
            ' that is Nothing for every other column.
            ForeignAssetAction_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(ForeignAssetAction_ValidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_ValidImportGrid_Columns.ActionText = New GridColumn(ForeignAssetAction_ValidImport.Fields.ACTIONTEXT, ColumnType.Text, "Action Text", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The key column is IMPORTFOREIGNASSETACTIONID, the same constant used for the hidden
            ' ImportForeignAssetActionID column above.
            ForeignAssetAction_ValidImportGrid = New Grid("ForeignAssetAction_ValidImportGrid", GetType(ForeignAssetAction_ValidImportGrid_Columns), ForeignAssetAction_ValidImport.Fields.IMPORTFOREIGNASSETACTIONID, PermissionType.ReadOnly, False, False, False, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)

            ' From here the invalid grid repeats the valid grid's column setup, but with names
            ' from ForeignAssetAction_InvalidImport.Fields.
            ForeignAssetAction_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.ConsignmentClientID = New GridColumn(ForeignAssetAction_InvalidImport.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.ImportForeignAssetActionID = New GridColumn(ForeignAssetAction_InvalidImport.Fields.IMPORTFOREIGNASSETACTIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.RowNo = New GridColumn(ForeignAssetAction_InvalidImport.Fields.ROWNO, ColumnType.Integer, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.PostSeparator124696 = New GridColumn("PostSeparator124696", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(ForeignAssetAction_InvalidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ForeignAssetAction_InvalidImportGrid_Columns.ActionText = New GridColumn(ForeignAssetAction_InvalidImport.Fields.ACTIONTEXT, ColumnType.Text, "Action Text", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible, and given the "Foreign Asset Handling" group like the other captioned
            ' columns.
            ForeignAssetAction_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(ForeignAssetAction_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 103, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Marked Hidden with no caption, so the full message travels with the row without
            ' being a visible column.
            ForeignAssetAction_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(ForeignAssetAction_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Its name is a literal that begins with the grid name, unlike the data columns, whose
            ' names come from Fields constants. It is the only column created with True in the
            ' first of the four Boolean arguments.
            ForeignAssetAction_InvalidImportGrid_Columns.EditForeignAssetActionButton = New GridColumn("FOREIGNASSETACTION_INVALIDIMPORTGRID_EDITFOREIGNASSETACTIONBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Built the same way as the valid grid, with ReadOnly permission and
            ' IMPORTFOREIGNASSETACTIONID as the key field.
            ForeignAssetAction_InvalidImportGrid = New Grid("ForeignAssetAction_InvalidImportGrid", GetType(ForeignAssetAction_InvalidImportGrid_Columns), ForeignAssetAction_InvalidImport.Fields.IMPORTFOREIGNASSETACTIONID, PermissionType.ReadOnly, False, False, False, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)


			' The tabs are listed valid first, then invalid. The string argument matches the Name
			' given to the valid-rows tab above.
			Tabs = New TabStrip(New List(Of Tab)({ForeignAssetAction_ValidImportTab, ForeignAssetAction_InvalidImportTab}), "ForeignAssetAction_ValidImport")
			' The only use of the stored configuration; it runs after the tab strip exists, since
			' it is called on that object.
			Tabs.UseCustomKeyHandlers(_cfg)


		End Sub


	End Class

End Namespace
