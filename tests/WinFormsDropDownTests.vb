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

End Class
