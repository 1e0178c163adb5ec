' Stand-in for Telerik WinControls grid and list controls (not to be had here): RadGridView with
' its column types, RadDropDownList, RadCheckBox, RadLabel and RadListControl, built on
' System.Windows.Forms (DataGridView, ComboBox, CheckBox, Label, ListBox).
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.Enumerations

Namespace Telerik.WinControls.UI

    Public Enum PinnedColumnPosition
        None
        Left
        Right
    End Enum

    ''' <summary>A grid column; the grid shows it as a DataGridView column.</summary>
    Public Class GridViewDataColumn
        Public Property Name As String
        Public Property FieldName As String
        Public Property HeaderText As String
        Public Property Width As Integer = 100
        Public Property IsVisible As Boolean = True
        Public Overridable Property [ReadOnly] As Boolean
        Public Property PinPosition As PinnedColumnPosition
        Public Property FormatString As String
        Public Property TextAlignment As ContentAlignment = ContentAlignment.MiddleLeft
        Public Property Tag As Object

        ''' <summary>Builds the Windows Forms column that shows this column.</summary>
        Protected Friend Overridable Function CreateNativeColumn() As DataGridViewColumn
            Return New DataGridViewTextBoxColumn With {.CellTemplate = New EmptyTextCell}
        End Function

        ''' <summary>Gives the Windows Forms column what may change after it is built.</summary>
        Protected Friend Overridable Sub UpdateNativeColumn(native As DataGridViewColumn)
        End Sub
    End Class

    Public Class GridViewTextBoxColumn
        Inherits GridViewDataColumn
    End Class

    Public Class GridViewCheckBoxColumn
        Inherits GridViewDataColumn

        Protected Friend Overrides Function CreateNativeColumn() As DataGridViewColumn
            Return New DataGridViewCheckBoxColumn
        End Function
    End Class

    Public Class GridViewCommandColumn
        Inherits GridViewDataColumn

        Public Property DefaultText As String
        Public Property UseDefaultText As Boolean

        Protected Friend Overrides Function CreateNativeColumn() As DataGridViewColumn
            Return New DataGridViewButtonColumn With {.Text = DefaultText, .UseColumnTextForButtonValue = UseDefaultText}
        End Function
    End Class

    Public Class GridViewComboBoxColumn
        Inherits GridViewDataColumn

        Public Property DataSource As Object
        Public Property ValueMember As String
        Public Property DisplayMember As String

        Protected Friend Overrides Function CreateNativeColumn() As DataGridViewColumn
            Return New DataGridViewComboBoxColumn With {.CellTemplate = New ChoiceComboBoxCell, .DataSource = DataSource, .ValueMember = ValueMember, .DisplayMember = DisplayMember, .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing}
        End Function

        Protected Friend Overrides Sub UpdateNativeColumn(native As DataGridViewColumn)
            Dim combo = CType(native, DataGridViewComboBoxColumn)
            If combo.DataSource Is DataSource AndAlso combo.ValueMember = ValueMember AndAlso combo.DisplayMember = DisplayMember Then Exit Sub
            combo.DataSource = DataSource
            combo.ValueMember = ValueMember
            combo.DisplayMember = DisplayMember
        End Sub
    End Class

    ''' <summary>A drop-down cell that turns a choice's shown text back into its value (Mono's cell parses the text itself).</summary>
    Friend Class ChoiceComboBoxCell
        Inherits DataGridViewComboBoxCell

        ''' <summary>The row of the column's choices whose member holds the value given.</summary>
        Friend Shared Function Choice(column As DataGridViewComboBoxColumn, value As Object, member As String) As DataRow
            Dim choices = TryCast(column?.DataSource, DataTable)
            If choices Is Nothing OrElse value Is Nothing OrElse IsDBNull(value) OrElse Not choices.Columns.Contains(member) Then Return Nothing
            Return choices.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) String.Equals(Convert.ToString(r(member)), Convert.ToString(value)))
        End Function

        Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As TypeConverter, valueTypeConverter As TypeConverter) As Object
            ' Nothing chosen (a drop-down with no choices, a new row's model before its type) is no value: Mono's cell
            ' fails to parse it, so the cell could not be left.
            If formattedValue Is Nothing OrElse Object.Equals(formattedValue, "") Then Return DBNull.Value
            Dim column = TryCast(OwningColumn, DataGridViewComboBoxColumn)
            Dim row = Choice(column, formattedValue, column?.DisplayMember)
            If row IsNot Nothing AndAlso row.Table.Columns.Contains(column.ValueMember) Then Return row(column.ValueMember)
            Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End Function
    End Class

    ''' <summary>
    ''' A text cell whose empty text is no value where its column holds numbers or dates (Mono's cell parses
    ''' it as one, fails, and the cell can't be left: a new row's empty count kept its tick from counting).
    ''' </summary>
    Friend Class EmptyTextCell
        Inherits DataGridViewTextBoxCell

        Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As TypeConverter, valueTypeConverter As TypeConverter) As Object
            If ValueType IsNot GetType(String) AndAlso Object.Equals(formattedValue, "") Then Return DBNull.Value
            Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End Function
    End Class

    Public Class GridViewCellEventArgs
        Inherits EventArgs

        Public Sub New(rowIndex As Integer, columnName As String)
            Me.RowIndex = rowIndex
            Me.ColumnName = columnName
        End Sub

        Public ReadOnly Property RowIndex As Integer
        Public ReadOnly Property ColumnName As String
    End Class

    ''' <summary>
    ''' A data grid: shows a DataTable's rows in the given columns (pinned columns frozen), sorts
    ''' by column header, selects whole rows and edits cells that are not read-only.
    ''' </summary>
    Public Class RadGridView
        Inherits RadControl

        Public ReadOnly GridControl As DataGridView = New NewRowDataGridView With {
            .Dock = DockStyle.Fill, .AutoGenerateColumns = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersWidth = 24,
            .BackgroundColor = SystemColors.Window, .BorderStyle = BorderStyle.None, .EditMode = DataGridViewEditMode.EditOnEnter}

        Public Event CellValueChanged As EventHandler(Of GridViewCellEventArgs)
        Public Event CommandCellClick As EventHandler(Of GridViewCellEventArgs)
        Public Event CellDoubleClick As EventHandler(Of GridViewCellEventArgs)
        Public Event CellClick As EventHandler(Of GridViewCellEventArgs)
        Public Event CurrentRowChanged As EventHandler

        Private ReadOnly _columns As New List(Of GridViewDataColumn)
        Private _isCommitting As Boolean

        Public Sub New()
            Controls.Add(GridControl)
            AddHandler GridControl.CellValueChanged, Sub(s, e)
                                                         If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
                                                         _isCommitting = True
                                                         Try
                                                             RaiseEvent CellValueChanged(Me, New GridViewCellEventArgs(e.RowIndex, GridControl.Columns(e.ColumnIndex).Name))
                                                         Finally
                                                             _isCommitting = False
                                                         End Try
                                                     End Sub
            ' A choice picked in a drop-down cell is the cell's value at once (its text turned back into
            ' the choice's value by ChoiceComboBoxCell).
            AddHandler GridControl.EditingControlShowing, Sub(s, e)
                                                              Dim box = TryCast(e.Control, TextBox)
                                                              If box IsNot Nothing Then
                                                                  RemoveHandler box.TextChanged, AddressOf TextTyped
                                                                  AddHandler box.TextChanged, AddressOf TextTyped
                                                              End If
                                                              Dim combo = TryCast(e.Control, ComboBox)
                                                              If combo Is Nothing Then Exit Sub
                                                              RemoveHandler combo.SelectionChangeCommitted, AddressOf ComboChoiceCommitted
                                                              AddHandler combo.SelectionChangeCommitted, AddressOf ComboChoiceCommitted
                                                              ' It opens on the cell's own choice (Mono's editor opens on the first one).
                                                              Dim value = GridControl.CurrentCell.Value
                                                              If value Is Nothing OrElse value Is DBNull.Value Then combo.SelectedIndex = -1 Else combo.SelectedValue = value
                                                          End Sub
            ' A combo cell shows its choice's display member (Mono's combo cell shows the raw value).
            AddHandler GridControl.CellFormatting, Sub(s, e)
                                                       Dim combo = TryCast(If(e.ColumnIndex >= 0, GridControl.Columns(e.ColumnIndex), Nothing), DataGridViewComboBoxColumn)
                                                       Dim choice = ChoiceComboBoxCell.Choice(combo, e.Value, combo?.ValueMember)
                                                       If choice Is Nothing Then Exit Sub
                                                       e.Value = Convert.ToString(choice(combo.DisplayMember))
                                                       e.FormattingApplied = True
                                                   End Sub
            AddHandler GridControl.CurrentCellDirtyStateChanged, Sub(s, e)
                                                                     ' Check boxes commit at once, so their change is seen without leaving the cell.
                                                                     If TypeOf GridControl.CurrentCell Is DataGridViewCheckBoxCell Then GridControl.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                                                 End Sub
            AddHandler GridControl.CellContentClick, Sub(s, e)
                                                         If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso TypeOf GridControl.Columns(e.ColumnIndex) Is DataGridViewButtonColumn Then
                                                             RaiseEvent CommandCellClick(Me, New GridViewCellEventArgs(e.RowIndex, GridControl.Columns(e.ColumnIndex).Name))
                                                         End If
                                                         ' Mono's check box cell toggles without raising CurrentCellDirtyStateChanged: the tick commits here.
                                                         ' It toggles, drawn, where its edit was refused (CellBeginEdit cancelled) too: that toggle is dropped.
                                                         Dim box = TryCast(GridControl.CurrentCell, DataGridViewCheckBoxCell)
                                                         If box IsNot Nothing AndAlso GridControl.IsCurrentCellInEditMode Then
                                                             GridControl.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                                         ElseIf box IsNot Nothing Then
                                                             box.EditingCellValueChanged = False
                                                             GridControl.InvalidateCell(box)
                                                         End If
                                                     End Sub
            AddHandler GridControl.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then RaiseEvent CellDoubleClick(Me, New GridViewCellEventArgs(e.RowIndex, If(e.ColumnIndex >= 0, GridControl.Columns(e.ColumnIndex).Name, Nothing)))
            AddHandler GridControl.CellClick, Sub(s, e) If e.RowIndex >= 0 Then RaiseEvent CellClick(Me, New GridViewCellEventArgs(e.RowIndex, If(e.ColumnIndex >= 0, GridControl.Columns(e.ColumnIndex).Name, Nothing)))
            AddHandler GridControl.CurrentCellChanged, Sub(s, e) RaiseEvent CurrentRowChanged(Me, EventArgs.Empty)
            AddHandler GridControl.DataError, Sub(s, e) e.ThrowException = False
            AddHandler GridControl.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler GridControl.Leave, Sub(s, e) OnLeave(e)
        End Sub

        Public ReadOnly Property Columns As IList(Of GridViewDataColumn)
            Get
                Return _columns
            End Get
        End Property

        Public Property AllowAddNewRow As Boolean
            Get
                Return GridControl.AllowUserToAddRows
            End Get
            Set(value As Boolean)
                GridControl.AllowUserToAddRows = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return GridControl.ReadOnly
            End Get
            Set(value As Boolean)
                GridControl.ReadOnly = value
                ApplyColumnReadOnly()
            End Set
        End Property

        ''' <summary>Builds the shown columns from Columns.</summary>
        Private Sub ComboChoiceCommitted(sender As Object, e As EventArgs)
            GridControl.NotifyCurrentCellDirty(True)
            GridControl.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        ''' <summary>
        ''' Text typed into a text cell is its value at once, as a ticked box is, so the change is seen
        ''' (Save enabled) while the cell is still being edited. Cells of other types (numbers, dates) take
        ''' their value when left, a half-typed one not being a value yet.
        ''' </summary>
        Private Sub TextTyped(sender As Object, e As EventArgs)
            Dim cell = GridControl.CurrentCell
            If cell Is Nothing OrElse Not GridControl.IsCurrentCellInEditMode OrElse GridControl.EditingControl IsNot sender Then Exit Sub
            Dim row = GetDataRow(cell.RowIndex)
            Dim name = cell.OwningColumn.DataPropertyName
            If row Is Nothing OrElse Not row.Table.Columns.Contains(name) OrElse row.Table.Columns(name).DataType IsNot GetType(String) Then Exit Sub
            GridControl.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        Public Sub BuildColumns()
            ' The same columns again (a combo column given its choices) are updated in place, so a cell
            ' being edited keeps its column.
            If _columns.Select(Function(c) c.Name).SequenceEqual(GridControl.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name)) Then
                For Each column In _columns
                    Dim native = GridControl.Columns(column.Name)
                    native.HeaderText = If(column.HeaderText, column.Name)
                    native.Visible = column.IsVisible
                    native.ReadOnly = column.ReadOnly
                    column.UpdateNativeColumn(native)
                Next
                ApplyColumnReadOnly()
                Exit Sub
            End If
            GridControl.Columns.Clear()
            For Each column In _columns
                Dim native = column.CreateNativeColumn()
                native.Name = column.Name
                native.DataPropertyName = If(column.FieldName, column.Name)
                native.HeaderText = If(column.HeaderText, column.Name)
                native.Width = Math.Max(5, column.Width)
                native.Visible = column.IsVisible
                native.ReadOnly = column.ReadOnly
                native.SortMode = If(TypeOf native Is DataGridViewButtonColumn, DataGridViewColumnSortMode.NotSortable, DataGridViewColumnSortMode.Automatic)
                native.DefaultCellStyle.Alignment = ToCellAlignment(column.TextAlignment)
                If Not String.IsNullOrEmpty(column.FormatString) Then native.DefaultCellStyle.Format = column.FormatString
                native.Tag = column
                GridControl.Columns.Add(native)
            Next
            ' Columns pinned left are moved first and frozen. A DataGridView freezes columns only from the left, so
            ' columns pinned right (a grid's tick column) are kept in view there, after them.
            Dim index = 0
            For Each column In _columns.Where(Function(c) c.PinPosition = PinnedColumnPosition.Left).Concat(_columns.Where(Function(c) c.PinPosition = PinnedColumnPosition.Right))
                GridControl.Columns(column.Name).DisplayIndex = index
                index += 1
            Next
            If index > 0 Then GridControl.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DisplayIndex = index - 1).Frozen = True
            BindColumnNames(TryCast(GridControl.DataSource, DataTable))
            ApplyColumnReadOnly()
        End Sub

        ''' <summary>
        ''' Binds each column by the table's own spelling of its field (the fields are named in upper case, the
        ''' table's columns may be lower case): a DataGridView shows a column's cells whatever the case, but sorts
        ''' on a header click by the exact name. A column the table does not hold is not sortable.
        ''' </summary>
        Private Sub BindColumnNames(table As DataTable)
            If table Is Nothing Then Exit Sub
            For Each native As DataGridViewColumn In GridControl.Columns
                Dim i = table.Columns.IndexOf(native.DataPropertyName)
                If i >= 0 Then native.DataPropertyName = table.Columns(i).ColumnName Else native.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        End Sub

        Private Sub ApplyColumnReadOnly()
            For Each native As DataGridViewColumn In GridControl.Columns
                Dim column = TryCast(native.Tag, GridViewDataColumn)
                If column IsNot Nothing AndAlso Not GridControl.ReadOnly Then native.ReadOnly = column.ReadOnly
            Next
        End Sub

        Private Shared Function ToCellAlignment(alignment As ContentAlignment) As DataGridViewContentAlignment
            Return CType([Enum].Parse(GetType(DataGridViewContentAlignment), alignment.ToString()), DataGridViewContentAlignment)
        End Function

        Public Property DataSource As Object
            Get
                Return GridControl.DataSource
            End Get
            Set(value As Object)
                ' Rows bound start no edit (Mono's EditOnEnter would edit their first cell, taking the focus from
                ' the control that asked for them, whose Validated then binds again in the middle of this binding).
                GridControl.EditMode = DataGridViewEditMode.EditProgrammatically
                Try
                    BindColumnNames(TryCast(value, DataTable))
                    GridControl.DataSource = value
                    ' A list filled again is sorted as its header shows (the new table's view has no sort).
                    Dim sorted = GridControl.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.HeaderCell.SortGlyphDirection <> SortOrder.None AndAlso c.SortMode <> DataGridViewColumnSortMode.NotSortable)
                    If value IsNot Nothing AndAlso sorted IsNot Nothing Then GridControl.Sort(sorted, If(sorted.HeaderCell.SortGlyphDirection = SortOrder.Ascending, ListSortDirection.Ascending, ListSortDirection.Descending))
                Finally
                    GridControl.EditMode = DataGridViewEditMode.EditOnEnter
                End Try
            End Set
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return GridControl.Rows.Count
            End Get
        End Property

        Public Property CurrentRowIndex As Integer
            Get
                Return If(GridControl.CurrentRow Is Nothing, -1, GridControl.CurrentRow.Index)
            End Get
            Set(value As Integer)
                If value < 0 OrElse value >= GridControl.Rows.Count Then Exit Property
                Dim firstVisible = GridControl.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).FirstOrDefault()
                If firstVisible Is Nothing Then Exit Property
                GridControl.CurrentCell = GridControl.Rows(value).Cells(firstVisible.Index)
                GridControl.Rows(value).Selected = True
            End Set
        End Property

        ''' <summary>The data row behind a shown row.</summary>
        Public Function GetDataRow(rowIndex As Integer) As DataRow
            If rowIndex < 0 OrElse rowIndex >= GridControl.Rows.Count Then Return Nothing
            Dim view = TryCast(GridControl.Rows(rowIndex).DataBoundItem, DataRowView)
            Return view?.Row
        End Function

        ''' <summary>The blank row at the end, or the row the user started there (until another is started).</summary>
        Public Function IsNewRow(rowIndex As Integer) As Boolean
            Return rowIndex >= 0 AndAlso rowIndex < GridControl.Rows.Count AndAlso (GridControl.Rows(rowIndex).IsNewRow OrElse CType(GridControl, NewRowDataGridView).IsAddedRow(GetDataRow(rowIndex)))
        End Function

        ''' <summary>Commits the cell being edited; while a committed value is being handed on there is nothing to commit.</summary>
        Public Sub EndEdit()
            If _isCommitting Then Exit Sub
            _isCommitting = True
            Try
                GridControl.EndEdit()
            Finally
                _isCommitting = False
            End Try
        End Sub

        Public Sub InvalidateRow(rowIndex As Integer)
            If rowIndex >= 0 AndAlso rowIndex < GridControl.Rows.Count Then GridControl.InvalidateRow(rowIndex)
        End Sub
    End Class

    ''' <summary>
    ''' The grid's DataGridView. Bound to a table, entering the blank row at the end adds a row to the
    ''' table at once and moves there (the pending new-row item of the Windows Forms data binding
    ''' loses its place under Mono when it is committed); a row added so and left without an edit
    ''' is dropped when the next one is started. In a sorted list the new row is typed at the end, the
    ''' sort held back until another row is entered (a row moving under the open editor took its typing).
    ''' </summary>
    Friend Class NewRowDataGridView
        Inherits DataGridView

        Private _isAdding As Boolean
        Private _addedRow As DataRow
        Private _isAddedRowEdited As Boolean
        Private _heldSort As (View As DataView, Sort As String)

        Private Shared ReadOnly FirstColumnField As Reflection.FieldInfo = GetType(DataGridView).GetField("first_col_index", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

        ''' <summary>
        ''' Scrolled sideways, the first column shown is the first shown one, in display order, whose
        ''' right edge passes the scrollbar's offset (Mono's own handler counts hidden columns and
        ''' stops short of the last ones).
        ''' </summary>
        Public Sub New()
            AddHandler HorizontalScrollBar.Scroll, Sub(s, e)
                                                       If FirstColumnField Is Nothing Then Exit Sub
                                                       Dim right = 0
                                                       For Each column In Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible AndAlso Not c.Frozen).OrderBy(Function(c) c.DisplayIndex)
                                                           right += column.Width
                                                           If right <= e.NewValue Then Continue For
                                                           FirstColumnField.SetValue(Me, column.DisplayIndex)
                                                           Invalidate()
                                                           Exit For
                                                       Next
                                                   End Sub
        End Sub

        Friend Function IsAddedRow(row As DataRow) As Boolean
            Return row IsNot Nothing AndAlso row Is _addedRow AndAlso row.RowState = DataRowState.Added
        End Function

        Protected Overrides Sub OnDataSourceChanged(e As EventArgs)
            _addedRow = Nothing
            _heldSort = Nothing
            MyBase.OnDataSourceChanged(e)
        End Sub

        Protected Overrides Sub OnUserAddedRow(e As DataGridViewRowEventArgs)
            Dim view = If(DataSource Is Nothing, Nothing, TryCast(CType(BindingContext(DataSource, DataMember), CurrencyManager).List, DataView))
            If view Is Nothing Then
                MyBase.OnUserAddedRow(e)
                Exit Sub
            End If
            ' Moving onto the added row from here must not start another.
            If _isAdding Then Exit Sub
            _isAdding = True
            Try
                Dim columnIndex = If(CurrentCell Is Nothing, Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).First().Index, CurrentCell.ColumnIndex)
                If IsAddedRow(_addedRow) AndAlso Not _isAddedRowEdited Then _addedRow.Delete()
                If view.Sort <> "" Then
                    _heldSort = (view, view.Sort)
                    EndEdit()
                    view.Sort = ""
                End If
                Dim row = view.Table.NewRow()
                view.Table.Rows.Add(row)
                _addedRow = row
                _isAddedRowEdited = False
                For i = 0 To view.Count - 1
                    If view(i).Row Is row Then
                        CurrentCell = Rows(i).Cells(columnIndex)
                        Exit For
                    End If
                Next
            Finally
                _isAdding = False
            End Try
        End Sub

        ''' <summary>
        ''' Another row entered, the held sort is applied again; the cursor stays on the row entered. A row entered
        ''' by a click is sorted in once the button is released: rows moved under the mouse took the click's tick.
        ''' </summary>
        Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If Not _isClicking Then ApplyHeldSort()
        End Sub

        Private _isClicking As Boolean

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            _isClicking = True
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            _isClicking = False
            ApplyHeldSort()
        End Sub

        Private Sub ApplyHeldSort()
            Dim entered = TryCast(CurrentRow?.DataBoundItem, DataRowView)
            If _isAdding OrElse entered Is Nothing OrElse entered.DataView IsNot _heldSort.View OrElse entered.Row Is _addedRow Then Exit Sub
            Dim columnIndex = CurrentCell.ColumnIndex
            Dim sort = _heldSort.Sort
            _heldSort = Nothing
            EndEdit()
            entered.DataView.Sort = sort
            For i = 0 To entered.DataView.Count - 1
                If entered.DataView(i).Row Is entered.Row Then CurrentCell = Rows(i).Cells(columnIndex)
            Next
        End Sub

        Private _editedCell As Point = New Point(-1, -1)
        Private _editedCellValue As Object

        Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
            MyBase.OnCellBeginEdit(e)
            If e.Cancel Then Exit Sub
            _editedCell = New Point(e.ColumnIndex, e.RowIndex)
            _editedCellValue = Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        End Sub

        Protected Overrides Sub OnCellEndEdit(e As DataGridViewCellEventArgs)
            _editedCell = New Point(-1, -1)
            MyBase.OnCellEndEdit(e)
        End Sub

        ''' <summary>
        ''' A cell left as it was is no change (Mono commits every edited cell, an untouched empty one
        ''' as an empty text): only a changed value is passed on, an empty text where there was none
        ''' stays none.
        ''' </summary>
        Protected Overrides Sub OnCellValueChanged(e As DataGridViewCellEventArgs)
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso _editedCell = New Point(e.ColumnIndex, e.RowIndex) Then
                Dim cell = Rows(e.RowIndex).Cells(e.ColumnIndex)
                Dim value = cell.Value
                Dim wasEmpty = _editedCellValue Is Nothing OrElse _editedCellValue Is DBNull.Value
                If wasEmpty AndAlso TypeOf value Is String AndAlso CStr(value) = "" Then
                    cell.Value = If(_editedCellValue, DBNull.Value)
                    Exit Sub
                End If
                If Object.Equals(value, _editedCellValue) OrElse wasEmpty AndAlso (value Is Nothing OrElse value Is DBNull.Value) Then Exit Sub
                _editedCellValue = value
            End If
            If e.RowIndex >= 0 AndAlso e.RowIndex < Rows.Count AndAlso IsAddedRow(TryCast(Rows(e.RowIndex).DataBoundItem, DataRowView)?.Row) Then _isAddedRowEdited = True
            MyBase.OnCellValueChanged(e)
        End Sub
    End Class

    Public Class RadListDataItem
        Public Sub New()
        End Sub

        Public Sub New(text As String, value As Object)
            Me.Text = text
            Me.Value = value
        End Sub

        Public Property Text As String
        Public Property Value As Object
        Public Property DataBoundItem As Object

        ''' <summary>The list element of the list the item was added to (Nothing before).</summary>
        Public Property Owner As RadListElement

        ''' <summary>The item's position in its list; -1 when it is in none.</summary>
        Public ReadOnly Property RowIndex As Integer
            Get
                If Owner Is Nothing Then Return -1
                Return Owner.ListControl.Items.IndexOf(Me)
            End Get
        End Property

        ''' <summary>True when the item is selected in its list.</summary>
        Public ReadOnly Property Selected As Boolean
            Get
                Return Owner IsNot Nothing AndAlso Owner.ListControl.ListControl.SelectedItems.Contains(Me)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' A drop-down list bound to a DataTable through ValueMember and DisplayMember; typing finds
    ''' the first matching item.
    ''' </summary>
    Public Class RadDropDownList
        Inherits RadControl

        Public ReadOnly ComboControl As New ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDown, .AutoCompleteMode = AutoCompleteMode.SuggestAppend, .AutoCompleteSource = AutoCompleteSource.ListItems, .FlatStyle = FlatStyle.Popup}

        Public Event SelectedValueChanged As EventHandler
        Public Event SelectedIndexChanged As EventHandler
        Private _isClearing As Boolean
        ' The index last raised as a change: Mono drops its own index, raising nothing, as a key is typed in the box.
        Private _raisedIndex As Integer = -1

        Public Sub New()
            Controls.Add(ComboControl)
            Height = ComboControl.PreferredHeight
            AddHandler ComboControl.SelectedIndexChanged, Sub(s, e)
                                                              If Not _isClearing Then RaiseSelectionChanged(e)
                                                          End Sub
            AddHandler ComboControl.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler ComboControl.PreviewKeyDown, Sub(s, e) OnPreviewKeyDown(e)
            AddHandler ComboControl.Leave, Sub(s, e)
                                               ' Text that matches no item clears the selection, as one change.
                                               If ComboControl.SelectedIndex < 0 OrElse ComboControl.Text <> ComboControl.GetItemText(ComboControl.SelectedItem) Then
                                                   SelectedIndex = ComboControl.FindStringExact(ComboControl.Text)
                                               End If
                                           End Sub
            AddHandler ComboControl.MouseClick, Sub(s, e) OnClick(e)
        End Sub

        Private Sub RaiseSelectionChanged(e As EventArgs)
            _raisedIndex = ComboControl.SelectedIndex
            RaiseEvent SelectedIndexChanged(Me, e)
            RaiseEvent SelectedValueChanged(Me, e)
        End Sub

        Public Property DataSource As Object
            Get
                Return ComboControl.DataSource
            End Get
            Set(value As Object)
                ComboControl.DataSource = value
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return ComboControl.ValueMember
            End Get
            Set(value As String)
                ComboControl.ValueMember = value
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return ComboControl.DisplayMember
            End Get
            Set(value As String)
                ComboControl.DisplayMember = value
            End Set
        End Property

        Public Property SelectedValue As Object
            Get
                Return ComboControl.SelectedValue
            End Get
            Set(value As Object)
                If value Is Nothing OrElse value Is DBNull.Value Then
                    SelectedIndex = -1
                Else
                    ComboControl.SelectedValue = value
                End If
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return ComboControl.SelectedIndex
            End Get
            Set(value As Integer)
                If value >= 0 Then
                    ComboControl.SelectedIndex = value
                    Exit Property
                End If
                ' Mono moves a bound list's position to -1, which it takes as 0, and so selects the first item again;
                ' the position now at 0 stays there when the choice is cleared a second time. One change is raised.
                ' A cleared choice shows no text, also in a list bound anew (where Mono keeps the old list's text).
                Dim wasSelected = ComboControl.SelectedIndex >= 0 OrElse _raisedIndex >= 0
                _isClearing = True
                Try
                    ComboControl.SelectedIndex = -1
                    If ComboControl.SelectedIndex >= 0 Then ComboControl.SelectedIndex = -1
                    ComboControl.Text = Nothing
                Finally
                    _isClearing = False
                End Try
                If wasSelected Then RaiseSelectionChanged(EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property SelectedItem As Object
            Get
                Return ComboControl.SelectedItem
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return ComboControl?.Text
            End Get
            Set(value As String)
                ComboControl.Text = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return Not ComboControl.Enabled
            End Get
            Set(value As Boolean)
                ComboControl.Enabled = Not value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return ComboControl.BackColor
            End Get
            Set(value As Color)
                If value = Color.Transparent OrElse value = Color.Empty Then Exit Property
                ComboControl.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return ComboControl.ForeColor
            End Get
            Set(value As Color)
                ComboControl.ForeColor = value
            End Set
        End Property

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If Not ComboControl.Focused Then ComboControl.Focus()
        End Sub
    End Class

    ''' <summary>A check box with a toggle state (on, off or indeterminate).</summary>
    Public Class RadCheckBox
        Inherits RadControl

        ' The box and caption sit at the top, like label and drop-down text, so a host taller than
        ' its layout row still shows them.
        Public ReadOnly CheckControl As New CheckBox With {.Dock = DockStyle.Fill, .CheckAlign = ContentAlignment.TopLeft, .TextAlign = ContentAlignment.TopLeft}

        Public Event ToggleStateChanged As EventHandler

        Public Sub New()
            Controls.Add(CheckControl)
            Height = 20
            AddHandler CheckControl.CheckStateChanged, Sub(s, e) RaiseEvent ToggleStateChanged(Me, e)
            AddHandler CheckControl.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler CheckControl.MouseClick, Sub(s, e) OnClick(e)
        End Sub

        Public Property ToggleState As ToggleState
            Get
                Select Case CheckControl.CheckState
                    Case CheckState.Checked
                        Return ToggleState.On
                    Case CheckState.Indeterminate
                        Return ToggleState.Indeterminate
                    Case Else
                        Return ToggleState.Off
                End Select
            End Get
            Set(value As ToggleState)
                CheckControl.CheckState = If(value = ToggleState.On, CheckState.Checked, If(value = ToggleState.Indeterminate, CheckState.Indeterminate, CheckState.Unchecked))
            End Set
        End Property

        Public Property IsThreeState As Boolean
            Get
                Return CheckControl.ThreeState
            End Get
            Set(value As Boolean)
                CheckControl.ThreeState = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return Not CheckControl.Enabled
            End Get
            Set(value As Boolean)
                CheckControl.Enabled = Not value
            End Set
        End Property

        ' Control's own constructor sets Text before CheckControl is made.
        Public Overrides Property Text As String
            Get
                Return If(CheckControl?.Text, MyBase.Text)
            End Get
            Set(value As String)
                If CheckControl Is Nothing Then MyBase.Text = value Else CheckControl.Text = value
            End Set
        End Property

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If Not CheckControl.Focused Then CheckControl.Focus()
        End Sub
    End Class

    ''' <summary>A text label; Orientation.Vertical draws the text turned a quarter. Text sits top left unless
    ''' set (callers only ever move it to TopRight).</summary>
    Public Class RadLabel
        Inherits RadControl

        Public Property TextAlignment As ContentAlignment = ContentAlignment.TopLeft
        Public Property TextOrientation As Orientation = Orientation.Horizontal
        Public Property TextWrap As Boolean = True

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer, True)
            TabStop = False
            Height = 18
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim text = System.Text.RegularExpressions.Regex.Replace(If(Me.Text, ""), "<[^>]+>", "")
            Using brush As New SolidBrush(ForeColor), format As New StringFormat
                format.Alignment = If(TextAlignment.ToString().EndsWith("Center"), StringAlignment.Center, If(TextAlignment.ToString().EndsWith("Right"), StringAlignment.Far, StringAlignment.Near))
                format.LineAlignment = If(TextAlignment.ToString().StartsWith("Middle"), StringAlignment.Center, If(TextAlignment.ToString().StartsWith("Bottom"), StringAlignment.Far, StringAlignment.Near))
                If Not TextWrap Then format.FormatFlags = StringFormatFlags.NoWrap
                If TextOrientation = Orientation.Vertical Then format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionVertical
                e.Graphics.DrawString(text, Font, brush, ClientRectangle, format)
            End Using
        End Sub
    End Class

    Public Class RadListElement
        Inherits RadElement

        Public Property AllowDrop As Boolean

        ''' <summary>The list control the element belongs to.</summary>
        Friend Property ListControl As RadListControl

        Public ReadOnly Property ElementTree As ListElementTree
            Get
                Return New ListElementTree(Me)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The elements of a list control: the list element and one visual item per shown item.
    ''' </summary>
    Public Class ListElementTree
        Private ReadOnly _listElement As RadListElement

        Friend Sub New(listElement As RadListElement)
            _listElement = listElement
        End Sub

        ''' <summary>The control the elements are drawn on.</summary>
        Public ReadOnly Property Control As Control
            Get
                Return _listElement.ListControl
            End Get
        End Property

        ''' <summary>
        ''' The visual item of the item at a point of the list (in the list's client coordinates),
        ''' or the list element itself where there is no item.
        ''' </summary>
        Public Function GetElementAtPoint(point As Point) As RadElement
            Dim list = _listElement.ListControl.ListControl
            Dim index = list.IndexFromPoint(point)
            If index < 0 OrElse index >= _listElement.ListControl.Items.Count Then Return _listElement
            Return New RadListVisualItem With {.Data = _listElement.ListControl.Items(index), .HostControl = list}
        End Function
    End Class

    Public Class RadListVisualItem
        Inherits RadElement

        Public Property Data As RadListDataItem
    End Class

    ''' <summary>A list of items (RadListDataItem) shown in a ListBox.</summary>
    Public Class RadListControl
        Inherits RadControl

        Public ReadOnly ListControl As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}

        Shared Sub New()
            If RadDragDropService.HitTester Is Nothing Then RadDragDropService.HitTester = AddressOf HitTest
        End Sub

        Public Sub New()
            Controls.Add(ListControl)
            ListElement = New RadListElement With {.HostControl = ListControl, .ListControl = Me}
            Items = New RadListItemCollection(ListControl) With {.Owner = ListElement}
            AddHandler ListControl.MouseDown, Sub(s, e) OnMouseDown(e)
            AddHandler ListControl.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler ListControl.SelectedIndexChanged, Sub(s, e) RaiseEvent SelectedIndexChanged(Me, e)
        End Sub

        Public Event SelectedIndexChanged As EventHandler

        Public ReadOnly Property Items As RadListItemCollection
        Public ReadOnly Property ListElement As RadListElement

        ''' <summary>
        ''' Finds the list element or list item under a screen point, for drops between lists.
        ''' </summary>
        Private Shared Function HitTest(screenPoint As Point) As Object
            For Each form As Form In Application.OpenForms
                If Not form.Visible OrElse Not form.Bounds.Contains(screenPoint) Then Continue For
                Dim control As Control = form
                Do
                    Dim child = control.GetChildAtPoint(control.PointToClient(screenPoint), GetChildAtPointSkip.Invisible)
                    If child Is Nothing Then Exit Do
                    control = child
                Loop
                Dim list = TryCast(control.Parent, RadListControl)
                If list IsNot Nothing Then Return list.ListElement.ElementTree.GetElementAtPoint(control.PointToClient(screenPoint))
            Next
            Return Nothing
        End Function

        Public Property SelectionMode As SelectionMode
            Get
                Return ListControl.SelectionMode
            End Get
            Set(value As SelectionMode)
                ListControl.SelectionMode = value
            End Set
        End Property

        Public ReadOnly Property SelectedItems As IEnumerable(Of RadListDataItem)
            Get
                Return ListControl.SelectedItems.Cast(Of RadListDataItem)()
            End Get
        End Property

        Public Overrides Property AllowDrop As Boolean
            Get
                Return ListControl.AllowDrop
            End Get
            Set(value As Boolean)
                ListControl.AllowDrop = value
            End Set
        End Property
    End Class

    Public Class RadListItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of RadListDataItem)

        Private ReadOnly _list As ListBox

        Public Sub New(list As ListBox)
            _list = list
        End Sub

        Public Overloads Function Contains(text As String) As Boolean
            Return Me.Any(Function(i) i.Text = text)
        End Function

        ''' <summary>The list element the items belong to.</summary>
        Friend Property Owner As RadListElement

        Protected Overrides Sub InsertItem(index As Integer, item As RadListDataItem)
            MyBase.InsertItem(index, item)
            _list.Items.Insert(index, item)
            item.Owner = Owner
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Owner = Nothing
            MyBase.RemoveItem(index)
            _list.Items.RemoveAt(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each listItem In Me
                listItem.Owner = Nothing
            Next
            MyBase.ClearItems()
            _list.Items.Clear()
        End Sub
    End Class

End Namespace
