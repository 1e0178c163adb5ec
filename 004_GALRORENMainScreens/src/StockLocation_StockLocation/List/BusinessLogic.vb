' Handles the user events of the stock location list screen: the filter panel, grid editing,
' saving and cancelling, Excel export and keyboard shortcuts. Each filter change clears
' Grid_DATA.CacheItem, hides the content panel once the screen is initialised, and recomputes the
' State, which decides whether Export is shown. Each grid edit writes the row's validity into its
' COLUMN_ISVALID cell. Grid_RefreshControlPermissions then puts the screen into a modal mode while
' the binder or grid is dirty, locking menus, other windows and filters until Save or Cancel.
' Several handlers send any failure to _cfg.SetAbortAndClose and then, in Finally, to
' MainForm.ScreenCriticalError.
Imports RalnoRo
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Builders
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.StockLocation_StockLocation.Excel
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Structures.Builders

Namespace StockLocation_StockLocation.List
''' <summary>
''' Holds no screen data of its own; everything it reads or changes goes through the Configuration
''' passed in (its Fields, DataBinder and refresh methods) or through the Grid_DATA cache.
''' </summary>
Public Class BusinessLogic

#Region "Declarations"
  ''' <summary>
  ''' Set once in the constructor and read by the handlers; a Nothing config makes each of them fail
  ''' on first access.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructors"
  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub
#End Region

#Region "Properties"
  ''' <summary>
  ''' Read-only auto property; RefreshState writes its backing field _currentState directly, so it
  ''' stays Nothing until RefreshState first runs.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
#End Region

#Region "Events"
  ''' <summary>
  ''' Any tab switch runs the full configuration refresh, not just a refresh of the tab now shown.
  ''' </summary>
  Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
    _cfg.Refresh()
  End Sub

  Public Sub ExportToExcelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      Try
        ' The report is built from the filter control values as they stand now, not from the rows
        ' in the grid.
        Dim helper As New RalnoRo.Reporting.Helpers.ReportHelper(New Report(.LocationIDFilterComboBox.SelectedValue, CType(.StockLocationNameFilterTextBox.Value, String), CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value, CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value, CBool(.IsActiveFilterCheckBox.IsChecked)))
        ' OpenAsExcel reports failure by returning False rather than throwing, and its
        ' ErrorMessage is what the user sees.
        If Not helper.OpenAsExcel Then MessageBoxHelper.ShowOK(helper.ErrorMessage)
      Catch exCacheItem As CacheItemException
        ' CacheItemException is caught before Exception so its UserErrorMessage is shown instead
        ' of the raw exception text.
        MainForm.LogCustomMethodException(exCacheItem)
        MessageBoxHelper.ShowOK(exCacheItem.UserErrorMessage)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK(ex.Message)
      End Try
    End With
  End Sub

  ''' <summary>
  ''' F12 and F11 only move focus to Save or Cancel on the Grid tab, while Alt+S and Alt+C also run
  ''' them. The Alt shortcuts first check that the button's current permission is Enabled, so a
  ''' hidden or read-only button can't be triggered from the keyboard.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F12 Then
          If .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridSaveButton.Select()
          End If
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
            If .Fields.Tabs.SelectedTab = "Grid" Then
              _cfg.Fields.GridSaveButton.Select()
              ' Called with Nothing sender and args; GridSaveButton_Click checks the Enabled
              ' permission again itself.
              .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
            End If
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          If .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridCancelButton.Select()
          End If
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
            If .Fields.Tabs.SelectedTab = "Grid" Then
              _cfg.Fields.GridCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
      ElseIf e.KeyCode = Keys.F4 Then 'Expand filters
        ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights the
        ' expand button; otherwise it highlights the collapse button.
        If WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
          _cfg.Fields.FilterPanelExpandButton.Highlight()
        Else
          _cfg.Fields.FilterPanelCollapseButton.Highlight()
        End If
      ElseIf e.Alt And e.KeyCode = Keys.F Then 'Filter
        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
          _cfg.Fields.FilterPanelFilterButton.Select()
          .BusinessLogic.FilterButton_Click(Nothing, Nothing)
        End If
      ElseIf e.Alt And e.KeyCode = Keys.L Then 'Clear
        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
          _cfg.Fields.FilterPanelClearButton.Select()
          .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
        End If
      End If
      End With
    Catch exScreenData As ScreenDataException
      ' ScreenDataException carries parameter text and a user message, which are passed on so the
      ' abort can report them.
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' The flag is checked whether or not this call threw, so an abort already marked elsewhere
      ' also closes the screen here.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Initialises the grid lazily on first use. It re-binds only when the screen is not initialised
  ''' yet, the grid is dirty or Grid_DATA is not valid; otherwise the rows already bound stay as
  ''' they are.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    If (Not _cfg.IsInitialised) OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      ' The grid's dependency permission is enabled only after data has been bound.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
    End If

  End Sub

  Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As WinForms.Controls.Grids.GridRow)
    ' Storing validity per row lets Grid_IsValid scan the data table without rerunning the row
    ' checks. A Nothing row skips this, but permissions are still recomputed.
    If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    Grid_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Update, _cfg.Fields.Grid.Name)
  End Sub

  Public Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' For a new row (no StockLocationID) with no LocationID yet, the location chosen in the
      ' filter is used as the default. For example, after filtering on location 5, an added row
      ' starts with 5. Existing rows and rows whose location is already set are left unchanged.
      If row.Value(Fields.Grid_Columns.StockLocationID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.LocationID) Is Nothing Then row.Value(Fields.Grid_Columns.LocationID) = .LocationIDFilterComboBox.SelectedValue
    End With
  End Sub

  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' Only the delete button is handled; other button names do nothing.
      Select Case buttonName
        Case "GRID_DELETEBUTTON"
          ' A row that is neither newly added nor has an ID has no database record to delete, so
          ' it is refused.
          If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockLocationID) Is Nothing Then
            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
          Else
            ' A row with no ID (Nothing or DBNull) exists only in the grid and is removed
            ' outright. A saved row only has its ISDELETED flag toggled, so pressing delete twice
            ' restores it.
            If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockLocationID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockLocationID) Is DBNull.Value Then
              .Grid.DeleteCurrentRow()
            Else
              .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
            End If
            .Grid.RepaintCurrentRow()
            .Grid.IsDirty = True
            ' Marking the grid dirty and re-running GridChanged revalidates the row and puts the
            ' screen into modal mode.
            Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
          End If
      End Select
    End With
  End Sub

  Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' Only a click on the error-button column of a row whose error flag is set shows anything;
      ' other clicks are ignored.
      If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
        If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
          MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
        Else
          ' Used when the row is flagged but its error text is empty.
          MessageBoxHelper.ShowOK("The error message could not be retrieved")
        End If
      End If
    End With
  End Sub

  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      Dim validateList As New List(Of String)

      ' Comparing nullable dates where either side is empty gives Nothing, which If treats as
      ' False, so a range open at one end passes. For example, From 10/03 with To 01/03 is
      ' rejected.
      If CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value > CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value Then validateList.Add("'Last Stocktake Date From' cannot be after 'Last Stocktake Date To'")

      If validateList.Count > 0 Then
        ' All collected messages are shown together, one per line, and nothing is refreshed.
        MessageBoxHelper.ShowOK(String.Join(vbNewLine, validateList.ToArray))
      Else
        ' The cached grid data is dropped and the filter marked as applied before the screen
        ' refresh runs.
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End If
    End With
  End Sub

  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      ' Drops the cache first so the refresh below cannot reuse rows from the old filters.
      Grid_DATA.CacheItem = Nothing

      _cfg.SpawnParameters = New SpawnParameters
      .LocationIDFilterComboBox.SelectedValue = Nothing
      .StockLocationNameFilterTextBox.Value = Nothing
      CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
      CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
      ' The active check box goes back to checked rather than cleared; that is the default filter
      ' state.
      .IsActiveFilterCheckBox.IsChecked = True
      ' Clearing the applied flag before Refresh tells it the filters are no longer applied.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' After collapsing, focus moves on from the first control of the content panel so it does not
    ' stay in the hidden filters.
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' After expanding, focus goes to the first filter.
    WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Each filter change handler follows the same steps. It shows or hides the Filter button by
  ''' whether the filters are valid, drops the cached grid data, and once the screen is initialised
  ''' it clears the applied flag and hides the results. RefreshState then recomputes the State from
  ''' the now empty cache.
  ''' </summary>
  Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
        End If

        ' Only the location filter also feeds FilterAutoPopulateHelper.LocationID.
        FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
        Grid_DATA.CacheItem = Nothing

        ' Skipped during the initial load, so setting up the filters does not hide the content
        ' panel.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the location handler, without the auto-populate update.
  ''' </summary>
  Public Sub StockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the location handler, run on each date change; the From/To order is only checked
  ''' when Filter is clicked.
  ''' </summary>
  Public Sub LastStocktakeDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the From date handler, for the upper bound.
  ''' </summary>
  Public Sub LastStocktakeDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the location handler, for the active check box.
  ''' </summary>
  Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub


  ''' <summary>
  ''' On leaving, a date outside the picker's MinValue..MaxValue range is reported and cleared, and
  ''' an empty value skips both checks. For example, with a MinValue of 01/01/2000, typing
  ''' 31/12/1999 shows "cannot be before 01/01/2000" and clears the field.
  ''' </summary>
  Public Sub LastStocktakeDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      If CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value.HasValue Then
        If CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value < CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then
          MessageBoxHelper.ShowOK(String.Format("'Last Stocktake Date From' cannot be before {0:dd/MM/yyyy}", CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MinValue))
          CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
        End If
      End If
      ' HasValue is read again because the first check may have just cleared the value.
      If CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value.HasValue Then
        If CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value > CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then
          MessageBoxHelper.ShowOK(String.Format("'Last Stocktake Date From' cannot be after {0:dd/MM/yyyy}", CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue))
          CType(.LastStocktakeDateFromFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same range check as the From picker, against this picker's own MinValue and MaxValue.
  ''' </summary>
  Public Sub LastStocktakeDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      If CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value.HasValue Then
        If CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value < CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then
          MessageBoxHelper.ShowOK(String.Format("'Last Stocktake Date To' cannot be before {0:dd/MM/yyyy}", CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MinValue))
          CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
        End If
      End If
      If CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value.HasValue Then
        If CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value > CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then
          MessageBoxHelper.ShowOK(String.Format("'Last Stocktake Date To' cannot be after {0:dd/MM/yyyy}", CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue))
          CType(.LastStocktakeDateToFilterDatePicker, WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
        End If
      End If
    End With
  End Sub
#End Region

#Region "Methods"
  ''' <summary>
  ''' The last modal state applied. It lets Grid_RefreshControlPermissions skip relocking the menus
  ''' and filters when nothing has changed, and it starts False to match a clean screen.
  ''' </summary>
  Private _isModal As Boolean
  ''' <summary>
  ''' The screen is modal while the binder or the grid is dirty. Locking the rest of the application
  ''' is done only when that state changes. Save and Cancel visibility and the grid permissions are
  ''' applied on every call.
  ''' </summary>
  Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields
      Dim isModal As Boolean = _cfg.DataBinder.IsDirty
      If _cfg.Fields.Grid.IsDirty Then isModal = True
      Dim isValid = True
      If Not Grid_IsValid() Then isValid = False

      ' Applies the modal settings only when the state flips between clean and dirty.
      If Not isModal = _isModal Then
        _isModal = isModal

        WinForms.Base.App.MainForm.IsModal = isModal

        Dim modalPermission As WinForms.Security.PermissionType
        Dim anotherEntityPermission As WinForms.Security.PermissionType

        ' While modal, menus, other windows and filters become read-only, and Filter, Clear and
        ' Export are hidden so no new query or export can start over unsaved edits.
        If isModal Then
          modalPermission = WinForms.Security.PermissionType.Readonly
          anotherEntityPermission = WinForms.Security.PermissionType.Hidden
        Else
          modalPermission = WinForms.Security.PermissionType.Enabled
          anotherEntityPermission = WinForms.Security.PermissionType.Enabled
        End If

        WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermission)
        WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermission
        WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermission

        ' "Grid" is passed as the tab to exclude, so the Grid tab keeps its own permission.
        SetScreenTabModalPermissionType("Grid", modalPermission)

        .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermission
        .StockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = modalPermission
        .LastStocktakeDateFromFilterDatePicker.ControlPermissions.ModalPermissionType = modalPermission
        .LastStocktakeDateToFilterDatePicker.ControlPermissions.ModalPermissionType = modalPermission
        .IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = modalPermission
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = anotherEntityPermission
        .FilterPanelClearButton.ControlPermissions.ModalPermissionType = anotherEntityPermission
        .ExportToExcelButton.ControlPermissions.ModalPermissionType = anotherEntityPermission
      End If

      ' Save appears only when the screen is dirty and valid, and Cancel whenever it is dirty. For
      ' example, an edited row with an empty StockLocationName hides Save but leaves Cancel shown.
      If isModal AndAlso isValid Then
        .GridSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
      Else
        .GridSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
      End If
      If isModal Then .GridCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled Else .GridCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden

      .Grid.ApplyPermissionType()
    End With
  End Sub


  Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As WinForms.Security.PermissionType)
    With _cfg.Fields
      ' Every tab except the excluded one gets the permission; here that is only GridTab.
      If Not excludeScreenTab = "Grid" Then .GridTab.ControlPermissions.ModalPermissionType = permissionType
    End With
  End Sub

#Region "Validation"
  Public Function Grid_IsValid() As Boolean
    With _cfg.Fields
      ' A hidden grid, or one with no data, counts as valid so it never blocks Save.
      If .Grid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Hidden OrElse .Grid.Data Is Nothing Then
        Return True
      Else
        ' Reads the COLUMN_ISVALID flags stored by Grid_GridChanged instead of revalidating each
        ' row.
        Dim hasInvalidRow = .Grid.Data.AsEnumerable().Any(Function(row) Not CBool(row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)))
        If Not hasInvalidRow AndAlso .Grid.IsDirty Then
          ' When every flag passes but the grid is dirty, the current row is also checked directly
          ' through Grid_RowIsValid.
          Return Grid_RowIsValid(.Grid.CurrentRow(True))
        Else
          Return Not hasInvalidRow
        End If
      End If
    End With
  End Function


  Public Function Grid_RowIsValid(ByVal row As WinForms.Controls.Grids.GridRow) As Boolean
    With _cfg.Fields

      ' A missing row counts as invalid.
      If row Is Nothing Then Return False
      ' A row marked for deletion is valid whatever its content, so an empty name on a row being
      ' deleted does not block Save.
      If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then Return True

      ' StockLocationName is the only required value for a row that is kept.
      If row.ValidationValue(Fields.Grid_Columns.StockLocationName) Is Nothing Then Return False

      Return True
    End With
  End Function

#Region "State"

  Protected Function GetState() As State
    With _cfg.Fields
      ' OrElse short-circuits, so Data is never read from a Nothing cache item.
      Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields

        _currentState = GetState()

        ' Permissions are reset before being reapplied, so a previously hidden Export button comes
        ' back once data exists.
        .GridTab.ControlPermissions.ResetState()
        .ExportToExcelButton.ControlPermissions.ResetState()

        ' With no grid data there is nothing to export, so the button is hidden.
        If CurrentState.HasNoGridData Then .ExportToExcelButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
        .ExportToExcelButton.ControlPermissions.ApplyPermissionType()

        .GridTab.ControlPermissions.ApplyPermissionType()

      End With
    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

#End Region


  Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim countValid = True
    Dim processSucceeded = True

    With _cfg.Fields
      ' The permission check also stops the Alt+S path from saving while Save is hidden.
      If .GridSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then

        If countValid Then
          ' Grid_Save's result decides below between a full refresh and a grid-only rebind.
          If processSucceeded Then processSucceeded = _cfg.DataBinder.Grid_Save()

          Dim partialSuccess As Boolean = .Grid.IsPartialSuccess
          If .Grid.HasError Then
            ' For example, with ErrorCount 3 the text reads "3 record(s) could not be saved…".
            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
          Else
            .Grid.SaveErrorMessage = Nothing
          End If
        End If

        If countValid And processSucceeded Then
          ' On success the whole screen refreshes.
          _cfg.Refresh()
        ElseIf countValid Then
          ' On failure only the grid is rebound, not the whole screen, and the error count message
          ' is shown.
          _cfg.DataBinder.Refresh_Grid()
          If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
        End If

      End If

    End With
  End Sub

  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      ' Discards unsaved edits by refreshing the whole configuration, without asking the user to
      ' confirm.
      _cfg.Refresh()
    End With
  End Sub

  Friend Sub Grid_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Validity is checked for the whole grid, so the current new row is removed even when the
      ' invalid row is a different one. Existing rows stay even if invalid.
      If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing Then
        If .Grid.CurrentRow(False).IsNewRow Then
          .Grid.DeleteCurrentRow()
        End If
      End If
    End With
  End Sub

#End Region
#End Region
End Class
End Namespace
