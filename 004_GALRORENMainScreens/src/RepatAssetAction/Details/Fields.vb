' Builds, in a single constructor pass, every label, text box, list box, button, tab and grid for
' a screen that records one repatriation action, its uploaded files, its assets and the valid and
' invalid rows of a spreadsheet import. The class holds no behaviour beyond construction. Other
' code reads the public properties to lay out and bind the screen, and sets the nullable state
' properties as a record loads. The grid columns live in Shared properties of four nested
' structures. The constructor fills each structure before handing its type to the matching Grid.
' Most controls are tied to the "Asset Repatriation" security group, so they can be shown or
' locked per user.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports System.Drawing
Imports RalnoRo.WinForms.Controls.DateTimeInputs
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports System.ComponentModel
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace RepatAssetAction.Details
''' <summary>
''' Implements IFields, so any code written against that interface can reach these controls without
''' knowing the concrete screen. An instance is fully built once New returns; nothing is created
''' lazily.
''' </summary>
Public Class Fields
    Implements IFields

#Region " Private Objects "

    ''' <summary>
    ''' Stored first in New because Tabs.UseCustomKeyHandlers, the last step of the constructor,
    ''' receives it. Moving that call earlier, or this assignment later, would pass Nothing.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Public Properties and Controls "

    ''' <summary>
    ''' The constructor does not set this, so it stays Nothing until other code assigns a helper.
    ''' </summary>
    Friend Property DragDropHelper As ListBoxDragDropHelper
    ''' <summary>
    ''' Unlike DragDropHelper, this is created with the instance, so callers can add to it straight
    ''' away without a null check.
    ''' </summary>
    Friend Property UpdateErrorList As New List(Of String)

    ''' <summary>
    ''' The three header labels have no security group, unlike most controls below, so the
    ''' permission settings do not touch them.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' Defaults to 5591 for every new instance; callers can overwrite it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5591

    ''' <summary>
    ''' Set at the very end of New, after the four tabs it wraps exist; it is Nothing until then.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property MainTab As Tab

    ''' <summary>
    ''' The four tabs below are passed to the TabStrip in the order Main, SalesOrderLine, valid
    ''' rows, invalid rows, and that order is the order of the list the strip receives.
    ''' </summary>
    Public Property SalesOrderLineTab As Tab
    Public Property RepatAssetAction_ValidImportTab As Tab
    Public Property RepatAssetAction_InvalidImportTab As Tab

    ''' <summary>
    ''' Save, Cancel Import, Confirm Import and Discard Invalid Rows are marked IsDataAction = True;
    ''' Export Invalid Rows is marked False and Main Cancel does not set it.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property CancelImportButton As Button
    Public Property RepatAssetAction_ValidImport_CommitImportButton As Button
    Public Property RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton As Button
    Public Property RepatAssetAction_InvalidImport_DiscardInvalidRowsButton As Button


    ''' <summary>
    ''' These nullable values start as Nothing and are never set here, so Nothing means "not loaded
    ''' yet" rather than False or zero. Code that reads them must handle that case. IsNo and IsYes
    ''' are separate properties, so both can be Nothing at the same time.
    ''' </summary>
    Public Property ClaimOwnershipYNAnswer_IsNo As Boolean? = Nothing
    Public Property ClaimOwnershipYNAnswer_IsYes As Boolean? = Nothing
    Public Property ClaimOwnershipYNAnswerID As Integer? = Nothing
    Public Property FileSubTypeID As Integer? = Nothing
    Public Property HasRepatAssetActionImport_InvalidImport As Boolean? = Nothing
    Public Property HasRepatAssetActionImport_ValidImport As Boolean? = Nothing
    Public Property OwnerClientID As Integer? = Nothing
    Public Property RepatAssetActionID As Integer? = Nothing

    ''' <summary>
    ''' Each input control is paired with a _Label property, and both get the same security group in
    ''' New so they are governed together.
    ''' </summary>
    Public Property ActionTextTextBox_Label As Label
    Public Property ActionTextTextBox As NonMaskedTextBox
    Public Property ClaimOwnershipYNAnswerNameTextBox_Label As Label
    Public Property ClaimOwnershipYNAnswerNameTextBox As NonMaskedTextBox
    Public Property CommitedTextTextBox_Label As Label
    Public Property CommitedTextTextBox As NonMaskedTextBox
    Public Property OwnerClientNameTextBox_Label As Label
    Public Property OwnerClientNameTextBox As NonMaskedTextBox
    Public Property FileListBox_Label As Label
    Public Property FileListBox As ListBox
    ''' <summary>
    ''' The four grids are created at the end of their own regions in New, each after its column
    ''' structure has been filled.
    ''' </summary>
    Public Property RepatAssetActionFileGrid As Grid
    Public Property SalesOrderLineGrid As Grid
    Public Property RepatAssetAction_ValidImportGrid As Grid
    Public Property RepatAssetAction_InvalidImportGrid As Grid

#End Region

#Region " New "

    ''' <summary>
    ''' Runs top to bottom with ordering rules. _cfg must be set before the tab handlers at the end.
    ''' Every grid's columns must be assigned before its Grid is constructed. All four tabs must
    ''' exist before the TabStrip is built.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed here. The subtitle gets only font and colour, so its text is
        ' left for other code to supply.
        HeaderPanelTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Repat Assets Action Import"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False), .ForeColor = System.Drawing.Color.Yellow}
        ' The caption is the current user's display name and role joined by " - ". For example, a
        ' user "A" with role "B" shows "A - B". It is read once, so it does not follow a later
        ' change of user. AutoSize is off with top-right alignment, so the text is laid out within
        ' the label's given bounds.
        HeaderPanelUserInfoLabel = New Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' Name "Main" is the same string passed as the second argument to the TabStrip at the end
        ' of New, so renaming one without the other breaks that match.
        MainTab = New Tab() With {.Name = "Main", .Caption = "Main Details"}
        MainTab.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' The ampersand in each caption precedes the access-key letter. Across the buttons the
        ' letters C, S, a, f, p and D are all different, so none of the shortcuts clash.
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Save has no Name set, unlike Cancel, and it is restricted by the security group on the
        ' next line while Cancel is not.
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Asset Repatriation"

        ' Each tab gets a Name that the grids and buttons for that area echo in their own names,
        ' such as the RepatAssetAction_ValidImport prefix.
        SalesOrderLineTab = New Tab() With {.Name = "SalesOrderLine", .Caption = "Assets"}
        SalesOrderLineTab.ControlPermissions.SecurityGroup = "Asset Repatriation"
        RepatAssetAction_ValidImportTab = New Tab() With {.Name = "RepatAssetAction_ValidImport", .Caption = "Valid Rows"}
        RepatAssetAction_ValidImportTab.ControlPermissions.SecurityGroup = "Asset Repatriation"
        RepatAssetAction_InvalidImportTab = New Tab() With {.Name = "RepatAssetAction_InvalidImport", .Caption = "Invalid Rows"}
        RepatAssetAction_InvalidImportTab.ControlPermissions.SecurityGroup = "Asset Repatriation"

        ' Height 29 matches the two main buttons; the three import-row buttons below use 23.
        CancelImportButton = New Button() With {.Caption = "C&ancel Import", .Name = "CancelImport", .Height = 29, .IsDataAction = True}
        CancelImportButton.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' The only button on the valid-rows tab. Like the other data actions, it is restricted to
        ' the same security group.
        RepatAssetAction_ValidImport_CommitImportButton = New Button() With {.Caption = "Con&firm Import", .Name = "CommitImport", .Height = 23, .IsDataAction = True}
        RepatAssetAction_ValidImport_CommitImportButton.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' This is the only button here created with IsDataAction = False. The others that set the
        ' flag set it to True.
        RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton = New Button() With {.Caption = "Ex&port Invalid Row(s) to Excel", .Name = "ExportRepatAssetActionImport", .Height = 23, .IsDataAction = False}
        RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' Discarding rows is marked as a data action, like Confirm Import, while the neighbouring
        ' Export button is not.
        RepatAssetAction_InvalidImport_DiscardInvalidRowsButton = New Button() With {.Caption = "&Discard Invalid Row(s)", .Name = "DiscardInvalidRows", .Height = 23, .IsDataAction = True}
        RepatAssetAction_InvalidImport_DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Asset Repatriation"


        ' The only multi-line text box. It allows up to 250000 characters, far beyond the
        ' single-line boxes, which set no MaxLength here.
        ActionTextTextBox = New NonMaskedTextBox() With {.Name = "ActionTextTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
        ActionTextTextBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' FullAccess design permission makes this the editable field. The three name boxes below
        ' are set to ReadOnly, so they show values the user cannot type over.
        ActionTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
        ActionTextTextBox_Label = New Label() With {.Caption = "Action Text:"}
        ActionTextTextBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' The YN answer name is displayed read-only. The matching IDs and flags
        ' (ClaimOwnershipYNAnswerID, _IsYes, _IsNo) are kept separately in the nullable
        ' properties.
        ClaimOwnershipYNAnswerNameTextBox = New NonMaskedTextBox() With {.Name = "ClaimOwnershipYNAnswerNameTextBox", .Height = 23}
        ClaimOwnershipYNAnswerNameTextBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ClaimOwnershipYNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ClaimOwnershipYNAnswerNameTextBox_Label = New Label() With {.Caption = "Asset(s) belong to Owner?:"}
        ClaimOwnershipYNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' Shows who confirmed the import, read-only. Its label reads "Confirmed By:" even though
        ' the control is named Commited.
        CommitedTextTextBox = New NonMaskedTextBox() With {.Name = "CommitedTextTextBox", .Height = 23}
        CommitedTextTextBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
        CommitedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        CommitedTextTextBox_Label = New Label() With {.Caption = "Confirmed By:"}
        CommitedTextTextBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' Read-only display of the owner's name; the key is held separately in OwnerClientID.
        OwnerClientNameTextBox = New NonMaskedTextBox() With {.Name = "OwnerClientNameTextBox", .Height = 23}
        OwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
        OwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        OwnerClientNameTextBox_Label = New Label() With {.Caption = "Owner:"}
        OwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"
        ' Color.FromArgb(255, 252, 245, 229) has alpha 255, so the full-access background is
        ' opaque. FullAccess design permission keeps the list usable for dropping files, as its
        ' label invites.
        FileListBox = New ListBox() With {.Name = "FileListBox", .FullAccessBackColor = Color.FromArgb(255, 252, 245, 229), .Height = 23}
        FileListBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
        FileListBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
        FileListBox_Label = New Label() With {.Caption = "Drag-and-drop file(s) to upload:"}
        FileListBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

#Region " RepatAssetActionFileGrid "

        ' The first six columns of every grid in this file are the same housekeeping set (valid,
        ' changed, deleted, error flag, error button, error text). All are Text columns with
        ' PermissionType.Hidden and no security group, so they carry row state without being
        ' shown.
        RepatAssetActionFileGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetActionFileGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetActionFileGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetActionFileGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Of the six housekeeping columns, only the error button has a number (21) after the
        ' caption and is pinned left; the other five are unpinned.
        RepatAssetActionFileGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetActionFileGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Data columns are keyed by the field constants of the RepatAssetActionFile type, so the
        ' column names follow that type's field list. The two ID columns are Hidden, and
        ' RepatAssetActionFileID is also the grid's key field below.
        RepatAssetActionFileGrid_Columns.RepatAssetActionFileID = New GridColumn(RepatAssetActionFile.Fields.REPATASSETACTIONFILEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetActionFileGrid_Columns.RepatAssetActionID = New GridColumn(RepatAssetActionFile.Fields.REPATASSETACTIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible data columns are ReadOnly, so the user cannot edit file rows in place; only the
        ' three button columns carry FullAccess.
        RepatAssetActionFileGrid_Columns.FileRefFullName = New GridColumn(RepatAssetActionFile.Fields.FILEREFFULLNAME, ColumnType.Text, "File", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 1035, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetActionFileGrid_Columns.FileSubTypeName = New GridColumn(RepatAssetActionFile.Fields.FILESUBTYPENAME, ColumnType.Text, "File Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Format "n0" shows a whole number with group separators and no decimals. For example,
        ' 12345 displays as 12,345 in a culture that uses commas. Right alignment keeps the digits
        ' lined up.
        RepatAssetActionFileGrid_Columns.FileRefID = New GridColumn(RepatAssetActionFile.Fields.FILEREFID, ColumnType.Numeric, "Blob" & vbCrLf & "Name", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        RepatAssetActionFileGrid_Columns.AddedText = New GridColumn(RepatAssetActionFile.Fields.ADDEDTEXT, ColumnType.Text, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Button columns use synthetic names prefixed with the grid name instead of field
        ' constants, because they hold no data field. All three are pinned right, so they stay in
        ' view while the other columns scroll.
        RepatAssetActionFileGrid_Columns.DownloadFileButton = New GridColumn("REPATASSETACTIONFILEGRID_DOWNLOADFILEBUTTON", ColumnType.Button, "Download File", 101, PinnedColumnPosition.Right, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from DownloadFileButton only in its number (75) and in the first Boolean after
        ' the permission, which is True here.
        RepatAssetActionFileGrid_Columns.ViewFileButton = New GridColumn("REPATASSETACTIONFILEGRID_VIEWFILEBUTTON", ColumnType.Button, "View File", 75, PinnedColumnPosition.Right, PermissionType.FullAccess, True, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The caption is a single "X". This is the only column in this grid with True in the
        ' second Boolean after the permission.
        RepatAssetActionFileGrid_Columns.DeleteButton = New GridColumn("REPATASSETACTIONFILEGRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.FullAccess, False, True, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Receives the structure's type rather than column instances. Because the column
        ' properties are Shared, later constructions of Fields replace these values for every
        ' reader of the type. The key field is REPATASSETACTIONFILEID, matching the hidden ID
        ' column above.
        RepatAssetActionFileGrid = New Grid("RepatAssetActionFileGrid", GetType(RepatAssetActionFileGrid_Columns), RepatAssetActionFile.Fields.REPATASSETACTIONFILEID, PermissionType.FullAccess, False, False, False, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)

#End Region

#Region " SalesOrderLineGrid "

        ' Same six hidden housekeeping columns as every other grid, re-created so this structure
        ' has its own instances.
        SalesOrderLineGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Columns here are keyed by SalesOrderLine_RepatAssetActionList fields. The three ID
        ' columns are Hidden, and SalesOrderLineID becomes the grid's key.
        SalesOrderLineGrid_Columns.RepatAssetActionID = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.REPATASSETACTIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' TrafficLightID is loaded as a hidden numeric value, so it is present on each row for
        ' code to read even though the user does not see it.
        SalesOrderLineGrid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.OwnerClientName = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.OWNERCLIENTNAME, ColumnType.Text, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.RepatAssetDecisionName = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.REPATASSETDECISIONNAME, ColumnType.Text, "Repat Decision", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Format "################0" writes digits with no group separators and at least one
        ' digit. For example, 12345 displays as 12345, and 0 displays as 0. "d0" is passed
        ' alongside as a second standard integer format.
        SalesOrderLineGrid_Columns.SalesOrderNo = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.SALESORDERNO, ColumnType.Numeric, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        SalesOrderLineGrid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.AssetModelName = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLineGrid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_RepatAssetActionList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Identical to the other three Grid constructions except for True in the fifth Boolean
        ' after the key field.
        SalesOrderLineGrid = New Grid("SalesOrderLineGrid", GetType(SalesOrderLineGrid_Columns), SalesOrderLine_RepatAssetActionList.Fields.SALESORDERLINEID, PermissionType.FullAccess, False, False, True, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)

#End Region

#Region " RepatAssetAction_ValidImportGrid "

        ' Again the six hidden housekeeping columns, this time as instances of
        ' RepatAssetAction_ValidImportGrid_Columns.
        RepatAssetAction_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Both IDs are hidden. RepatAssetActionImportID is the grid key, so each imported row is
        ' identified by its import ID rather than by its spreadsheet row number.
        RepatAssetAction_ValidImportGrid_Columns.RepatAssetActionID = New GridColumn(RepatAssetAction_ValidImport.Fields.REPATASSETACTIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_ValidImportGrid_Columns.RepatAssetActionImportID = New GridColumn(RepatAssetAction_ValidImport.Fields.REPATASSETACTIONIMPORTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned left together with the separator that follows, so the spreadsheet row number
        ' stays visible while the other columns scroll. It uses the same "################0"
        ' format, so a row such as 1045 appears without a separator.
        RepatAssetAction_ValidImportGrid_Columns.RowNo = New GridColumn(RepatAssetAction_ValidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        ' The separator is a column of type Separator, number 5, pinned left. Its name carries a
        ' numeric suffix and is kept as written in both this line and the structure property.
        RepatAssetAction_ValidImportGrid_Columns.PostSeparator124977 = New GridColumn("PostSeparator124977", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(RepatAssetAction_ValidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Built exactly like the file grid apart from its name, column type and key field,
        ' REPATASSETACTIONIMPORTID.
        RepatAssetAction_ValidImportGrid = New Grid("RepatAssetAction_ValidImportGrid", GetType(RepatAssetAction_ValidImportGrid_Columns), RepatAssetAction_ValidImport.Fields.REPATASSETACTIONIMPORTID, PermissionType.FullAccess, False, False, False, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)

#End Region

#Region " RepatAssetAction_InvalidImportGrid "

        ' Same six hidden housekeeping columns for the invalid-rows grid.
        RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        RepatAssetAction_InvalidImportGrid_Columns.RepatAssetActionID = New GridColumn(RepatAssetAction_InvalidImport.Fields.REPATASSETACTIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_InvalidImportGrid_Columns.RepatAssetActionImportID = New GridColumn(RepatAssetAction_InvalidImport.Fields.REPATASSETACTIONIMPORTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Row number and separator mirror the valid-rows grid, so a row moves between the two
        ' lists with the same left-pinned layout.
        RepatAssetAction_InvalidImportGrid_Columns.RowNo = New GridColumn(RepatAssetAction_InvalidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        RepatAssetAction_InvalidImportGrid_Columns.PostSeparator124982 = New GridColumn("PostSeparator124982", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        RepatAssetAction_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(RepatAssetAction_InvalidImport.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The short message is the visible one, with 103 in the same argument position that other
        ' text columns fill with 25, 35, 50 or 1035.
        RepatAssetAction_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(RepatAssetAction_InvalidImport.Fields.SHORTERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The full ErrorMessage is Hidden, so it stays on the row for code to read while only the
        ' short form is shown.
        RepatAssetAction_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(RepatAssetAction_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only button column in this grid, pinned right with True in the first Boolean after
        ' the permission, matching ViewFileButton.
        RepatAssetAction_InvalidImportGrid_Columns.EditRepatAssetButton = New GridColumn("REPATASSETACTION_INVALIDIMPORTGRID_EDITREPATASSETBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.FullAccess, True, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Uses REPATASSETACTIONIMPORTID as the key, like the valid-rows grid, so the same import
        ' ID identifies a row in either list.
        RepatAssetAction_InvalidImportGrid = New Grid("RepatAssetAction_InvalidImportGrid", GetType(RepatAssetAction_InvalidImportGrid_Columns), RepatAssetAction_InvalidImport.Fields.REPATASSETACTIONIMPORTID, PermissionType.FullAccess, False, False, False, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)

#End Region

        ' Requires all four tabs built above. "Main" matches MainTab.Name.
        Tabs = New TabStrip(New List(Of Tab)({MainTab, SalesOrderLineTab, RepatAssetAction_ValidImportTab, RepatAssetAction_InvalidImportTab}), "Main")
        ' Must come after the TabStrip exists and after _cfg is assigned at the start of New. The
        ' stored configuration is handed to the tab strip here.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

#Region " Grids "

#Region " RepatAssetActionFileGrid_Columns "

    ''' <summary>
    ''' Shared properties mean one set of column objects per structure type, not per Fields
    ''' instance. The constructor overwrites them on every construction. The property set matches,
    ''' one for one, the assignments in the RepatAssetActionFileGrid region of New.
    ''' </summary>
    Friend Structure RepatAssetActionFileGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' The data columns follow the housekeeping block in the same order they are assigned in
        ''' New.
        ''' </summary>
        Public Shared Property RepatAssetActionFileID As GridColumn
        Public Shared Property RepatAssetActionID As GridColumn
        Public Shared Property FileRefFullName As GridColumn
        Public Shared Property FileSubTypeName As GridColumn
        Public Shared Property FileRefID As GridColumn
        Public Shared Property AddedText As GridColumn


        ''' <summary>
        ''' The button columns are kept after the data columns, matching their right-pinned
        ''' placement in New.
        ''' </summary>
        Public Shared Property DownloadFileButton As GridColumn
        Public Shared Property ViewFileButton As GridColumn
        Public Shared Property DeleteButton As GridColumn

    End Structure

#End Region

#Region " SalesOrderLineGrid_Columns "

    ''' <summary>
    ''' Mirrors the SalesOrderLineGrid assignments in New. It has no button columns, so all eleven
    ''' non-housekeeping entries are data fields.
    ''' </summary>
    Friend Structure SalesOrderLineGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' RepatAssetActionID, SalesOrderLineID and TrafficLightID are the three hidden numeric
        ''' columns; the rest are ReadOnly display columns.
        ''' </summary>
        Public Shared Property RepatAssetActionID As GridColumn
        Public Shared Property SalesOrderLineID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property OwnerClientName As GridColumn
        Public Shared Property RepatAssetDecisionName As GridColumn
        Public Shared Property ConsignmentClientName As GridColumn
        Public Shared Property SalesOrderNo As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property AssetStatusName As GridColumn

    End Structure

#End Region

#Region " RepatAssetAction_ValidImportGrid_Columns "

    ''' <summary>
    ''' The smallest structure: the six housekeeping columns plus two hidden IDs, the row number, a
    ''' separator and the serial number.
    ''' </summary>
    Friend Structure RepatAssetAction_ValidImportGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property RepatAssetActionID As GridColumn
        Public Shared Property RepatAssetActionImportID As GridColumn
        Public Shared Property RowNo As GridColumn
        ''' <summary>
        ''' The name has to stay identical to the string passed as the column name in New, since
        ''' both spell out the same numeric suffix.
        ''' </summary>
        Public Shared Property PostSeparator124977 As GridColumn
        Public Shared Property AssetSerialNo As GridColumn

    End Structure

#End Region


#Region " RepatAssetAction_InvalidImportGrid_Columns "

    ''' <summary>
    ''' Mirrors the valid-import structure and adds the two error-message columns and the Error
    ''' Details button.
    ''' </summary>
    Friend Structure RepatAssetAction_InvalidImportGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property RepatAssetActionID As GridColumn
        Public Shared Property RepatAssetActionImportID As GridColumn
        Public Shared Property RowNo As GridColumn
        Public Shared Property PostSeparator124982 As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        ''' <summary>
        ''' ShortErrorMessage is shown and ErrorMessage is hidden, so code needing the full text
        ''' must read the hidden column.
        ''' </summary>
        Public Shared Property ShortErrorMessage As GridColumn
        Public Shared Property ErrorMessage As GridColumn

        ''' <summary>
        ''' The only button column for invalid rows. Its column name is built from the grid name
        ''' plus EDITREPATASSETBUTTON, following the same prefix pattern as the file-grid buttons.
        ''' </summary>
        Public Shared Property EditRepatAssetButton As GridColumn

    End Structure

#End Region


#End Region

End Class

End Namespace
