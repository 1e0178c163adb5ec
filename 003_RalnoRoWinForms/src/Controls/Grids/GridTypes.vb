Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Controls.Grids

    Public Enum ColumnType
        Text
        Numeric
        [Integer]
        Number
        [Decimal]
        [Boolean]
        CheckBox
        TextBox
        [String]
        Separator
        Button
        DropDownButton
        ComboBox
        [Date]
        DateTime
        Time
        Label
        ValueCell
    End Enum

    Public Enum ColumnSummaryType
        None
        Sum
        Count
        CountExclNull
        Avg = 5
    End Enum

    Public Enum DropDownButtonMenuItemType
        Standard
        Normal
    End Enum

    ''' <summary>A permission holder for a grid column or a drop-down button menu item.</summary>
    Public MustInherit Class GridPermissionable
        Implements IPermissionable

        Protected Sub New()
            ControlPermissionHelper = New ControlPermissionHelper(Me)
        End Sub

        Public Property ControlPermissionHelper As ControlPermissionHelper Implements IPermissionable.ControlPermissionHelper

        Public ReadOnly Property ControlPermissions As ControlPermissionHelper
            Get
                Return ControlPermissionHelper
            End Get
        End Property

        Public Property IsFilter As Boolean Implements IPermissionable.IsFilter
        Public Property IsReadOnly As Boolean Implements IPermissionable.IsReadOnly
        Public Property IsHidden As Boolean
        Public Property ReadOnlyBackColor As Color = Color.FromArgb(236, 236, 236) Implements IPermissionable.ReadOnlyBackColor
        Public Property FullAccessBackColor As Color = Color.White Implements IPermissionable.FullAccessBackColor
        Public Property IsDataAction As Boolean
        ''' <summary>Raised when the permission changes how the grid must show this item.</summary>
        Public Event PermissionApplied As EventHandler

        Public Sub ApplyPermissionType() Implements IPermissionable.ApplyPermissionType
            Select Case ControlPermissionHelper.CurrentPermissionType
                Case PermissionType.AccessDenied
                    ApplyAccessDenied()
                Case PermissionType.ReadOnly
                    ApplyReadOnly()
                Case Else
                    ApplyFullAccess()
            End Select
            RaiseEvent PermissionApplied(Me, EventArgs.Empty)
        End Sub

        Public Sub ApplyFullAccess() Implements IPermissionable.ApplyFullAccess
            IsReadOnly = False
            IsHidden = False
        End Sub

        Public Sub ApplyReadOnly() Implements IPermissionable.ApplyReadOnly
            IsReadOnly = True
            IsHidden = False
        End Sub

        Public Sub ApplyAccessDenied() Implements IPermissionable.ApplyAccessDenied
            IsReadOnly = True
            IsHidden = True
        End Sub
    End Class

    ''' <summary>An action offered by a drop-down button column.</summary>
    Public Class DropDownButtonMenuItem
        Inherits GridPermissionable

        Public Sub New(actionName As String, caption As String, Optional itemType As DropDownButtonMenuItemType = DropDownButtonMenuItemType.Standard,
                       Optional designPermissionType As PermissionType? = Nothing, Optional isDataAction As Boolean = False,
                       Optional securityGroup As String = Nothing, Optional p7 As Object = Nothing, Optional p8 As Object = Nothing,
                       Optional p9 As Object = Nothing, Optional p10 As Object = Nothing)
            Me.ActionName = actionName
            Me.Caption = caption
            Me.ItemType = itemType
            Me.IsDataAction = isDataAction
            If designPermissionType.HasValue Then ControlPermissionHelper.DesignPermissionType = designPermissionType.Value
            If Not String.IsNullOrEmpty(securityGroup) Then ControlPermissionHelper.SecurityGroup = securityGroup
        End Sub

        Public ReadOnly Property ActionName As String
        Public Property Caption As String
        Public ReadOnly Property ItemType As DropDownButtonMenuItemType
    End Class

    ''' <summary>
    ''' A column of a Grid: the data column it shows, how, its caption and width, where it is
    ''' pinned and its permission.
    ''' </summary>
    Public Class GridColumn
        Inherits GridPermissionable

        Public Sub New(columnName As String, columnType As ColumnType, Optional caption As String = Nothing, Optional width As Integer? = Nothing,
                       Optional pinnedPosition As PinnedColumnPosition = PinnedColumnPosition.None, Optional designPermissionType As PermissionType? = Nothing,
                       Optional isRequired As Boolean = False, Optional isDataAction As Boolean = False, Optional isMultiline As Boolean = False,
                       Optional isSortable As Boolean = False, Optional maxLength As Integer? = Nothing, Optional formatString As String = Nothing,
                       Optional ruleColumn As String = Nothing, Optional securityGroup As String = Nothing,
                       Optional summaryType As ColumnSummaryType = ColumnSummaryType.None, Optional summaryFormat As String = Nothing,
                       Optional isHiddenWhenEmpty As Boolean = False, Optional buttonName As String = Nothing,
                       Optional textAlignment As ContentAlignment = ContentAlignment.MiddleLeft,
                       Optional p20 As Object = Nothing, Optional p21 As Object = Nothing, Optional p22 As Object = Nothing,
                       Optional p23 As Object = Nothing, Optional p24 As Object = Nothing, Optional p25 As Object = Nothing)
            Me.ColumnName = columnName
            Me.ColumnType = columnType
            Me.Caption = caption
            Me.Width = width
            Me.PinnedPosition = pinnedPosition
            Me.IsRequired = isRequired
            Me.IsDataAction = isDataAction
            Me.MaxLength = maxLength
            Me.FormatString = formatString
            Me.RuleColumn = ruleColumn
            Me.SummaryType = summaryType
            Me.ButtonName = buttonName
            Me.TextAlignment = textAlignment
            If designPermissionType.HasValue Then ControlPermissionHelper.DesignPermissionType = designPermissionType.Value
            If Not String.IsNullOrEmpty(securityGroup) Then ControlPermissionHelper.SecurityGroup = securityGroup
        End Sub

        Public ReadOnly Property ColumnName As String
        Public ReadOnly Property Name As String
            Get
                Return ColumnName
            End Get
        End Property
        Public ReadOnly Property ColumnType As ColumnType
        Public Property Caption As String
        Public Property Width As Integer?
        Public Property PinnedPosition As PinnedColumnPosition
        Public Property IsRequired As Boolean
        Public Property MaxLength As Integer?
        Public Property FormatString As String
        Public Property RuleColumn As String
        Public Property SummaryType As ColumnSummaryType
        Public Property ButtonName As String
        Public Property TextAlignment As ContentAlignment
        Public ReadOnly Property DropDownButtonMenuItems As New List(Of DropDownButtonMenuItem)
    End Class

    ''' <summary>One row of a Grid: its values by column name.</summary>
    Public Class GridRow
        Private ReadOnly _grid As Grid

        Friend Sub New(grid As Grid, rowIndex As Integer)
            _grid = grid
            Me.RowIndex = rowIndex
        End Sub

        Public ReadOnly Property RowIndex As Integer

        Public ReadOnly Property DataRow As DataRow
            Get
                Return _grid.TelerikGrid.GetDataRow(RowIndex)
            End Get
        End Property

        ''' <summary>The value of a column; Nothing for DBNull or a column the data lacks.</summary>
        Public Function Value(columnName As String) As Object
            Dim row = DataRow
            If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return Nothing
            Dim v = row(columnName)
            Return If(v Is DBNull.Value, Nothing, v)
        End Function

        ''' <summary>The value the row had when loaded (before edits), for validation.</summary>
        Public Function ValidationValue(columnName As String) As Object
            Dim row = DataRow
            If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return Nothing
            If row.RowState = DataRowState.Added OrElse row.RowState = DataRowState.Detached OrElse Not row.HasVersion(DataRowVersion.Original) Then Return Value(columnName)
            Dim v = row(columnName, DataRowVersion.Original)
            Return If(v Is DBNull.Value, Nothing, v)
        End Function

        Public ReadOnly Property IsNewRow As Boolean
            Get
                Return _grid.TelerikGrid.IsNewRow(RowIndex)
            End Get
        End Property

        Public ReadOnly Property IsAdded As Boolean
            Get
                Dim row = DataRow
                Return row IsNot Nothing AndAlso row.RowState = DataRowState.Added
            End Get
        End Property
    End Class

End Namespace
