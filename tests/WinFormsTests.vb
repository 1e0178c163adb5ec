Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports Xunit

''' <summary>
''' 003 RalnoRo.WinForms: permissions (SecurityContext, ControlPermissionHelper layers) and the
''' screen abort state of Configuration.
''' </summary>
Public Class WinFormsTests

    Private Class TestConfiguration
        Inherits Configuration
    End Class

    Private Shared Function Permissions(ParamArray rows As Object()()) As DataTable
        Dim table As New DataTable
        table.Columns.Add("SecurityGroupName", GetType(String))
        table.Columns.Add("PermissionTypeID", GetType(Integer))
        For Each row In rows
            table.Rows.Add(row)
        Next
        Return table
    End Function

    <Fact>
    Public Sub SecurityContext_MapsDatabaseIdsToPermissionTypes()
        Dim context As New SecurityContext(Permissions({"Clients", 1}, {"Assets", 2}, {"Invoices", 0}))
        Assert.Equal(PermissionType.FullAccess, context.GetPermissionType("Clients"))
        Assert.Equal(PermissionType.ReadOnly, context.GetPermissionType("Assets"))
        Assert.Equal(PermissionType.FullAccess, context.GetPermissionType("Assets", True))
        Assert.Equal(PermissionType.AccessDenied, context.GetPermissionType("Invoices"))
        Assert.Equal(PermissionType.AccessDenied, context.GetPermissionType("Unknown group"))
    End Sub

    <Fact>
    Public Sub ControlPermissionHelper_MostRestrictiveLayerWins()
        Dim tab As New Tab With {.Name = "Main"}
        Assert.Equal(PermissionType.FullAccess, tab.ControlPermissions.CurrentPermissionType)
        tab.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly
        Assert.Equal(PermissionType.ReadOnly, tab.ControlPermissions.CurrentPermissionType)
        tab.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        Assert.Equal(PermissionType.AccessDenied, tab.ControlPermissions.CurrentPermissionType)
        Assert.True(tab.ControlPermissions.IsModal)
        Assert.False(tab.IsVisible)
        tab.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Assert.Equal(PermissionType.ReadOnly, tab.ControlPermissions.CurrentPermissionType)
    End Sub

    <Fact>
    Public Sub ControlPermissionHelper_StateLayerOnlyRisesUntilReset()
        Dim tab As New Tab
        tab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        tab.ControlPermissions.StatePermissionType = PermissionType.FullAccess
        Assert.Equal(PermissionType.ReadOnly, tab.ControlPermissions.StatePermissionType)
        tab.ControlPermissions.ResetState()
        Assert.Equal(PermissionType.FullAccess, tab.ControlPermissions.StatePermissionType)
    End Sub

    <Fact>
    Public Sub DesignedHiddenGridShowsOnceItsRowsLoadAndADesignedFilterTakesInput()
        ' A screen's grid is made hidden until its DataBinder has loaded the rows.
        Dim grid As New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(WinFormsTests), Nothing, PermissionType.Hidden)
        Assert.False(grid.Visible)
        grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
        Assert.True(grid.Visible)
        Assert.Equal(PermissionType.FullAccess, grid.ControlPermissions.CurrentPermissionType)

        ' A required filter designed under any name can be used; the super filter still locks it.
        Dim filter As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.IsRequired = True, .IsFilter = True}
        filter.ControlPermissions.DesignPermissionType = PermissionType.Hidden
        filter.ControlPermissions.ApplyPermissionType()
        Assert.Equal(PermissionType.FullAccess, filter.ControlPermissions.CurrentPermissionType)
        filter.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
        Assert.Equal(PermissionType.ReadOnly, filter.ControlPermissions.CurrentPermissionType)

        ' Other controls keep their design: a read-only display box stays read-only.
        Dim display As New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        display.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        display.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
        Assert.Equal(PermissionType.ReadOnly, display.ControlPermissions.CurrentPermissionType)
    End Sub

    Private Class InputColumns
        Public Shared ReadOnly Property Name As New RalnoRo.WinForms.Controls.Grids.GridColumn("Name", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Name")
    End Class

    Private Class DisplayColumns
        Public Shared ReadOnly Property Name As New RalnoRo.WinForms.Controls.Grids.GridColumn("Name", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Name", designPermissionType:=PermissionType.ReadOnly)
        Public Shared ReadOnly Property Open As New RalnoRo.WinForms.Controls.Grids.GridColumn("OPENBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Open >>")
        Public Shared ReadOnly Property Count As New RalnoRo.WinForms.Controls.Grids.GridColumn("Count", RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, "Count", designPermissionType:=PermissionType.ReadOnly)
    End Class

    <Theory>
    <InlineData(GetType(InputColumns), 2)>
    <InlineData(GetType(DisplayColumns), 1)>
    Public Sub GridMadeWithoutInsertFlagTakesNewRowsOnceSwitchedOnWhereAColumnTakesInput(columnsType As Type, rowCount As Integer)
        ' Nominal Codes and a stocktake's Warehouse Stock Locations switch IsInsertable on after loading; Stock Cages has only display columns.
        Dim grid As New RalnoRo.WinForms.Controls.Grids.Grid("Grid", columnsType, Nothing, PermissionType.Editable)
        Using form As New System.Windows.Forms.Form
            form.Controls.Add(grid)
            form.Show()
            Dim table As New DataTable
            table.Columns.Add("Name", GetType(String))
            table.Rows.Add("C1")
            grid.IsInsertable = True
            grid.RefreshGrid(table)
            grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
            Assert.Equal(rowCount, CType(grid.Controls(0), Telerik.WinControls.UI.RadGridView).GridControl.Rows.Count)
        End Using
    End Sub

    ''' <summary>
    ''' User Roles sorted by two header clicks (descending), then a name typed into the new row letter by letter: the
    ''' name stays whole, the row takes its sorted place once another is entered, and the list filled again (Save) is sorted the same way.
    ''' </summary>
    <Fact>
    Public Sub SortedGridTakesANewRowWholeAndStaysSortedWhenFilledAgain()
        Dim grid As New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(InputColumns), Nothing, PermissionType.Editable) With {.IsInsertable = True}
        Dim names = Function(values As String()) As DataTable
                        Dim table As New DataTable
                        table.Columns.Add("Name", GetType(String))
                        For Each value In values
                            table.Rows.Add(value)
                        Next
                        Return table
                    End Function
        Using form As New System.Windows.Forms.Form
            form.Controls.Add(grid)
            form.Show()
            grid.RefreshGrid(names({"Admin", "Sales", "Operative", "System"}))
            grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
            Dim view = CType(grid.Controls(0), Telerik.WinControls.UI.RadGridView).GridControl
            Dim shown = Function() view.Rows.Cast(Of System.Windows.Forms.DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) Convert.ToString(r.Cells(0).Value)).ToArray()
            For i = 1 To 2
                GetType(System.Windows.Forms.DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New System.Windows.Forms.DataGridViewCellMouseEventArgs(0, -1, 0, 0, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))})
            Next
            Assert.Equal({"System", "Sales", "Operative", "Admin"}, shown())
            view.Focus()
            Dim typeNewRow = Sub(name As String)
                                 view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(0)
                                 view.BeginEdit(True)
                                 For Each c In name
                                     view.EditingControl.Text &= c
                                 Next
                             End Sub
            typeNewRow("Warehouse Lead")
            ' Typed at the end, the list in its own order; entering another row sorts again with the cursor on it.
            Assert.Equal({"Admin", "Sales", "Operative", "System", "Warehouse Lead"}, shown())
            view.CurrentCell = view.Rows(1).Cells(0)
            Assert.Equal({"Warehouse Lead", "System", "Sales", "Operative", "Admin"}, shown())
            Assert.Equal("Sales", CStr(view.CurrentCell.Value))
            ' Saved from the new row, the list filled again is sorted as its header shows.
            typeNewRow("Night Shift")
            grid.RefreshGrid(names({"Admin", "Night Shift", "Sales", "Warehouse Lead"}))
            Assert.Equal({"Warehouse Lead", "Sales", "Night Shift", "Admin"}, shown())
        End Using
    End Sub

    Private Class PlaceColumns
        Public Shared ReadOnly Property StockLocationID As New RalnoRo.WinForms.Controls.Grids.GridColumn("StockLocationID", RalnoRo.WinForms.Controls.Grids.ColumnType.ComboBox, "Stock Location")
    End Class

    <Fact>
    Public Sub GridDropDownTakesItsKeyAndNameFromItsChoicesByTheColumnsName()
        ' A stocktake's warehouse places: the list's first columns are flags, its key and name come after.
        Dim grid As New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(PlaceColumns))
        grid.Initialise()
        Dim choices As New DataTable
        For Each name In {"isactive", "locationid", "stocklocationid", "stocklocationname"}
            choices.Columns.Add(name)
        Next
        grid.SetComboData(PlaceColumns.StockLocationID, choices)
        Dim column = CType(CType(grid.Controls(0), Telerik.WinControls.UI.RadGridView).Columns.Single(), Telerik.WinControls.UI.GridViewComboBoxColumn)
        Assert.Equal({"stocklocationid", "stocklocationname"}, {column.ValueMember, column.DisplayMember})
    End Sub

    <Fact>
    Public Sub EditorInputsDesignedLockedOrHiddenTakeInputWhileTheirStateLayerStillLocks()
        ' A required input designed read-only (Add Packet's Tracking Code) can be typed in.
        Dim required As New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.IsRequired = True}
        required.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Assert.Equal(PermissionType.FullAccess, required.ControlPermissions.CurrentPermissionType)

        ' An input the screen's state code takes opens after ResetState; the state still locks it.
        Dim governed As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        governed.ControlPermissions.DesignPermissionType = PermissionType.Disabled
        Assert.Equal(PermissionType.ReadOnly, governed.ControlPermissions.CurrentPermissionType)
        governed.ControlPermissions.ResetState()
        Assert.Equal(PermissionType.FullAccess, governed.ControlPermissions.CurrentPermissionType)
        governed.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        Assert.Equal(PermissionType.AccessDenied, governed.ControlPermissions.CurrentPermissionType)

        ' A box designed read-only whose changes the screen handles (Client Report Text, ServiceItem's Active?) takes input; one nothing listens to stays a display box.
        Dim handled As New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Dim display As New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        handled.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        display.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        AddHandler handled.ToggleStateChanged, Sub(s, e) Exit Sub
        Assert.Equal(PermissionType.FullAccess, handled.ControlPermissions.CurrentPermissionType)
        Assert.Equal(PermissionType.ReadOnly, display.ControlPermissions.CurrentPermissionType)

        ' A control designed hidden (the order picker's search box) is shown.
        Dim search As New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        search.ControlPermissions.DesignPermissionType = PermissionType.Hide
        search.ControlPermissions.ApplyPermissionType()
        Assert.True(search.Visible)
        Assert.Equal(PermissionType.FullAccess, search.ControlPermissions.CurrentPermissionType)

        ' A required grid column, whatever its design (Stock Locations' name, Nominal Codes' code), takes input; a display column does not.
        Dim requiredColumn As New RalnoRo.WinForms.Controls.Grids.GridColumn("Name", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, True, True)
        Dim displayColumn As New RalnoRo.WinForms.Controls.Grids.GridColumn("Days", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Days", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View)
        Assert.Equal(PermissionType.FullAccess, requiredColumn.ControlPermissions.CurrentPermissionType)
        Assert.Equal(PermissionType.ReadOnly, displayColumn.ControlPermissions.CurrentPermissionType)
    End Sub

    <Fact>
    Public Sub DecimalTypedIntoANumericBoxKeepsItsPoint()
        ' A decimal box (a debit line's price): "4", the decimal key, "5" is 4.5, the key moving into the mask's decimals.
        Dim box As New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.FormatString = "n2"}
        Dim inner = box.Controls.Cast(Of System.Windows.Forms.Control)().Single().Controls.OfType(Of System.Windows.Forms.TextBox)().Single()
        Dim raise = Sub(name As String, e As EventArgs) GetType(System.Windows.Forms.Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(inner, {e})
        raise("OnGotFocus", EventArgs.Empty)
        inner.SelectedText = "4"
        raise("OnKeyDown", New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.OemPeriod))
        inner.SelectedText = "5"
        raise("OnLeave", EventArgs.Empty)
        Assert.Equal(4.5D, Convert.ToDecimal(box.Value))
    End Sub

    <Fact>
    Public Sub FullNumericBoxLetsACtrlShortcutThrough()
        ' A box filled to its MaxLength (a layer count) still takes Ctrl+C; only unmodified typing is kept out.
        Dim box As New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.MaxLength = 4, .FormatString = "n0"}
        Dim inner = box.Controls.Cast(Of System.Windows.Forms.Control)().Single().Controls.OfType(Of System.Windows.Forms.TextBox)().Single()
        inner.Text = "1234"
        Dim copy As New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C)
        GetType(System.Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(inner, {copy})
        Assert.False(copy.SuppressKeyPress)
    End Sub

    <Fact>
    Public Sub EnterInAFilterBoxIsReportedOnce()
        ' A list's name filter box: one Enter raises EnterKeyPressed once, so the list is filtered once.
        Dim box As New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.IsFilter = True}
        Dim inner = box.Controls.Cast(Of System.Windows.Forms.Control)().Single().Controls.OfType(Of System.Windows.Forms.TextBox)().Single()
        Dim count = 0
        AddHandler box.EnterKeyPressed, Sub(s, e) count += 1
        GetType(System.Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(inner, {New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Enter)})
        Assert.Equal(1, count)
    End Sub

    <Fact>
    Public Sub ScrollbarsResetOnAPanelOfSections()
        ' A panel built from view sections holds section panels, not scrolling panels: they are passed over.
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {New RalnoRo.WinForms.Layout.Views.ViewSection()}
        Dim panel As New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections)
        panel.ResetScrollbars()
    End Sub

    <Fact>
    Public Sub DatePickedOnAMonthFirstMachineKeepsItsDayAndMonth()
        ' A date-only picker where the culture puts the month first: the 25th of April at 10:30 stays
        ' that day, its time dropped.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Dim picker As New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            picker.Value = New Date(2024, 4, 25, 10, 30, 0)
            Assert.Equal(New Date(2024, 4, 25), picker.Value.Value)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub Configuration_KeepsFirstAbortReasonUntilCleared()
        Dim configuration As New TestConfiguration
        configuration.SetAbortAndClose(New InvalidOperationException("first"), Nothing, "id=1", "Could not load")
        configuration.SetAbortAndClose(New InvalidOperationException("second"))
        Assert.True(configuration.IsAbortAndClose)
        Assert.Equal("first", configuration.AbortErrorMessage)
        Assert.Equal("Could not load", configuration.UserAbortErrorMessage)
        configuration.ClearAbortAndClose()
        Assert.False(configuration.IsAbortAndClose)
        Assert.Null(configuration.AbortException)
        configuration.AccessDenied("User has Access Denied permission for Clients Security Group", "You do not have permission")
        Assert.True(configuration.IsAbortAndClose)
        Assert.Equal("You do not have permission", configuration.UserAbortErrorMessage)
    End Sub

    ''' <summary>
    ''' A tab the strip shows in place of another while a screen refreshes (the default tab chosen without
    ''' TabChanged, or a tab shown again after all were hidden) loads when the refresh ends: ResumeDrawing raises
    ''' TabChanged once, and a refresh that changed no tab raises none.
    ''' </summary>
    <Fact>
    Public Sub TabShownDuringARefreshLoadsWhenTheRefreshEnds()
        Dim valid As New Tab With {.Name = "Valid"}, invalid As New Tab With {.Name = "Invalid"}
        Dim strip As New TabStrip(New List(Of Tab)({valid, invalid}), "Valid")
        strip.AddTabToTabDock("Valid", New System.Windows.Forms.Panel)
        strip.AddTabToTabDock("Invalid", New System.Windows.Forms.Panel)
        strip.SelectTab("Invalid")
        Dim changes = 0
        AddHandler strip.TabChanged, Sub(s, e) changes += 1

        strip.SelectDefaultTab(False)
        Assert.Equal(0, changes)
        strip.ResumeDrawing()
        strip.ResumeDrawing()
        Assert.Equal(1, changes)

        For Each t In {valid, invalid}
            t.ControlPermissions.StatePermissionType = PermissionType.Hidden
            t.ControlPermissions.ApplyPermissionType()
        Next
        changes = 0
        valid.ControlPermissions.ResetState()
        valid.ControlPermissions.ApplyPermissionType()
        Assert.Equal(0, changes)
        strip.ResumeDrawing()
        Assert.Equal((1, "Valid"), (changes, strip.SelectedTab))
    End Sub

End Class

''' <summary>
''' 003's MainForm and screen tabs in the logged-in program's window (LoggedInWindow of SecurityScreensTests), driven
''' from its menus as a user drives them.
''' </summary>
<Collection("database")>
Public Class WinFormsScreenTests
    Implements IClassFixture(Of LoggedInWindow)

    Private ReadOnly _form As GALROREN.Main.Screens.MainForm
    Private ReadOnly _db As DatabaseFixture

    Public Sub New(db As DatabaseFixture, window As LoggedInWindow)
        window.LogIn(db)
        _form = window.Form
        _db = db
    End Sub

    Private Sub ClickMenuItem(name As String)
        Descendants(_form.TopMenu).OfType(Of Telerik.WinControls.UI.RadMenu)().SelectMany(Function(m) SecurityScreensTests.AllItems(m.Items)).First(Function(i) i.Name = name).PerformClick()
    End Sub

    ''' <summary>Tools > Cache > Redraw Next View on Users, then Security > Users again: the screen is built afresh.</summary>
    ''' <summary>The tab that takes the closed one's place is shown.</summary>
    <Fact>
    Public Sub RedrawNextViewBuildsTheScreenAfreshWhenItIsOpenedAgain()
        Dim first = OpenScreen(Of GALROREN.Main.Screens.DBUser.List.Fields)(_form, Sub() ClickMenuItem("DBUser_List"))
        OpenScreen(Of GALROREN.Main.Screens.DBUserRole.List.Fields)(_form, Sub() ClickMenuItem("DBUserRole_List"))
        OpenScreen(Of GALROREN.Main.Screens.DBUser.List.Fields)(_form, Sub() ClickMenuItem("DBUser_List"))
        _form.Invoke(Sub() ClickMenuItem("RedrawNextView"))
        Assert.True(OnUI(_form, Function() _form.ScreenDock.ActiveWindow IsNot Nothing AndAlso _form.ScreenDock.ActiveWindow.Visible))
        Dim second = OpenScreen(Of GALROREN.Main.Screens.DBUser.List.Fields)(_form, Sub() ClickMenuItem("DBUser_List"))
        Assert.NotSame(first, second)
    End Sub

    ''' <summary>Service Contract Details: V on Service Steps leaves that tab alone in front until Save, which stores the
    ''' new order and shows the tabs again; a Contract Settings tick stays and is saved; the first entry on a clean tab stays.</summary>
    <Fact>
    Public Sub ServiceContractTabEditHidesTheOtherTabsUntilSaved()
        Dim client = NewClient(_db, "Tabs client")
        Dim contract = CInt(RunSql(_db, "SELECT dbo.usp_SaveServiceContract(AssetTypeID => 1, ClientID => @p0, IsActive => true, ServiceContractName => 'Tabs', ServiceTypeID => 3)", client))
        For Each stepName In {"First", "Second"}
            RunSql(_db, "SELECT dbo.usp_SaveServiceItem(ServiceContractID => @p0, ServiceItemName => @p1, ServiceItemTypeID => 1, IsActive => true)", contract, stepName)
        Next
        Dim screen = OpenScreen(Of GALROREN.Main.Screens.ServiceContract.Details.Fields)(_form, Sub() App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ServiceContract.Details.Configuration), New GALROREN.Main.Screens.ServiceContract.Details.SpawnParameters With {.ServiceContractID = contract}, False))
        Dim shown = Function() OnUI(_form, Function() screen.Tabs.TabDock.DockWindows.Count)
        Dim allTabs = shown()
        Dim act = Sub(a As Action) OnUI(_form, Function()
                                                   a()
                                                   Return True
                                               End Function)
        act(Sub() screen.Tabs.SelectTab("ServiceItem"))
        WaitUntil(Function() OnUI(Of Boolean)(_form, Function() screen.ServiceItemGrid.Data IsNot Nothing AndAlso screen.ServiceItemGrid.Data.Rows.Count = 2), "the service steps")
        act(Sub()
                Dim view = Descendants(screen.ServiceItemGrid).OfType(Of System.Windows.Forms.DataGridView)().First()
                view.CurrentCell = view.Rows(0).Cells("COLUMN_SORTORDERDOWNBUTTON")
                GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New System.Windows.Forms.DataGridViewCellEventArgs(view.Columns("COLUMN_SORTORDERDOWNBUTTON").Index, 0)})
            End Sub)
        Assert.Equal((1, "ServiceItem"), OnUI(_form, Function() (screen.Tabs.TabDock.DockWindows.Count, screen.Tabs.SelectedTab)))
        act(Sub() screen.ServiceItemSaveButton.ButtonControl.PerformClick())
        Assert.Equal(allTabs, shown())
        Assert.Equal("Second", RunSql(_db, "SELECT ServiceItemName FROM dbo.ServiceItem WHERE ServiceContractID = @p0 AND SortOrder = 1", contract))

        act(Sub() screen.Tabs.SelectTab("ServiceContract_CheckIn"))
        act(Sub() screen.IsAssetModelReqCheckBox.IsChecked = True)
        Assert.Equal((1, True), OnUI(_form, Function() (screen.Tabs.TabDock.DockWindows.Count, screen.IsAssetModelReqCheckBox.IsChecked.Value)))
        act(Sub() screen.ServiceContract_CheckInSaveButton.ButtonControl.PerformClick())
        Assert.Equal(allTabs, shown())
        Assert.Equal(True, RunSql(_db, "SELECT IsAssetModelReq FROM dbo.ServiceContract WHERE ServiceContractID = @p0", contract))

        ' The first entry on a clean Model Groups tab, then on a clean Model Group Items tab, stays in its new row as the
        ' screen hides the other tabs.
        act(Sub() screen.Tabs.SelectTab("ModelGroup"))
        WaitUntil(Function() OnUI(Of Boolean)(_form, Function() screen.ModelGroupGrid.Data IsNot Nothing), "the model groups")
        act(Sub()
                Dim view = Descendants(screen.ModelGroupGrid).OfType(Of System.Windows.Forms.DataGridView)().First()
                view.Focus()
                view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(GALROREN.Common.DAL.Silos.ModelGroup.Fields.MODELGROUPNAME)
                view.BeginEdit(True)
                view.EditingControl.Text = "Tabs group"
                view.NotifyCurrentCellDirty(True)
                view.CurrentRow.Cells(GALROREN.Common.DAL.Silos.ModelGroup.Fields.ISACTIVE).Value = True
            End Sub)
        Assert.Equal((1, 1), OnUI(_form, Function() (screen.Tabs.TabDock.DockWindows.Count, screen.ModelGroupGrid.Data.AsEnumerable().Count(Function(r) r.RowState = DataRowState.Added))))
        act(Sub() screen.ModelGroupSaveButton.ButtonControl.PerformClick())
        Assert.Equal("Tabs group", RunSql(_db, "SELECT ModelGroupName FROM dbo.ModelGroup WHERE ServiceContractID = @p0 AND IsActive", contract))
        act(Sub() screen.Tabs.SelectTab("ModelGroupItem"))
        WaitUntil(Function() OnUI(Of Boolean)(_form, Function() screen.ModelGroupItemGrid.Data IsNot Nothing), "the model group items")
        act(Sub()
                Dim view = Descendants(screen.ModelGroupItemGrid).OfType(Of System.Windows.Forms.DataGridView)().First()
                view.Focus()
                view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(GALROREN.Common.DAL.Silos.ModelGroupItem.Fields.MODELGROUPID)
                CType(view.EditingControl, System.Windows.Forms.ComboBox).SelectedIndex = 0
                view.NotifyCurrentCellDirty(True)
                view.CommitEdit(System.Windows.Forms.DataGridViewDataErrorContexts.Commit)
            End Sub)
        Assert.Equal((1, 1), OnUI(_form, Function() (screen.Tabs.TabDock.DockWindows.Count, screen.ModelGroupItemGrid.Data.AsEnumerable().Count(Function(r) r.RowState = DataRowState.Added))))
        act(Sub() screen.ModelGroupItemCancelButton.ButtonControl.PerformClick())
        Assert.Equal(allTabs, shown())
    End Sub

    ''' <summary>
    ''' Error Log opened with Auto-Collapse Filter Panel, then the late resize event of a newly started program (Mono's X11
    ''' driver gives windows their old size back) reaches the collapsed filter panel: it keeps no width, so it is not drawn
    ''' over the list.
    ''' </summary>
    <Fact>
    Public Sub CollapsedFilterPanelGivenItsOldSizeBackIsNotDrawnOverTheList()
        ' Built afresh, as in a newly started program (an earlier test may have left it open).
        OpenScreen(Of GALROREN.Main.Screens.ErrorLog.List.Fields)(_form, Sub() ClickMenuItem("ErrorLog_List"))
        _form.Invoke(Sub() _form.ExpireNextView())
        RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel = True
        Try
            OpenScreen(Of GALROREN.Main.Screens.ErrorLog.List.Fields)(_form, Sub() ClickMenuItem("ErrorLog_List"))
        Finally
            RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel = False
        End Try
        Dim area = OnUI(_form, Function() CType(_form.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), System.Windows.Forms.Control))
        Dim panel = OnUI(_form, Function() Descendants(area).OfType(Of Telerik.WinControls.UI.RadScrollablePanel)().First(Function(p) p.AutoScroll))
        ' The collapsed windows' width (none), then the X server's late report of their old one: Mono's window records
        ' take it and the controls read it back.
        Dim hwndType = GetType(System.Windows.Forms.Control).Assembly.GetType("System.Windows.Forms.Hwnd")
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static
        OnUI(_form, Function()
                        For Each oldSize In {False, True}
                            For Each control In {area, panel.Parent, panel}
                                hwndType.GetField("width", flags).SetValue(hwndType.GetMethod("ObjectFromHandle", flags).Invoke(Nothing, {control.Handle}), If(Not oldSize, 0, If(control Is area, RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL_WIDTH, 210)))
                                GetType(System.Windows.Forms.Control).GetMethod("UpdateBounds", flags, Nothing, Type.EmptyTypes, Nothing).Invoke(control, Nothing)
                            Next
                        Next
                        Return True
                    End Function)
        WaitUntil(Function() OnUI(_form, Function() area.Width) = 0, "the collapsed filter panel to keep no width")
    End Sub

    ''' <summary>Client Report Text with typing not yet saved: a click on another tab is refused and the typing stays;
    ''' after Cancel the tab opens.</summary>
    <Fact>
    Public Sub TabLockedWhileAnotherTabIsDirtyRefusesTheClick()
        Dim screen = OpenScreen(Of GALROREN.Main.Screens.Config_ReportText.Details.Fields)(_form, Sub() ClickMenuItem("Config_ReportText_Details"))
        Dim clickTriage = Function() OnUI(_form, Function()
                                                     Dim tabs = Descendants(screen.Tabs.TabDock).OfType(Of System.Windows.Forms.TabControl)().First()
                                                     tabs.SelectedTab = tabs.TabPages.Cast(Of System.Windows.Forms.TabPage)().First(Function(p) p.Text = "Triage")
                                                     Return screen.Tabs.SelectedTab
                                                 End Function)
        OnUI(_form, Function()
                        screen.ReportAddressTextTextBox.Value = "typed, not saved"
                        Return True
                    End Function)
        Assert.Equal("Main", clickTriage())
        Assert.Equal("typed, not saved", OnUI(_form, Function() CStr(screen.ReportAddressTextTextBox.Value)))
        OnUI(_form, Function()
                        screen.MainCancelButton.ButtonControl.PerformClick()
                        Return True
                    End Function)
        Assert.Equal("Triage", clickTriage())
    End Sub

End Class
