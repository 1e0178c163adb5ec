' Drives the delivery-pallet stock location list screen: keyboard shortcuts, grid loading, grid
' row buttons, the filter panel and pallet check-in or undo. Every method works through the
' Configuration given to the constructor, which holds the fields, data binder, custom methods and
' refresh and abort state. The filter change handlers all follow one pattern: they recheck filter
' validity to enable or disable the Filter button, drop the Grid_DATA cache and, once the screen
' is initialised, clear IsFilterButtonClicked and hide the content panel. New results therefore
' appear only after Filter is pressed. Errors in event handlers set the abort flag, and the
' Finally block then reports a critical screen error.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace StockLocation_DeliveryPallet.List

  ''' <summary>
  ''' Unique logic to the GALROREN.Main.Screens.StockLocation_DeliveryPallet.List screen.
  ''' </summary>
  Public Class BusinessLogic

#Region "Declarations"

    ''' <summary>
    ''' The screen's Configuration, set once in the constructor and shared by every handler; it is
    ''' also the route back into this class through cfg.BusinessLogic.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "New"

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region "Screen Events"

    ''' <summary>
    ''' F11 and Alt+C are recognised but do nothing here. With F4, the button that is highlighted
    ''' depends on whether the expanded filter panel's column has zero width, meaning the panel is
    ''' collapsed. Alt+F and Alt+L act only when the matching button is ReadWrite; they focus the
    ''' button and call its click handler directly, passing Nothing for sender and e.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        Dim cfg As Configuration = _cfg

        If e.KeyCode = Keys.F11 Then

          'intentionally blank

        ElseIf e.Alt And e.KeyCode = Keys.C Then

          'intentionally blank

        ElseIf e.KeyCode = Keys.F4 Then

          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If

        ElseIf e.Alt And e.KeyCode = Keys.F Then

          If cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
            cfg.Fields.FilterPanelFilterButton.Select()
            cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If

        ElseIf e.Alt And e.KeyCode = Keys.L Then

          If cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
            cfg.Fields.FilterPanelClearButton.Select()
            cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If

        End If

      Catch ex As Structures.ScreenDataException
        ' A ScreenDataException carries its parameter text and user message into the abort, while
        ' any other exception aborts with only the exception.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' The grid is initialised lazily on first use. Data is reloaded only when the screen is not
    ''' yet initialised, the grid is dirty, or the Grid_DATA cache is no longer valid. Only after a
    ''' reload does the grid's dependency permission become ReadWrite.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadWrite
      End If
    End Sub

    ''' <summary>
    ''' Dispatches on the button name string, so each Case must match the grid's button names
    ''' exactly. The edit and move buttons do nothing when the row lacks the needed ID.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As Controls.Grids.GridRow)
      Dim fld As Fields = _cfg.Fields

      Select Case buttonName

        Case "GRID_EDITSALESORDERBUTTON"
          If row.Value(Fields.Grid_Columns.SalesOrderID) IsNot Nothing Then
            App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.IsStockLocation_DeliveryPalletTab = True, .SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)}, False)
          End If

        ' OpenDialog returns when the editor closes, so the refresh that follows shows the
        ' location's new state.
        Case "GRID_EDITSTOCKLOCATION_MOVEBUTTON"
          If row.Value(Fields.Grid_Columns.StockLocationID) IsNot Nothing Then
            App.MainForm.OpenDialog(GetType(Screens.StockLocation_Move.Editor.Configuration), New Screens.StockLocation_Move.Editor.SpawnParameters With {.StockLocationID = row.Value(Fields.Grid_Columns.StockLocationID)})
            _cfg.Refresh()
          End If

        ' Errors from the custom print method are logged rather than aborting the screen, unlike
        ' the filter handlers.
        Case "GRID_PRINTLABELBUTTON"
          Try
            _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_PrintLabelButton_Click(sender, row)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
          End Try

        ' The Boolean results of check-in and undo are ignored here; both methods already show
        ' their own messages and refresh the grid.
        Case "GRID_STOCKLOCATION_DELIVERYPALLETCHECKINBUTTON"
          _cfg.BusinessLogic.StockLocation_DeliveryPalletCheckIn(row)

        Case "GRID_UNDOSTOCKLOCATION_DELIVERYPALLETCHECKINBUTTON"
          _cfg.BusinessLogic.UndoStockLocation_DeliveryPalletCheckIn(row)

      End Select
    End Sub

    ''' <summary>
    ''' Executes when the row of the grid has been double clicked.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)
      ' Only the first dropdown menu item is checked. A row opens when that item is ReadWrite, or
      ' when it is ReadOnly and neither a data action nor modal; otherwise a double-click does
      ' nothing. Opening reuses the edit-sales-order button path, so rows without a SalesOrderID
      ' also do nothing.
      Dim fld As Fields = _cfg.Fields

      'Open the row details based on whether the double-click behavior set in the main form Settings menu 
      'is set to View Single-Click or Edit Row or not.
      If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite) _
          OrElse (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).IsDataAction = False AndAlso Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.IsModal = False) Then
        'Edit
        Grid_ButtonClick(sender, "GRID_EDITSALESORDERBUTTON", row)
      End If
    End Sub

#End Region

#Region "Screen Object Business Logic"

    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      ' Clearing the cache makes the next refresh load fresh data, and the flag is already true
      ' when Refresh runs.
      Dim fld As Fields = _cfg.Fields
      'Clear the cache 
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Clear the filter settings.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      ' Resets the filters to an empty state. The spawn parameters are replaced with a new
      ' instance so values the screen was opened with stop applying. Both the hidden SalesOrderID
      ' and the selector's displayed text are cleared.
      Dim fld As Fields = _cfg.Fields

      Grid_DATA.CacheItem = Nothing
      _cfg.SpawnParameters = New SpawnParameters
      fld.SalesOrderID = Nothing
      fld.SalesOrderIDFilterSelector.Value = Nothing
      fld.LocationIDFilterComboBox.SelectedValue = Nothing
      fld.ParentStockLocationIDFilterComboBox.SelectedValue = Nothing
      fld.StockLocationStatusIDFilterComboBox.SelectedValue = Nothing
      ' The flag is cleared before Refresh, the reverse of FilterButton_Click.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      ' After collapsing, focus moves to the first child of the content panel. This requires that
      ' panel to be a TableLayoutPanel with at least one control.
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' The selector opens with no preselected order. Any result other than Cancel copies the chosen
    ''' ID and the display name back from the selector's Fields.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      Dim fld As Fields = _cfg.Fields
      Dim result As Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), New Screens.SalesOrder.Selector.SpawnParameters With {.SalesOrderID = Nothing})

      If result.Result <> DialogResult.Cancel Then
        'Convert the fields of the returning screen to this screens field
        fld.SalesOrderID = DirectCast(result.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderID
        'Display the selected values
        fld.SalesOrderIDFilterSelector.Value = DirectCast(result.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderFullName
      End If
    End Sub

    ''' <summary>
    ''' Runs when the sales order selector text changes. Besides the shared filter pattern, it looks
    ''' up the full name for the current SalesOrderID, or clears it when there is no ID.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
      Try
        Dim fld As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
        Else
          fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        ' Events are suppressed around the SalesOrderFullName update so that setting the field
        ' does not set off further handlers; suppression is switched off right after.
        WFSV.IsSuppressEvents = True
        If fld.SalesOrderID.HasValue Then
          ' Reads the single SALESORDERFULLNAME value from the sales order returned for this ID.
          fld.SalesOrderFullName = APSV.DataLayer.SalesOrder.Get(fld.SalesOrderID, Nothing).GetSingleValue(Of String)(Global.GALROREN.Common.DAL.Silos.SalesOrder.Fields.SALESORDERFULLNAME)
        Else
          fld.SalesOrderFullName = Nothing
        End If
        WFSV.IsSuppressEvents = False

        'Always clear the cache if a filter has been updated.
        Grid_DATA.CacheItem = Nothing
        ' Only after initialisation are the flag reset and the content hidden, so stale results
        ' are not shown against the changed filters; during the first load the content panel is
        ' left alone.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' The parent stock location combo depends on the location. It is always reset first, so a
    ''' parent from the previous location never remains. With a location chosen, it is reloaded from
    ''' that location's stock location list and made ReadWrite; with none, it is cleared and made
    ''' ReadOnly.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        Dim fld As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
        Else
          fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        fld.ParentStockLocationIDFilterComboBox.SelectedValue = Nothing
        If fld.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
          FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, fld.LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
          ' A failed list load becomes a ScreenDataException, which the handler below turns into
          ' an abort and a critical screen error.
          If Not FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM)
          ' Suppression keeps Initialize from firing the parent combo's change handler while it is
          ' refilled.
          WFSV.IsSuppressEvents = True
          fld.ParentStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM.Data, Global.GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, Global.GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
          WFSV.IsSuppressEvents = False
          fld.ParentStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadWrite
        Else
          fld.ParentStockLocationIDFilterComboBox.Clear()
          fld.ParentStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
        End If
        ' The chosen location, possibly Nothing, is stored in the global FilterAutoPopulateHelper.
        Global.GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID = fld.LocationIDFilterComboBox.SelectedValue

        'Always clear the cache if a filter has been updated.
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' No dependent data here; only the shared filter pattern.
    ''' </summary>
    Public Sub ParentStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        Dim fld As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
        Else
          fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        'Always clear the cache if a filter has been updated.
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same shared filter pattern as the parent stock location handler.
    ''' </summary>
    Public Sub StockLocationStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        Dim fld As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
        Else
          fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        'Always clear the cache if a filter has been updated.
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Grid Button Click Business Logic"
    ''' <summary>
    ''' Checks a pallet in with three steps. Execute is called with False as its first argument (the
    ''' undo call passes True) for the row's stock location. If that fails, the message is shown,
    ''' the grid is refreshed and False is returned, with no totals or custom call. Otherwise sales
    ''' order totals are recalculated and the custom SalesOrder_CheckIn runs whether or not the
    ''' totals step worked. A failed step shows its message and sets the result to False; the grid
    ''' is always refreshed at the end. For example, a check-in that succeeds with failed totals and
    ''' a successful custom call returns False.
    ''' </summary>
    Friend Function StockLocation_DeliveryPalletCheckIn(row As Controls.Grids.GridRow) As Boolean
      Dim fld As Fields = _cfg.Fields, result As DAL.Framework.ProcResult
      Dim customMethodResult As Structures.ICustomMethodResult
      Dim success As Boolean = True

      result = APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Execute(False, row.Value(Fields.Grid_Columns.StockLocationID))
      If Not result.Success Then
        success = False
        ' Only failures that are not validations are logged; validation failures just show the
        ' user message.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage)
        _cfg.Refresh()
        Return False
      End If

      result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(row.Value(Fields.Grid_Columns.SalesOrderID))
      If Not result.Success Then
        success = False
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage)
      End If

      customMethodResult = _cfg.CustomMethods.SalesOrder_CheckIn(Nothing, row)
      If Not customMethodResult.Success Then
        success = False
        If customMethodResult.HasMessage Then MessageBoxHelper.ShowOK(customMethodResult.UserMessage)
      End If

      _cfg.Refresh()

      Return success
    End Function

    ''' <summary>
    ''' Mirrors the check-in with True as the first argument. Failure of the first step stops it
    ''' early; totals are then recalculated, but no custom method is called. It returns True only
    ''' when both procedures succeed.
    ''' </summary>
    Friend Function UndoStockLocation_DeliveryPalletCheckIn(row As Controls.Grids.GridRow) As Boolean
      Dim fld As Fields = _cfg.Fields, result As DAL.Framework.ProcResult
      Dim success As Boolean = True

      result = APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Execute(True, row.Value(Fields.Grid_Columns.StockLocationID))
      If Not result.Success Then
        success = False
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage)
        _cfg.Refresh()
        Return False
      End If

      result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(row.Value(Fields.Grid_Columns.SalesOrderID))
      If Not result.Success Then
        success = False
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage)
      End If

      _cfg.Refresh()

      Return success
    End Function
#End Region

  End Class

End Namespace
