' Builds the controls and grid column definitions for an editor screen that lists an asset service
' item's files. The constructor creates the header labels and four buttons, and puts the three
' data-action buttons under the "Asset Processing" security group. It then fills every shared
' column property of Grid_Columns before creating Grid from that structure's type. Because those
' column properties are Shared, each new Fields instance replaces the columns seen through
' Grid_Columns by any earlier instance. The four item properties start as Nothing, and the
' constructor does not set them.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace AssetServiceItem_File.Editor
Public Class Fields
    Implements IFields


#Region " Private "
    Private ReadOnly _cfg As Configuration
#End Region

#Region " Public "
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    ''' <summary>
    ''' HeaderPanelUserInfoLabel is not created by the constructor, so it stays Nothing until a
    ''' caller assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label
    ''' <summary>
    ''' Nullable, with a default of 5014 that a caller can override or set to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5014
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property Main_AddVideoButton As Button
    Public Property Main_AddPhotoButton As Button

    ''' <summary>
    ''' None of these four is set in the constructor. The nullable IDs let "no value yet" be told
    ''' apart from an ID of 0.
    ''' </summary>
    Public Property AssetServiceItemFullName As String = Nothing

    Public Property AssetServiceItemID As Integer? = Nothing

    Public Property ClientID As Integer? = Nothing

    Public Property SourceFilePath As String = Nothing

    ''' <summary>
    ''' Assigned once, at the end of the constructor, after every Grid_Columns property has been
    ''' set.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Order matters here: Grid is built from GetType(Grid_Columns) only after all of that
    ''' structure's shared properties already hold columns.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Header
        HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Drawing.Color.White,
            .Caption = "Asset Processing Images"
        }

        ' Unlike the title, the subtitle is given no Caption here.
        HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Drawing.Color.Yellow
        }

        ' Close is the only one of the four buttons not marked IsDataAction and not placed under a
        ' security group.
        MainCancelButton = New Button() With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Marked IsDataAction; its security group is set through ControlPermissions in the
        ' statement after the initializer.
        MainSaveButton = New Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }

        MainSaveButton.ControlPermissions.SecurityGroup = "Asset Processing"

        ' The capture buttons are 23 high, against 29 for Save and Close, and get the same
        ' data-action flag and security group as Save. The F2 and F1 are caption text only; no key
        ' handling appears in this class.
        Main_AddVideoButton = New Button() With {
            .Caption = "Record &Video (F2)",
            .Name = "AddVideo",
            .Height = 23,
            .IsDataAction = True
        }
        Main_AddVideoButton.ControlPermissions.SecurityGroup = "Asset Processing"

        Main_AddPhotoButton = New Button() With {
            .Caption = "Take &Photo (F1)",
            .Name = "AddPhoto",
            .Height = 23,
            .IsDataAction = True
        }
        Main_AddPhotoButton.ControlPermissions.SecurityGroup = "Asset Processing"

        ' Grid 
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like COLUMN_ISVALID, these COLUMN_* columns use literal names, the Text type and
        ' PermissionType.Hidden, and leave every optional argument as Nothing or False.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only COLUMN_* column with a value (21) in the fourth argument and a pin,
        ' PinnedColumnPosition.Left.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' From here on, the names come from AssetServiceFile.Fields constants instead of literals.
        ' The three ID columns are Numeric and Hidden, like the COLUMN_* ones.
        Grid_Columns.AssetServiceFileID = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceFile.Fields.ASSETSERVICEFILEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetServiceItemID = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceFile.Fields.ASSETSERVICEITEMID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FileRefID = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceFile.Fields.FILEREFID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the first visible column (PermissionType.View, header "File Name"). It is also
        ' the first to pass "Asset Processing" as its fourteenth argument, the same group string
        ' given to the buttons and the Grid.
        Grid_Columns.FileRefFullName = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceFile.Fields.FILEREFFULLNAME, ColumnType.Text, "File Name", Nothing, PinnedColumnPosition.None, PermissionType.View,
                                                      False, False, False, False, 1035, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf splits the header over two lines. Both format strings give group separators
        ' and one decimal place: 1234.56 shows as "1,234.6", and 0.04 shows as "0.0".
        Grid_Columns.FileSizeMB = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceFile.Fields.FILESIZEMB, ColumnType.Numeric, "File" & vbCrLf & "Size (MB)", 90, PinnedColumnPosition.None, PermissionType.View,
                                                 False, False, False, False, Nothing, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing,
                                                 ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0", "n1", Nothing)
        Grid_Columns.LastUpdatedText = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceFile.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.View,
                                                      False, False, False, False, 25, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the data columns, the two Button columns have literal GRID_ names. Both pin right
        ' with PermissionType.Search and differ in which of the four booleans is True: the first
        ' here, the second for DeleteButton.
        Grid_Columns.ExtOpenFileButton = New GridColumn("GRID_EXTOPENFILEBUTTON", ColumnType.Button, "View Photo / Video", 134, PinnedColumnPosition.Right, PermissionType.Search,
                                                        True, False, False, False, Nothing, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Search,
                                                   False, True, False, False, Nothing, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Built last, from the Grid_Columns type and the same ASSETSERVICEFILEID constant as the
        ' hidden AssetServiceFileID column, with PermissionType.Search and the "Asset Processing"
        ' group.
        Grid = New Grid("Grid",
                         GetType(Grid_Columns),
                         GALROREN.Common.DAL.Silos.AssetServiceFile.Fields.ASSETSERVICEFILEID,
                         PermissionType.Search,
                         False, False, False, False, False, False,
                         "Asset Processing",
                         False, Nothing, Nothing, Nothing, False, True)

    End Sub
#End Region
    ''' <summary>
    ''' The fourteen column definitions live on the type, not on a Fields instance, and Friend
    ''' limits the structure to this assembly.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Shadows Property COLUMN_ISVALID As GridColumn
        Public Shared Shadows Property COLUMN_HASCHANGED As GridColumn
        Public Shared Shadows Property COLUMN_ISDELETED As GridColumn
        Public Shared Shadows Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Shadows Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Shadows Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetServiceFileID As GridColumn
        Public Shared Property AssetServiceItemID As GridColumn
        Public Shared Property FileRefID As GridColumn
        Public Shared Property FileRefFullName As GridColumn
        Public Shared Property FileSizeMB As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        Public Shared Property ExtOpenFileButton As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure
End Class
End Namespace
