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
        ' Other names the screens use, each for the kind above it means.
        Hidden = ValueCell
        HiddenID = ValueCell
        SystemColumn = ValueCell
        HiddenColumn = ValueCell
        HiddenText = Text ' shown where the screens give it a caption (stocktake and VAT rate lists), as a text column
        HiddenField = Text ' likewise (the destruction approval import's serial number and error message)
        HiddenInteger = ValueCell
        RadGridViewTextBoxColumn = TextBox
        TextBoxColumn = TextBox
        TextBoxPro = TextBox
        TextBoxField = TextBox
        InbuiltText = Text
        IsText = Text
        Text_Plain = Text
        NonEditableText = Text
        NormalField = Text
        Title = Text
        DATABASE = Text
        Autofit = Text
        Standard = Text
        DataBoundDataColumn = Text
        UnboundText = Text
        Auto = Text
        Indicator = Text
        AliasedColumn = Text
        ReadOnlyTextColumn = Text
        ContainerColumn = Text
        Text_ColumnType = Text
        GridDropDownButton = DropDownButton
        DropDownButtonColumn = DropDownButton
        DropDownButtonPro = DropDownButton
        drggriddropdownbuttoncolumn = DropDownButton
        Image = DropDownButton
        InbuiltDate = [Date]
        SeparatorCell = Separator
        IsSeparator = Separator
        SeparatorColumn = Separator
        Separator_Vertical = Separator
        SEPERATOR = Separator
        UnboundSeperator = Separator
        FieldSeparator = Separator
        spacercolumn = Separator
        HorizontalSeparator = Separator
        DropdownList = ComboBox
        Dropdown = ComboBox
        ComboBoxList = ComboBox
        RadDropDownList = ComboBox
        ComboBox_ColumnType = ComboBox
        IsNumeric = Numeric
        NumberBox = Numeric
        Numeric_ColumnType = Numeric
        IsButton = Button
        ButtonField = Button
        DeleteColumn = Button
        ButtonD = Button
        DefaultButtonColumn = Button
        SelectButton = Button
        NavigationColumn = Button
        ButtonColumn = Button
        Button_ColumnType = Button
        EditButton = Button
        Delete = Button
        DecimalColumn = [Decimal]
        CheckBoxColumn = CheckBox
        UnboundCheckbox = CheckBox
        UIntendedCheckBox = CheckBox
        Numeric_Int = [Integer]
        LongInteger = [Integer]
        Int = [Integer]
        Int32 = [Integer]
        ID = [Integer]
        DatabaseAutoIncrementKey = [Integer]
        DataBoundKeyColumn = [Integer]
        UnboundInt = [Integer]
        TextBoxAutoInc = [Integer]
        NumericWhole = [Integer]
        integercolumn = [Integer]
        BigInteger = [Integer]
        NumberMultiValue20ColSum_NumberInteger = [Integer]
        Boolean_Value = [Boolean]
        bit = [Boolean]
        BooleanLabel_ColumnType = [Boolean]
        Bool = [Boolean]
    End Enum

    Public Enum ColumnSummaryType
        None
        Sum
        Count
        CountExclNull
        Avg = 5
        ' Other names the screens use.
        [Nothing] = None
        _Nothing = None
        NoSummary = None
        DataAggregation = Sum
        Total = Sum
        Average = Avg
    End Enum

    Public Enum DropDownButtonMenuItemType
        Standard
        Normal
        ' Other names the screens use for a plain menu item.
        ButtonOne = Standard
        ConditionalVisible = Standard
        Action = Standard
        None = Standard
        MenuItem = Standard
        Link = Standard
        Button = Standard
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

        ' The screens' argument order: action, caption, permission, image key (the drop-down column's
        ' name), security group, data action and hide-on-disable flags, item type, a second security
        ' group, and the column whose value enables the item.
        Public Sub New(actionName As String, caption As String, Optional designPermissionType As PermissionType? = Nothing,
                       Optional imageKey As Object = Nothing, Optional controlPermissionsSecurityGroup As String = Nothing,
                       Optional isDataAction As Boolean = False, Optional hideOnDisable As Object = Nothing,
                       Optional itemType As DropDownButtonMenuItemType = DropDownButtonMenuItemType.Standard,
                       Optional securityGroup As String = Nothing, Optional enableColumn As Object = Nothing)
            Me.ActionName = actionName
            Me.Caption = caption
            Me.ItemType = itemType
            Me.IsDataAction = isDataAction
            Me.HideOnDisable = CBool(If(hideOnDisable, False))
            Me.EnableColumn = TryCast(enableColumn, GridColumn)
            If designPermissionType.HasValue Then ControlPermissionHelper.DesignPermissionType = designPermissionType.Value
            If Not String.IsNullOrEmpty(securityGroup) Then ControlPermissionHelper.SecurityGroup = securityGroup
            If Not String.IsNullOrEmpty(controlPermissionsSecurityGroup) Then ControlPermissionHelper.SecurityGroup = controlPermissionsSecurityGroup
        End Sub

        Public ReadOnly Property ActionName As String
        Public Property Caption As String
        Public ReadOnly Property ItemType As DropDownButtonMenuItemType
        ''' <summary>The row's flag column that enables the item (none: always enabled); a disabled item is hidden where HideOnDisable.</summary>
        Public ReadOnly Property EnableColumn As GridColumn
        Public ReadOnly Property HideOnDisable As Boolean
    End Class

    ''' <summary>
    ''' A column of a Grid: the data column it shows, how, its caption and width, where it is
    ''' pinned and its permission.
    ''' </summary>
    Public Class GridColumn
        Inherits GridPermissionable

        ' The screens' argument order: name, type, caption, width, pin, permission, four flags (bound to
        ' data, data action, unique, required), max length, min and max value, security group, summary
        ' type and format, a flag, the new row's value, alignment, combo value and display members,
        ' drop-down menu items, display and export formats, the column that enables the cell. Some
        ' screens name the column, its kind, caption, pin and permission otherwise (name, type, heading ...).
        Public Sub New(Optional columnName As String = Nothing, Optional columnType As ColumnType = ColumnType.TextBox, Optional caption As String = Nothing, Optional width As Integer? = Nothing,
                       Optional pinnedPosition As PinnedColumnPosition = PinnedColumnPosition.None, Optional designPermissionType As PermissionType? = Nothing,
                       Optional isDataBound As Boolean = False, Optional isDataAction As Boolean = False, Optional isUnique As Boolean = False,
                       Optional isRequired As Boolean = False, Optional maxLength As Integer? = Nothing, Optional minValue As Object = Nothing,
                       Optional maxValue As Object = Nothing, Optional securityGroup As String = Nothing,
                       Optional summaryType As ColumnSummaryType = ColumnSummaryType.None, Optional summaryFormat As String = Nothing,
                       Optional isHiddenWhenEmpty As Boolean = False, Optional defaultValue As Object = Nothing,
                       Optional textAlignment As ContentAlignment = ContentAlignment.MiddleLeft,
                       Optional valueMember As String = Nothing, Optional displayMember As String = Nothing,
                       Optional dropDownButtonMenuItems As List(Of DropDownButtonMenuItem) = Nothing,
                       Optional formatString As String = Nothing, Optional exportFormatString As String = Nothing, Optional enableColumn As GridColumn = Nothing,
                       Optional minWidth As Object = Nothing, Optional controlPermissionsSecurityGroup As String = Nothing,
                       Optional permissionType As PermissionType? = Nothing, Optional summaryFormatString As String = Nothing, Optional defaultCellStyleFormat As String = Nothing,
                       Optional alignment As ContentAlignment? = Nothing, Optional canChange As Object = Nothing, Optional ruleColumn As String = Nothing,
                       Optional name As String = Nothing, Optional type As ColumnType? = Nothing, Optional heading As String = Nothing,
                       Optional pinPosition As PinnedColumnPosition? = Nothing, Optional security As PermissionType? = Nothing,
                       Optional visible As Boolean = True, Optional lockedWhenParentLocked As Boolean = False)
            Me.ColumnName = If(columnName, name)
            Me.ColumnType = If(type, columnType)
            Me.Caption = If(caption, heading)
            Me.Width = width
            Me.PinnedPosition = If(pinPosition, pinnedPosition)
            Me.IsRequired = isRequired
            ' A button locked with its grid is a data action.
            Me.IsDataAction = isDataAction OrElse lockedWhenParentLocked
            Me.MaxLength = maxLength
            ' Some screens give the same setting under another parameter name.
            Me.FormatString = If(formatString, defaultCellStyleFormat)
            Me.RuleColumn = ruleColumn
            Me.DefaultValue = defaultValue
            Me.SummaryType = summaryType
            Me.SummaryFormat = If(summaryFormat, summaryFormatString)
            Me.ButtonName = columnName
            Me.TextAlignment = If(alignment, textAlignment)
            Me.ValueMember = valueMember
            Me.DisplayMember = displayMember
            If dropDownButtonMenuItems IsNot Nothing Then Me.DropDownButtonMenuItems.AddRange(dropDownButtonMenuItems)
            Me.EnableColumn = enableColumn
            If minWidth IsNot Nothing Then Me.MinWidth = CInt(minWidth)
            If designPermissionType.HasValue Then ControlPermissionHelper.DesignPermissionType = designPermissionType.Value
            If security.HasValue Then ControlPermissionHelper.DesignPermissionType = security.Value
            If permissionType.HasValue Then ControlPermissionHelper.DesignPermissionType = permissionType.Value
            If Not String.IsNullOrEmpty(securityGroup) Then ControlPermissionHelper.SecurityGroup = securityGroup
            If Not String.IsNullOrEmpty(controlPermissionsSecurityGroup) Then ControlPermissionHelper.SecurityGroup = controlPermissionsSecurityGroup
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
        ''' <summary>The row's flag column that lets the cell take edits (none: always); the Grid refuses them where it is false.</summary>
        Public Property RuleColumn As String
        ''' <summary>The value a new row starts with (none: empty).</summary>
        Public Property DefaultValue As Object
        ''' <summary>The grid that shows the column (set as it builds its columns).</summary>
        Friend Property Grid As Grid
        Public Property SummaryType As ColumnSummaryType
        Public Property SummaryFormat As String
        Public Property MinWidth As Integer?
        Public Property ButtonName As String
        Public Property TextAlignment As ContentAlignment
        ''' <summary>The combo column's choices: the data column of the value and the one shown.</summary>
        Public Property ValueMember As String
        Public Property DisplayMember As String
        Public ReadOnly Property DropDownButtonMenuItems As New List(Of DropDownButtonMenuItem)
        ''' <summary>The row's flag column that enables the button cell (none: always enabled).</summary>
        Public ReadOnly Property EnableColumn As GridColumn

        ''' <summary>The screens name a column by its GridColumn where a column name is asked (row values, combo data).</summary>
        Public Shared Widening Operator CType(column As GridColumn) As String
            Return column?.ColumnName
        End Operator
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

        ''' <summary>
        ''' The value of a column; Nothing for DBNull or a column the data lacks. Setting a column the
        ''' data lacks (the grid's own flag columns) adds it to the data first.
        ''' </summary>
        Public Property Value(columnName As String) As Object
            Get
                Dim row = DataRow
                If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return Nothing
                Dim v = row(columnName)
                Return If(v Is DBNull.Value, Nothing, v)
            End Get
            Set(newValue As Object)
                Dim row = DataRow
                If row Is Nothing Then Exit Property
                If Not row.Table.Columns.Contains(columnName) Then row.Table.Columns.Add(columnName, GetType(Object))
                row(columnName) = If(newValue, DBNull.Value)
            End Set
        End Property

        ''' <summary>row(column) reads or sets a value as Value does.</summary>
        Default Public Property Item(columnName As String) As Object
            Get
                Return Value(columnName)
            End Get
            Set(newValue As Object)
                Value(columnName) = newValue
            End Set
        End Property

        ''' <summary>The value to validate: the row's value as edited, an empty text counting as none.</summary>
        Public Function ValidationValue(columnName As String) As Object
            Dim v = Value(columnName)
            Return If(TypeOf v Is String AndAlso CStr(v) = "", Nothing, v)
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
