Imports System.Reflection
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Controls.Grids

    ''' <summary>
    ''' A screen's data grid. Its columns are the GridColumn values of the Shared properties of the
    ''' columns type given to the constructor; RefreshGrid shows a DataTable's rows. Edits mark it
    ''' dirty and raise GridChanged; button cells raise ButtonClick with the column name. ErrorData
    ''' collects rows that failed to save, with SuccessCount and ErrorCount.
    ''' </summary>
    Public Class Grid
        Inherits Base.BaseControl

        Friend ReadOnly TelerikGrid As New BaseGrid With {.Dock = DockStyle.Fill}
        Private ReadOnly _columnsType As Type
        Private _columns As New List(Of GridColumn)
        Private _actionsMenu As RadContextMenu

        ' The screens' handlers take the row (and the column) the event is about.
        Public Event GridChanged(ByVal sender As Object, ByVal row As GridRow)
        Public Event ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        Public Event RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
        Public Event RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        Public Event CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
        Public Event CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
        ' A double click on a child (hierarchy) row; this grid shows no child rows, so it is not raised.
        Public Event ChildRowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

        Public Sub New(name As String, columnsType As Type, Optional keyColumnName As String = Nothing, Optional designPermissionType As PermissionType? = Nothing,
                       Optional p5 As Boolean = False, Optional isDeletable As Boolean = False, Optional isSortable As Boolean = True,
                       Optional isMultiSelect As Boolean = False, Optional isEditable As Boolean = False, Optional isFilterable As Boolean = False,
                       Optional securityGroup As String = Nothing, Optional isInsertable As Boolean = False,
                       Optional p13 As Object = Nothing, Optional p14 As Object = Nothing, Optional p15 As Object = Nothing,
                       Optional p16 As Boolean = False, Optional p17 As Boolean = False)
            Me.Name = name
            _columnsType = columnsType
            Me.KeyColumnName = keyColumnName
            ' The flag after the security group: the maintenance lists (Titles, Hauliers, VAT rates ...)
            ' take new rows in the grid's last row; a DataBinder may switch IsInsertable on later.
            Me.IsInsertable = isInsertable
            Controls.Add(TelerikGrid)
            Dock = DockStyle.Fill
            ' The screens' permission argument is the grid's state before its rows load: the runtime
            ' layer, which their DataBinders set again (Enabled, ReadOnly ...) once the rows are in.
            If designPermissionType.HasValue Then ControlPermissionHelper.RuntimePermissionType = designPermissionType.Value
            If Not String.IsNullOrEmpty(securityGroup) Then ControlPermissionHelper.SecurityGroup = securityGroup
            AddHandler TelerikGrid.CellValueChanged, AddressOf TelerikGrid_CellValueChanged
            AddHandler TelerikGrid.CommandCellClick, Sub(s, e) If Not Settings.WFSV.IsSuppressEvents Then CommandCellClick(e)
            AddHandler TelerikGrid.CellClick, Sub(s, e) If Not Settings.WFSV.IsSuppressEvents Then RaiseEvent RowClick(Me, FindColumn(e.ColumnName), New GridRow(Me, e.RowIndex))
            AddHandler TelerikGrid.CellDoubleClick, Sub(s, e) If Not Settings.WFSV.IsSuppressEvents Then RaiseEvent RowDoubleClick(Me, New GridRow(Me, e.RowIndex))
            ' A cell of a column whose current permission is not full access takes no edit (typing, a tick, a
            ' choice), nor one of a column with a rule column on a row whose rule column is false; a row without
            ' its value (a new row) takes them.
            AddHandler TelerikGrid.GridControl.CellBeginEdit, Sub(s, e)
                                                                  Dim column = FindColumn(TelerikGrid.GridControl.Columns(e.ColumnIndex).Name)
                                                                  If column Is Nothing Then Exit Sub
                                                                  e.Cancel = column.ControlPermissions.CurrentPermissionType <> PermissionType.FullAccess OrElse
                                                                      column.RuleColumn IsNot Nothing AndAlso Not CBool(If(New GridRow(Me, e.RowIndex).Value(column.RuleColumn), True))
                                                              End Sub
            AddHandler TelerikGrid.GridControl.EditingControlShowing, Sub(s, e) RaiseEvent CellEditorInitialised(Me, FindColumn(TelerikGrid.GridControl.CurrentCell.OwningColumn.Name), New GridRow(Me, TelerikGrid.GridControl.CurrentCell.RowIndex))
        End Sub

        Friend Overrides ReadOnly Property TelerikControl As Telerik.WinControls.RadControl
            Get
                Return TelerikGrid
            End Get
        End Property

        Public ReadOnly Property KeyColumnName As String
        Public Property IsInsertable As Boolean
        Public Property IsDirty As Boolean
        Public Property IsInitialised As Boolean
        Public Property Data As DataTable
        Public Property ErrorData As DataTable
        Public Property SaveErrorMessage As String
        Public Property SuccessCount As Integer
        Public Property ErrorCount As Integer

        Public ReadOnly Property Columns As List(Of GridColumn)
            Get
                Return _columns
            End Get
        End Property

        ''' <summary>The column of the given name, Nothing if the grid has none.</summary>
        Public Function FindColumn(columnName As String) As GridColumn
            Return _columns.FirstOrDefault(Function(c) c.ColumnName = columnName)
        End Function

        Public ReadOnly Property HasError As Boolean
            Get
                Return ErrorCount > 0
            End Get
        End Property

        Public ReadOnly Property IsSuccess As Boolean
            Get
                Return ErrorCount = 0
            End Get
        End Property

        Public ReadOnly Property IsPartialSuccess As Boolean
            Get
                Return ErrorCount > 0 AndAlso SuccessCount > 0
            End Get
        End Property

        Public Sub ResetCounts()
            SuccessCount = 0
            ErrorCount = 0
            SaveErrorMessage = Nothing
            ErrorData?.Clear()
        End Sub

        ''' <summary>Reads the columns from the columns type and builds the grid's columns.</summary>
        Public Sub Initialise()
            _columns = New List(Of GridColumn)
            If _columnsType IsNot Nothing Then
                For Each prop In _columnsType.GetProperties(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                    Dim column = TryCast(prop.GetValue(Nothing), GridColumn)
                    If column IsNot Nothing Then _columns.Add(column)
                Next
                ' Some screens hold their columns in Shared fields.
                For Each field In _columnsType.GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                    Dim column = TryCast(field.GetValue(Nothing), GridColumn)
                    If column IsNot Nothing AndAlso Not _columns.Contains(column) Then _columns.Add(column)
                Next
            End If
            RebuildColumns()
            IsInitialised = True
        End Sub

        Private Sub RebuildColumns()
            TelerikGrid.Columns.Clear()
            For Each column In _columns
                column.Grid = Me
                Dim telerikColumn As GridViewDataColumn
                ' A column that carries menu items is a drop-down button, whatever kind it names.
                Dim kind = If(column.DropDownButtonMenuItems.Count > 0, ColumnType.DropDownButton, column.ColumnType)
                Select Case kind
                    Case ColumnType.CheckBox, ColumnType.Boolean
                        telerikColumn = New GridViewCheckBoxColumn
                    Case ColumnType.Button, ColumnType.DropDownButton
                        telerikColumn = New ButtonGridColumn With {.DefaultText = column.Caption, .UseDefaultText = True}
                    Case ColumnType.ComboBox
                        telerikColumn = New ComboBoxGridColumn
                    Case Else
                        telerikColumn = New GridViewTextBoxColumn
                End Select
                telerikColumn.Name = column.ColumnName
                telerikColumn.FieldName = column.ColumnName
                telerikColumn.HeaderText = If(kind = ColumnType.Button OrElse kind = ColumnType.DropDownButton, "", column.Caption)
                telerikColumn.Width = If(column.Width, 100)
                ' Columns without a caption (keys, flags) are not shown. Text columns (Text stands for
                ' several kinds) and date columns take edits where their permission is full access.
                telerikColumn.IsVisible = Not column.IsHidden AndAlso (Not String.IsNullOrEmpty(column.Caption) OrElse column.Width.HasValue) AndAlso column.ColumnType <> ColumnType.ValueCell
                telerikColumn.ReadOnly = column.IsReadOnly OrElse Not TypeOf telerikColumn Is GridViewCheckBoxColumn AndAlso Not TypeOf telerikColumn Is GridViewComboBoxColumn AndAlso column.ColumnType <> ColumnType.TextBox AndAlso column.ColumnType <> ColumnType.Numeric AndAlso column.ColumnType <> ColumnType.Integer AndAlso column.ColumnType <> ColumnType.Number AndAlso Not ((column.ColumnType = ColumnType.Text OrElse column.ColumnType = ColumnType.Date) AndAlso column.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess)
                If TypeOf telerikColumn Is ButtonGridColumn Then telerikColumn.ReadOnly = column.IsReadOnly
                telerikColumn.PinPosition = column.PinnedPosition
                telerikColumn.FormatString = column.FormatString
                telerikColumn.TextAlignment = column.TextAlignment
                ' A text column shown without a caption is the row's error mark (a click shows its message), not an input.
                If String.IsNullOrEmpty(column.Caption) AndAlso TypeOf telerikColumn Is GridViewTextBoxColumn Then telerikColumn.ReadOnly = True
                TelerikGrid.Columns.Add(telerikColumn)
            Next
            TelerikGrid.BuildColumns()
        End Sub

        ''' <summary>
        ''' Shows the rows of the data; the row with the key value is selected again. Rows put back after a
        ''' failed save (their error flag set) keep the grid dirty, as their DataBinders mark it: Save retries
        ''' them and Cancel reloads the grid.
        ''' </summary>
        Public Sub RefreshGrid(data As DataTable, Optional keyValue As Object = Nothing)
            If Not IsInitialised Then Initialise()
            Dim previousKey = If(keyValue, CurrentRow?.Value(If(KeyColumnName, "")))
            Me.Data = data
            ' A new row starts with its columns' default values.
            For Each column In _columns.Where(Function(c) c.DefaultValue IsNot Nothing AndAlso data IsNot Nothing AndAlso data.Columns.Contains(c.ColumnName))
                data.Columns(column.ColumnName).DefaultValue = column.DefaultValue
            Next
            TelerikGrid.DataSource = data
            IsDirty = data IsNot Nothing AndAlso data.Columns.Contains("COLUMN_ERRORFLAG") AndAlso data.Rows.Cast(Of DataRow)().Any(Function(r) r.RowState <> DataRowState.Deleted AndAlso Object.Equals(r("COLUMN_ERRORFLAG"), True))
            If previousKey IsNot Nothing AndAlso KeyColumnName IsNot Nothing Then SelectRow(previousKey)
        End Sub

        Public Sub Clear()
            If Data IsNot Nothing Then Data.Clear()
            IsDirty = False
        End Sub

        ''' <summary>
        ''' The row the cursor is on. Screens pass True where they check the row live (an unfinished
        ''' edit must still count, e.g. to block saving): the cell being edited is committed first.
        ''' </summary>
        Public ReadOnly Property CurrentRow(Optional isLive As Boolean = False) As GridRow
            Get
                If isLive Then TelerikGrid.EndEdit()
                Dim index = TelerikGrid.CurrentRowIndex
                Return If(index < 0, Nothing, New GridRow(Me, index))
            End Get
        End Property

        ''' <summary>Selects the row whose key column holds the value.</summary>
        Public Sub SelectRow(keyValue As Object)
            If KeyColumnName Is Nothing OrElse keyValue Is Nothing Then Exit Sub
            For i = 0 To TelerikGrid.RowCount - 1
                Dim row = TelerikGrid.GetDataRow(i)
                If row IsNot Nothing AndAlso row.Table.Columns.Contains(KeyColumnName) AndAlso Object.Equals(row(KeyColumnName), keyValue) Then
                    TelerikGrid.CurrentRowIndex = i
                    Exit Sub
                End If
            Next
        End Sub

        Public Sub DeleteCurrentRow()
            Dim row = CurrentRow?.DataRow
            If row Is Nothing Then Exit Sub
            Dim current = CurrentRow
            ' The cursor moves to the row above (else below) first: the grid must not move it onto the
            ' blank row, which would start another new row while it drops the deleted one.
            Dim other = If(current.RowIndex > 0, current.RowIndex - 1, current.RowIndex + 1)
            If TelerikGrid.GetDataRow(other) Is Nothing Then TelerikGrid.GridControl.CurrentCell = Nothing Else TelerikGrid.CurrentRowIndex = other
            row.Delete()
            IsDirty = True
            RaiseEvent GridChanged(Me, current)
        End Sub

        ''' <summary>
        ''' Moves the current row one place up: it swaps its SORTORDER value with the row above and
        ''' marks both rows changed, so the save sends the new order.
        ''' </summary>
        Public Sub SortUp()
            MoveCurrentRow(-1)
        End Sub

        ''' <summary>Moves the current row one place down, as SortUp does upwards.</summary>
        Public Sub SortDown()
            MoveCurrentRow(1)
        End Sub

        Private Sub MoveCurrentRow(offset As Integer)
            Const sortOrderColumn As String = "SORTORDER"
            Dim index = TelerikGrid.CurrentRowIndex
            Dim row = TelerikGrid.GetDataRow(index)
            Dim other = TelerikGrid.GetDataRow(index + offset)
            If row Is Nothing OrElse other Is Nothing OrElse Not row.Table.Columns.Contains(sortOrderColumn) Then Exit Sub
            Dim sortOrder = row(sortOrderColumn)
            row(sortOrderColumn) = other(sortOrderColumn)
            other(sortOrderColumn) = sortOrder
            For Each changedRow In {row, other}
                If changedRow.Table.Columns.Contains("COLUMN_HASCHANGED") Then changedRow("COLUMN_HASCHANGED") = True
            Next
            IsDirty = True
            ' The rows are shown in SORTORDER order, so the moved row takes its new place; the cursor follows it.
            row.Table.DefaultView.Sort = sortOrderColumn
            For i = 0 To TelerikGrid.RowCount - 1
                If TelerikGrid.GetDataRow(i) Is row Then TelerikGrid.CurrentRowIndex = i
            Next
        End Sub

        Public Sub RepaintCurrentRow()
            TelerikGrid.InvalidateRow(TelerikGrid.CurrentRowIndex)
        End Sub

        ''' <summary>Gives a combo column its choices.</summary>
        Public Sub SetComboData(columnName As String, data As DataTable)
            Dim column = TryCast(TelerikGrid.Columns.FirstOrDefault(Function(c) c.Name = columnName), ComboBoxGridColumn)
            If column Is Nothing Then Exit Sub
            column.data = data
            column.DataSource = data
            ' The column's own value and display members where it names them, else the data column of its own
            ' name (the key) and the name beside it (STOCKLOCATIONID, STOCKLOCATIONNAME), else the first two data columns.
            Dim gridColumn = FindColumn(columnName)
            If data IsNot Nothing AndAlso data.Columns.Count >= 2 Then
                Dim keyColumn = If(data.Columns(columnName), data.Columns(0))
                Dim nameColumn = If(data.Columns(System.Text.RegularExpressions.Regex.Replace(keyColumn.ColumnName, "id$", "name", System.Text.RegularExpressions.RegexOptions.IgnoreCase)), data.Columns(1))
                column.ValueMember = If(gridColumn?.ValueMember, keyColumn.ColumnName)
                column.DisplayMember = If(gridColumn?.DisplayMember, If(nameColumn Is keyColumn, data.Columns(1), nameColumn).ColumnName)
            End If
            TelerikGrid.BuildColumns()
        End Sub

        ''' <summary>
        ''' Gives the drop-down being opened (the screens call it as a combo cell's editor starts) these
        ''' choices; its column keeps its own, by which every row shows its value.
        ''' </summary>
        Public Sub RebindCombo(data As DataTable)
            Dim editor = TryCast(TelerikGrid.GridControl.EditingControl, System.Windows.Forms.ComboBox)
            Dim column = TryCast(TelerikGrid.GridControl.CurrentCell?.OwningColumn, DataGridViewComboBoxColumn)
            If editor Is Nothing OrElse column Is Nothing Then Exit Sub
            Dim value = TelerikGrid.GridControl.CurrentCell.Value
            editor.DataSource = Nothing
            editor.Items.Clear()
            editor.DisplayMember = column.DisplayMember
            editor.ValueMember = column.ValueMember
            editor.DataSource = data
            editor.SelectedIndex = -1
            If value IsNot Nothing AndAlso value IsNot DBNull.Value Then editor.SelectedValue = value
        End Sub

        ''' <summary>
        ''' A button cell raises ButtonClick with its column's name. A drop-down button cell opens its
        ''' menu instead: the items the user may see, each enabled by the row's flag column (or hidden
        ''' where it hides when disabled), each raising ButtonClick with its action name.
        ''' </summary>
        Private Sub CommandCellClick(e As GridViewCellEventArgs)
            Dim column = FindColumn(e.ColumnName)
            Dim row As New GridRow(Me, e.RowIndex)
            If Not IsFlagSet(column?.EnableColumn, row) Then Exit Sub
            If column Is Nothing OrElse column.DropDownButtonMenuItems.Count = 0 Then
                RaiseEvent ButtonClick(Me, e.ColumnName, row)
                Exit Sub
            End If
            _actionsMenu?.Dispose()
            _actionsMenu = New RadContextMenu
            For Each item In column.DropDownButtonMenuItems
                item.ApplyPermissionType()
                Dim isEnabled = Not item.IsReadOnly AndAlso IsFlagSet(item.EnableColumn, row)
                Dim menuItem As New RadMenuItem With {.Name = item.ActionName, .Text = item.Caption, .Enabled = isEnabled,
                    .Visibility = If(item.IsHidden OrElse Not isEnabled AndAlso item.HideOnDisable, Telerik.WinControls.ElementVisibility.Collapsed, Telerik.WinControls.ElementVisibility.Visible)}
                Dim actionName = item.ActionName
                AddHandler menuItem.Click, Sub(s, a) RaiseEvent ButtonClick(Me, actionName, row)
                _actionsMenu.Items.Add(menuItem)
            Next
            Dim cell = TelerikGrid.GridControl.GetCellDisplayRectangle(TelerikGrid.GridControl.Columns(e.ColumnName).Index, e.RowIndex, False)
            _actionsMenu.Show(TelerikGrid.GridControl, New Point(cell.Left, cell.Bottom))
        End Sub

        Private Shared Function IsFlagSet(flagColumn As GridColumn, row As GridRow) As Boolean
            Return flagColumn Is Nothing OrElse CBool(If(row.Value(flagColumn.ColumnName), False))
        End Function

        Private Sub TelerikGrid_CellValueChanged(sender As Object, e As GridViewCellEventArgs)
            If Settings.WFSV.IsSuppressEvents Then Exit Sub
            IsDirty = True
            Dim row = New GridRow(Me, e.RowIndex)
            ' The screens save the rows whose COLUMN_HASCHANGED flag is set.
            If row.DataRow IsNot Nothing AndAlso row.DataRow.Table.Columns.Contains("COLUMN_HASCHANGED") Then row.Value("COLUMN_HASCHANGED") = True
            RaiseEvent CellValueChanged(Me, FindColumn(e.ColumnName), row)
            RaiseEvent GridChanged(Me, row)
        End Sub

        Public Overrides Property ForeColor As Color
            Get
                Return TelerikGrid.ForeColor
            End Get
            Set(value As Color)
                TelerikGrid.ForeColor = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return TelerikGrid.GridControl.BackgroundColor
            End Get
            Set(value As Color)
                If value = Color.Transparent OrElse value = Color.Empty Then Exit Property
                TelerikGrid.GridControl.BackgroundColor = value
            End Set
        End Property

        Public Overrides Sub ApplyFullAccess()
            MyBase.ApplyFullAccess()
            TelerikGrid.ReadOnly = False
            ' A grid with no column to type into (Stocktake Details' Stock Cages: its counts are designed read-only) offers no blank row.
            TelerikGrid.AllowAddNewRow = IsInsertable AndAlso TelerikGrid.Columns.Any(Function(c) c.IsVisible AndAlso Not c.ReadOnly AndAlso Not TypeOf c Is ButtonGridColumn AndAlso FindColumn(c.Name).ControlPermissions.CurrentPermissionType = PermissionType.FullAccess)
        End Sub

        Public Overrides Sub ApplyReadOnly()
            MyBase.ApplyReadOnly()
            TelerikGrid.ReadOnly = True
            TelerikGrid.AllowAddNewRow = False
        End Sub

    End Class

End Namespace
