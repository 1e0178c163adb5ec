Imports System.Reflection
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls.Grids
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Xunit

''' <summary>
''' 003's Grid: a "Related Actions" drop-down button cell opens its menu items, each enabled by its
''' row's flag column, and an item raises the grid's ButtonClick with its action name.
''' </summary>
Public Class WinFormsDropDownTests

    Private Class Columns
        Public Shared Property OrderID As New GridColumn("ORDERID", ColumnType.Integer)
        Public Shared Property IsImportable As New GridColumn("ISIMPORTABLE", ColumnType.Bool)
        ' Named DropDown as some screens do: the menu items make it a drop-down button.
        Public Shared Property Actions As New GridColumn("GridDropdownButton", ColumnType.DropDown, "Related Actions >>", 118,
            dropDownButtonMenuItems:=New List(Of DropDownButtonMenuItem) From {
                New DropDownButtonMenuItem("GRID_IMPORTBUTTON", "Import Action File", Nothing, "GridDropdownButton", Nothing, False, True, DropDownButtonMenuItemType.Standard, Nothing, IsImportable),
                New DropDownButtonMenuItem("GRID_EDITBUTTON", "Details >>")})
    End Class

    <Fact>
    Public Sub DropDownButtonShowsItsItemsAndAnItemRaisesItsAction()
        Dim grid As New Grid("Grid", GetType(Columns))
        Dim clicks As New List(Of String)
        AddHandler grid.ButtonClick, Sub(s, name, row) clicks.Add(name & "=" & CStr(row.Value("ORDERID")))
        Using form As New Form
            form.Controls.Add(grid)
            form.Show()
            Dim data As New DataTable
            data.Columns.Add("ORDERID", GetType(Integer))
            data.Columns.Add("ISIMPORTABLE", GetType(Boolean))
            data.Rows.Add(7, False)
            data.Rows.Add(8, True)
            grid.RefreshGrid(data)
            Dim native = grid.Controls.OfType(Of RadGridView)().Single().GridControl
            Dim press = Function(rowIndex As Integer) As RadContextMenu
                            GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(native, {New DataGridViewCellEventArgs(native.Columns("GridDropdownButton").Index, rowIndex)})
                            Return CType(GetType(Grid).GetField("_actionsMenu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(grid), RadContextMenu)
                        End Function

            ' Row 7 is not importable: its import item hides; the details item opens the row's details.
            Dim menu = press(0)
            Assert.Equal(ElementVisibility.Collapsed, menu.Items("GRID_IMPORTBUTTON").Visibility)
            menu.Items("GRID_EDITBUTTON").PerformClick()
            menu = press(1)
            Assert.True(menu.Items("GRID_IMPORTBUTTON").Enabled)
            menu.Items("GRID_IMPORTBUTTON").PerformClick()
            Assert.Equal({"GRID_EDITBUTTON=7", "GRID_IMPORTBUTTON=8"}, clicks)
        End Using
    End Sub

    Private Class ListColumns
        Public Shared Property ID As New GridColumn("ID", ColumnType.ValueCell)
        Public Shared Property ErrorMark As New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21)
        Public Shared Property Name As New GridColumn("NAME", ColumnType.Text, "Name")
        Public Shared Property TypeID As New GridColumn("TYPEID", ColumnType.ComboBox, "Type")
        Public Shared Property ModelID As New GridColumn("MODELID", ColumnType.ComboBox, "Model")
        Public Shared Property IsActive As New GridColumn("ISACTIVE", ColumnType.CheckBox, "Active?")
        Public Shared Property Count As New GridColumn("COUNT", ColumnType.Number, "Count")
    End Class

    ''' <summary>A maintenance list's grid (Hauliers, Manufacturer Models) on a form, loaded as its DataBinder does.</summary>
    Private Shared Function ListGrid(form As Form, ParamArray rows As Object()()) As Grid
        Dim grid As New Grid("Grid", GetType(ListColumns), "ID", isInsertable:=True)
        form.Controls.Add(grid)
        form.Show()
        grid.Initialise()
        grid.SetComboData("TYPEID", Choices("TYPEID", {1, "Gas"}, {2, "Electricity"}))
        grid.SetComboData("MODELID", Choices("MODELID", {11, "Gas A"}, {12, "Gas B"}, {21, "Elec A"}))
        grid.RefreshGrid(Choices("ID", rows))
        grid.ApplyPermissionType()
        Return grid
    End Function

    Private Shared Function Choices(key As String, ParamArray rows As Object()()) As DataTable
        Dim table As New DataTable
        If key = "ID" Then
            For Each name In {"ID", "NAME", "TYPEID", "MODELID", "ISACTIVE", "COUNT"}
                table.Columns.Add(name, If(name = "NAME", GetType(String), If(name = "ISACTIVE", GetType(Boolean), GetType(Integer))))
            Next
        Else
            table.Columns.Add(key, GetType(Integer))
            table.Columns.Add(key & "NAME", GetType(String))
        End If
        Array.ForEach(rows, Sub(row) table.Rows.Add(row))
        Return table
    End Function

    <Fact>
    Public Sub GridEditsCountAsTheyAreMadeAndAHalfTypedNewRowIsDroppedCleanly()
        Using form As New Form
            Dim grid = ListGrid(form, {1, "Fast Freight", 2, 21, False})
            Dim native = grid.Controls.OfType(Of RadGridView)().Single().GridControl
            Dim changes = 0
            AddHandler grid.GridChanged, Sub(s, r) changes += 1

            ' Typed text counts at once (Save enabled on one click); a cleared required cell is no value.
            native.CurrentCell = native.Rows(0).Cells("NAME")
            native.EditingControl.Text = ""
            Assert.True(grid.IsDirty)
            Assert.Null(grid.CurrentRow.ValidationValue("NAME"))
            ' A ticked box counts at once; the error mark takes no typing.
            native.CurrentCell = native.Rows(0).Cells("ISACTIVE")
            GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(native, {New DataGridViewCellEventArgs(native.CurrentCell.ColumnIndex, 0)})
            Assert.Equal(True, grid.Data.Rows(0)("ISACTIVE"))
            Assert.Equal(2, changes)
            Assert.True(native.Columns("COLUMN_ERRORBUTTON").ReadOnly)

            ' A new row half typed, then dropped as the lists' Grid_Leave does, and the rows reloaded by Cancel.
            native.CurrentCell = native.Rows(1).Cells("NAME")
            native.EditingControl.Text = "Half"
            Assert.True(grid.CurrentRow.IsNewRow)
            grid.DeleteCurrentRow()
            Assert.Equal(0, grid.CurrentRow.RowIndex)
            Assert.Equal(1, grid.Data.Rows.Count)
            ' A row put back after a refused save keeps the grid dirty, so Cancel reloads it.
            Dim reloaded = Choices("ID", {1, "Fast Freight", 2, 21, False}, {Nothing, "Slow Freight", 1, 11, True})
            reloaded.Columns.Add("COLUMN_ERRORFLAG", GetType(Boolean))
            reloaded.Rows(1)("COLUMN_ERRORFLAG") = True
            grid.RefreshGrid(reloaded)
            Assert.Equal(3, native.Rows.Count)
            Assert.True(grid.IsDirty)
        End Using
    End Sub

    <Fact>
    Public Sub NewRowTakesItsTextAndTickAtOnceWhenItsEmptyNumberCellIsPassed()
        Using form As New Form
            Dim grid = ListGrid(form)
            Dim native = grid.Controls.OfType(Of RadGridView)().Single().GridControl
            ' Client Details' Invoice Groups: a name typed in the blank row, Tab through its empty count, a tick; Save reads the row as it is.
            native.CurrentCell = native.Rows(0).Cells("NAME")
            native.EditingControl.Text = "North"
            native.CurrentCell = native.Rows(0).Cells("COUNT")
            native.CurrentCell = native.Rows(0).Cells("ISACTIVE")
            GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(native, {New DataGridViewCellEventArgs(native.Columns("ISACTIVE").Index, 0)})
            Assert.Equal({"North", True, DBNull.Value}, {grid.Data.Rows(0)("NAME"), grid.Data.Rows(0)("ISACTIVE"), grid.Data.Rows(0)("COUNT")})
        End Using
    End Sub

    <Fact>
    Public Sub RowDropDownOffersTheChoicesItsScreenGivesWhileOtherCellsKeepTheirs()
        Using form As New Form
            Dim grid = ListGrid(form, {1, "Maker", 2, 21, False}, {2, "Maker", 1, 11, False})
            Dim native = grid.Controls.OfType(Of RadGridView)().Single().GridControl
            ' Manufacturer Models: the model drop-down lists the row's asset type's models.
            AddHandler grid.CellEditorInitialised, Sub(s, column, row)
                                                       If column.ColumnName = "MODELID" Then grid.RebindCombo(Choices("MODELID", {11, "Gas A"}, {12, "Gas B"}))
                                                   End Sub
            native.CurrentCell = native.Rows(1).Cells("MODELID")
            Dim editor = CType(native.EditingControl, ComboBox)
            Assert.Equal({"Gas A", "Gas B"}, editor.Items.Cast(Of Object).Select(Function(i) editor.GetItemText(i)))
            Assert.Equal("Gas A", editor.Text)
            Assert.Equal({"Electricity", "Gas"}, {native.Rows(0).Cells("TYPEID").FormattedValue, native.Rows(1).Cells("TYPEID").FormattedValue})
            Assert.Equal("Elec A", native.Rows(0).Cells("MODELID").FormattedValue)

            ' A drop-down opens on its cell's choice: leaving it changes nothing.
            native.CurrentCell = native.Rows(0).Cells("TYPEID")
            Assert.Equal("Electricity", native.EditingControl.Text)
            native.CurrentCell = native.Rows(0).Cells("NAME")
            Assert.Equal(2, grid.Data.Rows(0)("TYPEID"))
            Assert.False(grid.IsDirty)
        End Using
    End Sub

    Private Class SearchColumns
        Public Shared Property ID As New GridColumn("ID", ColumnType.Number)
        Public Shared Property Name As New GridColumn("NAME", ColumnType.TextBox, "Name")
        Public Shared Property SelectButton As New GridColumn("GRID_SELECTBUTTON", ColumnType.Button, "Select", 55)
    End Class

    ''' <summary>A search box that asks for rows (Select Consignment Order's Enter) keeps the focus while they are bound,
    ''' so its Validated, which binds them again, does not come in the middle; the rows show.</summary>
    <Fact>
    Public Sub RowsBoundForASearchBoxLeaveItTheFocus()
        Using form As New Form
            Dim grid As New Grid("Grid", GetType(SearchColumns), "ID")
            Dim search As New TextBox With {.Dock = DockStyle.Top}
            form.Controls.AddRange({grid, search})
            form.Show()
            grid.Initialise()
            ' Disabled until the first search, as Select Consignment Order's grid is.
            grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            grid.ApplyPermissionType()
            search.Focus()
            ' As the search runs: the grid's state is reset and made normal, applied once the rows are in.
            grid.ControlPermissions.ResetState()
            grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
            AddHandler search.Validated, Sub(s, e) grid.RefreshGrid(Choices("ID", {1, "Fast Freight", 2, 21, False}))
            grid.RefreshGrid(Choices("ID", {1, "Fast Freight", 2, 21, False}))
            Assert.True(search.Focused)
            Assert.Equal("Fast Freight", grid.Controls.OfType(Of RadGridView)().Single().GridControl.Rows(0).Cells("NAME").Value)
        End Using
    End Sub

End Class
