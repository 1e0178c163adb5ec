' Builds the controls for a destruction approval import screen: header labels, a valid-rows tab
' and an invalid-rows tab, four action buttons, and two read-only grids. All of these are created
' in the constructor, so the control properties stay Nothing until an instance is built. Each
' grid's columns are held in shared properties of a nested structure. The constructor fills those
' properties before it creates the grid that receives the structure's type. Nearly every control,
' and several columns, are tied to the same "Destruction Approval" security group.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Contracts.Fields
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs

Imports GALROREN.Common.DAL.Silos



Namespace DestructionApprovalImport.Details

''' <summary>
''' Exposes its controls as public properties for use through the IFields contract; it holds no
''' behaviour beyond construction.
''' </summary>
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

  ''' <summary>
  ''' Runs every control build in one pass; the configuration is kept only so it can be handed to
  ''' the tab strip at the end.
  ''' </summary>
  Sub New(ByVal configuration As Configuration)
    _cfg = configuration

    HeaderPanelTitleLabel = New Controls.Labels.Label With {
      .Font = Helpers.StyleHelper.GetFont(14, False),
      .ForeColor = Color.White,
      .Caption = "Destruction Approval Import"
      }

    ' The subtitle gets a font and colour but no caption here, so it starts empty.
    HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
      .Font = Helpers.StyleHelper.GetFont(12, False),
      .ForeColor = Color.Yellow
      }

    ' The caption is read from WFSV.CurrentUser once, at construction, as "DisplayName -
    ' UserRole"; later changes to the user are not reflected. AutoSize is off so the TopRight
    ' alignment places the text against the right edge of a fixed width.
    HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = Helpers.StyleHelper.GetFont(8.25, False),
      .ForeColor = Color.White,
      .TextAlignment = ContentAlignment.TopRight
      }

    ' The tab Name set here is the same string the TabStrip constructor below selects by, so
    ' renaming one without the other breaks the initial selection.
    DestructionApproval_ValidImportTab = New Tab With {
      .Name = "DestructionApproval_ValidImport",
      .Caption = "Valid Rows"
      }
    DestructionApproval_ValidImportTab.ControlPermissions.SecurityGroup = "Destruction Approval"

    DestructionApproval_InvalidImportTab = New Tab With {
      .Name = "DestructionApproval_InvalidImport",
      .Caption = "Invalid Rows"
      }
    DestructionApproval_InvalidImportTab.ControlPermissions.SecurityGroup = "Destruction Approval"

    ' The three buttons that change import data are marked IsDataAction True; the export button
    ' below is the only one set to False. The ampersands give distinct mnemonic letters F, N, D
    ' and A.
    CommitImportButton = New Controls.Buttons.Button With {
      .Caption = "Approve &for Destruction",
      .Name = "CommitImport",
      .Height = 29,
      .IsDataAction = True
      }
    CommitImportButton.ControlPermissions.SecurityGroup = "Destruction Approval"

    CancelImportButton = New Controls.Buttons.Button With {
      .Caption = "Ca&ncel Import",
      .Name = "CancelImport",
      .Height = 29,
      .IsDataAction = True
      }
    CancelImportButton.ControlPermissions.SecurityGroup = "Destruction Approval"

    DiscardInvalidRowsButton = New Controls.Buttons.Button With {
      .Caption = "&Discard Invalid Row(s)",
      .Name = "DiscardInvalidRows",
      .Height = 29,
      .IsDataAction = True
      }
    DiscardInvalidRowsButton.ControlPermissions.SecurityGroup = "Destruction Approval"

    ExportDestructionApproved_InvalidImportButton = New Controls.Buttons.Button With {
      .Caption = "Export Inv&alid Row(s) to Excel",
      .Name = "ExportDestructionApproved_InvalidImport",
      .Height = 29,
      .IsDataAction = False
      }
    ExportDestructionApproved_InvalidImportButton.ControlPermissions.SecurityGroup = "Destruction Approval"

    ' These six bookkeeping columns are named by literal strings, not by data field constants, and
    ' are all hidden; the error button column still gets width 21 and a left pin.
    DestructionApproval_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID",
      ColumnType.HiddenField
      )
    DestructionApproval_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED",
      ColumnType.HiddenField
      )
    DestructionApproval_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED",
      ColumnType.HiddenField
      )
    DestructionApproval_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG",
      ColumnType.HiddenField
      )
    DestructionApproval_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON",
      ColumnType.HiddenField, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left
      )
    DestructionApproval_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT",
      ColumnType.HiddenField
      )
    ' Data columns take their names from the DestructionApproval_ValidImport.Fields constants,
    ' which tie each column to its source field.
    DestructionApproval_ValidImportGrid_Columns.ConsignmentClientID = New GridColumn(DestructionApproval_ValidImport.Fields.ConsignmentClientID,
      ColumnType.NormalField
      )
    DestructionApproval_ValidImportGrid_Columns.DestructionApprovalImportID = New GridColumn(DestructionApproval_ValidImport.Fields.DestructionApprovalImportID,
      ColumnType.NormalField
      )
    ' The header breaks onto two lines through vbCrLf. The column is 60 wide, read-only and
    ' right-aligned, and gets two format strings. Under "d0" a value of 42 shows as "42" with no
    ' padding, and the "################0" pattern always keeps at least one digit, so 0 shows as
    ' "0".
    DestructionApproval_ValidImportGrid_Columns.RowNo = New GridColumn(DestructionApproval_ValidImport.Fields.RowNo,
      ColumnType.NormalField, "Excel" & vbCrLf & "Row No", 60, , PermissionType.ReadOnly, , , , , , , , "Destruction Approval", , , , , ContentAlignment.MiddleRight, , , , "################0", "d0"
      )
    ' Hidden yet given the caption "Serial No" and read-only permission, with the same security
    ' group as the other shown data.
    DestructionApproval_ValidImportGrid_Columns.AssetSerialNo = New GridColumn(DestructionApproval_ValidImport.Fields.AssetSerialNo,
      ColumnType.HiddenField, "Serial No", , , PermissionType.ReadOnly, , , , , 25, , , "Destruction Approval"
      )

    ' The grid takes its column layout from the structure type and is keyed on
    ' DestructionApprovalImportID. It is opened with Read permission and six False options.
    DestructionApproval_ValidImportGrid = New Controls.Grids.Grid("DestructionApproval_ValidImportGrid",
      GetType(DestructionApproval_ValidImportGrid_Columns),
      DestructionApproval_ValidImport.Fields.DestructionApprovalImportID,
      PermissionType.Read,
      False, False, False, False, False, False,
      "Destruction Approval")


    ' The invalid grid repeats the valid grid's hidden and key columns in its own structure, so a
    ' change to one grid's columns does not carry to the other.
    DestructionApproval_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID",
      ColumnType.HiddenField
      )
    DestructionApproval_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED",
      ColumnType.HiddenField
      )
    DestructionApproval_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED",
      ColumnType.HiddenField
      )
    DestructionApproval_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG",
      ColumnType.HiddenField
      )
    DestructionApproval_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON",
      ColumnType.HiddenField, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left
      )
    DestructionApproval_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT",
      ColumnType.HiddenField
      )
    DestructionApproval_InvalidImportGrid_Columns.ConsignmentClientID = New GridColumn(DestructionApproval_InvalidImport.Fields.ConsignmentClientID,
      ColumnType.NormalField
      )
    DestructionApproval_InvalidImportGrid_Columns.DestructionApprovalImportID = New GridColumn(DestructionApproval_InvalidImport.Fields.DestructionApprovalImportID,
      ColumnType.NormalField
      )
    ' Unlike the valid grid's RowNo, this one is pinned left so the Excel row number stays visible
    ' while scrolling.
    DestructionApproval_InvalidImportGrid_Columns.RowNo = New GridColumn(DestructionApproval_InvalidImport.Fields.RowNo,
      ColumnType.NormalField, "Excel" & vbCrLf & "Row No", 60, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnly, , , , , , , , "Destruction Approval", , , , , ContentAlignment.MiddleRight, , , , "################0", "d0"
      )
    ' A 5-wide read-only separator, also pinned left, that follows the pinned row number.
    DestructionApproval_InvalidImportGrid_Columns.PostSeparator137657 = New GridColumn("PostSeparator137657",
      ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnly
      )
    DestructionApproval_InvalidImportGrid_Columns.AssetSerialNo = New GridColumn(DestructionApproval_InvalidImport.Fields.AssetSerialNo,
      ColumnType.HiddenField, "Serial No", , , PermissionType.ReadOnly, , , , , 25, , , "Destruction Approval"
      )
    ' The short message carries a caption and a width value, while the full ErrorMessage column
    ' below has neither and stays plain hidden.
    DestructionApproval_InvalidImportGrid_Columns.ShortErrorMessage = New GridColumn(DestructionApproval_InvalidImport.Fields.ShortErrorMessage,
      ColumnType.HiddenField, "Error Message", , , PermissionType.ReadOnly, , , , , 103, , , "Destruction Approval"
      )
    DestructionApproval_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(DestructionApproval_InvalidImport.Fields.ErrorMessage,
      ColumnType.HiddenField
      )
    ' A read-only button column pinned right and 121 wide. Its name is a literal uppercase string
    ' rather than a field constant, so anything matching on the column name must use this exact
    ' text.
    DestructionApproval_InvalidImportGrid_Columns.EditDestructionApprovalButton = New GridColumn("DESTRUCTIONAPPROVAL_INVALIDIMPORTGRID_EDITDESTRUCTIONAPPROVALBUTTON",
      ColumnType.ButtonField, "Error Details >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, True, , , , , , , "Destruction Approval"
      )

    DestructionApproval_InvalidImportGrid = New Controls.Grids.Grid("DestructionApproval_InvalidImportGrid",
      GetType(DestructionApproval_InvalidImportGrid_Columns),
      DestructionApproval_InvalidImport.Fields.DestructionApprovalImportID,
      PermissionType.Read,
      False, False, False, False, False, False,
      "Destruction Approval")

    ' Valid rows come first in the list, and the second argument picks the starting tab by the
    ' Name given to the valid tab.
    Tabs = New TabStrip(New List(Of Tab)({DestructionApproval_ValidImportTab, DestructionApproval_InvalidImportTab}), "DestructionApproval_ValidImport")
    ' The configuration stored at the start of the constructor is used only here.
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub
  ''' <summary>
  ''' Assigned only in the constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration


  Public Property HeaderPanelTitleLabel As Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
  Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label

  ''' <summary>
  ''' Nullable, with a fixed starting value.
  ''' </summary>
  Public Property AppScreenID As Integer? = 6137


  Public Property Tabs As TabStrip
  Public Property DestructionApproval_ValidImportTab As Tab
  Public Property DestructionApproval_InvalidImportTab As Tab


  Public Property CommitImportButton As Controls.Buttons.Button
  Public Property CancelImportButton As Controls.Buttons.Button
  Public Property DiscardInvalidRowsButton As Controls.Buttons.Button
  Public Property ExportDestructionApproved_InvalidImportButton As Controls.Buttons.Button

  ''' <summary>
  ''' Both start as Nothing and are not assigned anywhere in this class.
  ''' </summary>
  Public Property ClientID As Integer? = Nothing
  Public Property ClientName As String = Nothing

  ''' <summary>
  ''' Nullable, so each can hold Nothing as well as True or False; Nothing is their starting value
  ''' and this class never assigns them.
  ''' </summary>
  Public Property HasDestructionApprovalImport_InvalidImport As Boolean? = Nothing
  Public Property HasDestructionApprovalImport_ValidImport As Boolean? = Nothing
  Public Property HasNoDestructionApprovalImport As Boolean? = Nothing

  ''' <summary>
  ''' Starts as Nothing; this class never sets a count.
  ''' </summary>
  Public Property DestructionApprovalImport_ValidCount As Integer? = Nothing


  Public Property DestructionApproval_ValidImportGrid As Controls.Grids.Grid

  Public Property DestructionApproval_InvalidImportGrid As Controls.Grids.Grid

  ''' <summary>
  ''' Never instantiated here; it is used only through GetType in the grid constructor. Because its
  ''' properties are Shared, every Fields instance shares one set of column objects, and building
  ''' another Fields replaces them.
  ''' </summary>
  Friend Structure DestructionApproval_ValidImportGrid_Columns

    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn
    Public Shared Property ConsignmentClientID As GridColumn
    Public Shared Property DestructionApprovalImportID As GridColumn
    Public Shared Property RowNo As GridColumn
    Public Shared Property AssetSerialNo As GridColumn

  End Structure


  ''' <summary>
  ''' Holds the valid grid's columns plus a separator, the two error message columns and the error
  ''' details button.
  ''' </summary>
  Friend Structure DestructionApproval_InvalidImportGrid_Columns

    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn
    Public Shared Property ConsignmentClientID As GridColumn
    Public Shared Property DestructionApprovalImportID As GridColumn
    Public Shared Property RowNo As GridColumn
    Public Shared Property PostSeparator137657 As GridColumn
    Public Shared Property AssetSerialNo As GridColumn
    Public Shared Property ShortErrorMessage As GridColumn
    Public Shared Property ErrorMessage As GridColumn
    Public Shared Property EditDestructionApprovalButton As GridColumn

  End Structure

End Class

End Namespace
