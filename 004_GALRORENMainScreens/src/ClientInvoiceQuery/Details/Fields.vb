' Builds and holds the controls for a client invoice query details screen: header labels, Save,
' Cancel and statement buttons, query text boxes, a drag-and-drop file list box and a grid of
' query files. The constructor creates each control, gives most of them the "Client Invoices"
' security group and, for the inputs, a design permission type. It also fills the grid's column
' definitions, which live as Shared properties of a nested structure, before creating the grid
' from that structure's type. Finally it wraps the single main tab in a tab strip and turns on
' custom key handling with the passed configuration.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports QueryFileFields = GALROREN.Common.DAL.Silos.ClientInvoiceQueryFile.Fields
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Controls.Base

Namespace ClientInvoiceQuery.Details

    ''' <summary>
    ''' Every member is a property or field that the constructor fills or defaults, so the object is
    ''' ready to use once New returns; the class has no other logic.
    ''' </summary>
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Kept from the constructor; in this class it is read only when the tab strip's custom key
        ''' handlers are set up.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The constructor does not assign this, so it stays Nothing until something else sets it.
        ''' </summary>
        Friend Property DragDropHelper As ListBoxDragDropHelper
        ''' <summary>
        ''' Starts as an empty list for each instance through the auto-property initializer, so
        ''' callers can add to it without a null check.
        ''' </summary>
        Friend Property UpdateErrorList As New List(Of String)

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Nullable, but each new instance starts with this fixed screen number rather than
        ''' Nothing; it can be overwritten after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 6112
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property EditClientInvoiceButton As Button
        ''' <summary>
        ''' These three identifiers and the subtitle text all start as Nothing, so code that reads
        ''' them must handle the unset case until the screen is given a record.
        ''' </summary>
        Public Property ClientInvoiceID As Integer? = Nothing
        Public Property ClientInvoiceQueryID As Integer? = Nothing
        Public Property SubitleText As String = Nothing
        Public Property FileSubTypeID As Integer? = Nothing

        Public Property QueryByTextTextBox_Label As Label
        Public Property QueryByTextTextBox As NonMaskedTextBox
        Public Property QueryClosedByUserDisplayNameTextBox_Label As Label
        Public Property QueryClosedByUserDisplayNameTextBox As NonMaskedTextBox
        Public Property QueryClosedNotesTextBox_Label As Label
        Public Property QueryClosedNotesTextBox As NonMaskedTextBox
        Public Property QueryNotesTextBox_Label As Label
        Public Property QueryNotesTextBox As NonMaskedTextBox
        Public Property FileListBox_Label As Label
        Public Property FileListBox As ListBox
        Public Property ClientInvoiceQueryFileGrid As Grid

        ''' <summary>
        ''' The structure holds no instance data, only Shared column properties, and the grid is
        ''' handed GetType of it. Because the properties are Shared, building a second Fields object
        ''' replaces the column objects seen by the first.
        ''' </summary>
        Friend Structure ClientInvoiceQueryFileGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientInvoiceQueryFileID As GridColumn
            Public Shared Property ClientInvoiceQueryID As GridColumn
            Public Shared Property FileRefID As GridColumn
            Public Shared Property FileRefFullName As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            Public Shared Property DownloadFileButton As GridColumn
            Public Shared Property ViewFileButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title and subtitle differ only in font size and colour; the subtitle gets no
            ' caption here, so it is empty until set later.
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Query Files"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is joined from the current user's display name and role once, at
            ' construction time, and does not follow later changes to the current user.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}
            MainTab = New Tab With {.Name = "Main", .Caption = "Main Details"}
            ' The tab, the Save and statement buttons, each text box and each label all get the
            ' same security group, so one permission setting on that group governs the whole
            ' screen.
            MainTab.ControlPermissions.SecurityGroup = "Client Invoices"
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Save is flagged as a data action and the statement button explicitly is not; both
            ' share Cancel's height of 29 and are left out of the default tab order.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"
            EditClientInvoiceButton = New Button With {.Caption = "St&atement >>", .Name = "EditClientInvoice", .Height = 29, .IsDataAction = False}
            EditClientInvoiceButton.ControlPermissions.SecurityGroup = "Client Invoices"
            QueryByTextTextBox = New NonMaskedTextBox With {.Name = "QueryByTextTextBox", .Height = 23}
            QueryByTextTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
            ' The four text boxes are marked with the Update permission type, while the file list
            ' box below uses Create, so editing query text and adding files are controlled
            ' separately.
            QueryByTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            QueryByTextTextBox_Label = New Label With {.Caption = "Query By:"}
            QueryByTextTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            QueryClosedByUserDisplayNameTextBox = New NonMaskedTextBox With {.Name = "QueryClosedByUserDisplayNameTextBox", .Height = 23}
            QueryClosedByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
            QueryClosedByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            QueryClosedByUserDisplayNameTextBox_Label = New Label With {.Caption = "Closed By:"}
            QueryClosedByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            ' The two notes boxes are multi-line but still start at a height of 23, the same as
            ' the single-line boxes.
            QueryClosedNotesTextBox = New NonMaskedTextBox With {.Name = "QueryClosedNotesTextBox", .Height = 23, .IsMultiLine = True}
            QueryClosedNotesTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
            QueryClosedNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            QueryClosedNotesTextBox_Label = New Label With {.Caption = "Resolution Details:"}
            QueryClosedNotesTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            QueryNotesTextBox = New NonMaskedTextBox With {.Name = "QueryNotesTextBox", .Height = 23, .IsMultiLine = True}
            QueryNotesTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
            QueryNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Update
            QueryNotesTextBox_Label = New Label With {.Caption = "Query Details:"}
            QueryNotesTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            ' Color.FromArgb is given an alpha of 255, so the full-access background colour is
            ' fully opaque.
            FileListBox = New ListBox() With {.Name = "FileListBox", .FullAccessBackColor = Color.FromArgb(255, 252, 245, 229), .Height = 23}
            FileListBox.ControlPermissions.SecurityGroup = "Client Invoices"
            FileListBox.ControlPermissions.DesignPermissionType = PermissionType.Create
            FileListBox_Label = New Label With {.Caption = "Drag-and-drop file(s) to upload:"}
            FileListBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

            ' The first six columns have no caption and Read permission; they share one argument
            ' pattern and differ only in their names, except the error button column.
            ClientInvoiceQueryFileGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error button column is the only one of these six with a width (21) and is pinned
            ' to the left edge of the grid.
            ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These three identifier columns take their names from the query file field constants
            ' and use the LongInteger column type, with no caption and Read permission.
            ClientInvoiceQueryFileGrid_Columns.ClientInvoiceQueryFileID = New GridColumn(QueryFileFields.CLIENTINVOICEQUERYFILEID, ColumnType.LongInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.ClientInvoiceQueryID = New GridColumn(QueryFileFields.CLIENTINVOICEQUERYID, ColumnType.LongInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.FileRefID = New GridColumn(QueryFileFields.FILEREFID, ColumnType.LongInteger, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The file name and "Added By" columns are the only data columns with captions and
            ' Update permission, and each carries the security group; they pass different numbers
            ' in the same argument slot (1035 and 25).
            ClientInvoiceQueryFileGrid_Columns.FileRefFullName = New GridColumn(QueryFileFields.FILEREFFULLNAME, ColumnType.Text, "File Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Update, False, False, False, False, 1035, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.LastUpdatedText = New GridColumn(QueryFileFields.LASTUPDATEDTEXT, ColumnType.Text, "Added By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Update, False, False, False, False, 25, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The three button columns are all pinned to the right with fixed widths of 101, 75
            ' and 22 and need Create permission. The view column sets the first of the four flag
            ' arguments, and the delete column sets the second.
            ClientInvoiceQueryFileGrid_Columns.DownloadFileButton = New GridColumn("CLIENTINVOICEQUERYFILEGRID_DOWNLOADFILEBUTTON", ColumnType.Button, "Download File", 101, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Create, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.ViewFileButton = New GridColumn("CLIENTINVOICEQUERYFILEGRID_VIEWFILEBUTTON", ColumnType.Button, "View File", 75, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Create, True, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceQueryFileGrid_Columns.DeleteButton = New GridColumn("CLIENTINVOICEQUERYFILEGRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Create, False, True, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The grid must be created after every column property above is set, since it receives
            ' the column structure's type. It is keyed on the query file ID field constant and
            ' carries Create permission and the same security group.
            ClientInvoiceQueryFileGrid = New Grid("ClientInvoiceQueryFileGrid", GetType(ClientInvoiceQueryFileGrid_Columns), QueryFileFields.CLIENTINVOICEQUERYFILEID, PermissionType.Create, False, False, False, False, False, False, "Client Invoices", False, Nothing, Nothing, Nothing, False, False)

            ' The strip holds only the main tab, and "Main" matches that tab's Name, which was set
            ' when the tab was created.
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
            ' This call uses _cfg, so it depends on the configuration having been stored at the
            ' top of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub


    End Class

End Namespace
