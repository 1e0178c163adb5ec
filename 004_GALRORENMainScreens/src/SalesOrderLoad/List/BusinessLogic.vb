' Drives the sales-order-load list screen: it handles the filter panel, the results grid, the
' Excel export and the keyboard shortcuts, all through the screen's Configuration, which holds the
' fields, the data binder and the abort state. Any change to a filter drops the cached grid data,
' resets the filter-applied flag, hides the content panel and calls RefreshState. Because the
' cache is gone, the export button stays disabled until the grid is reloaded through
' FilterButton_Click or ClearFilterButton_Click and Configuration.Refresh. Entering a Load No
' turns on a "super filter": the other filters are saved, cleared and locked, and clearing Load No
' puts them back. Most event handlers send failures to SetAbortAndClose and then to
' ScreenCriticalError.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.SalesOrderLoad
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.SalesOrder.Selector
Imports GALROREN.Main.Screens.SalesOrderLoad.Details

Namespace SalesOrderLoad.List

''' <summary>
''' Event sink for one list screen instance, which owns the super-filter snapshot and the last
''' computed State.
''' </summary>
Public Class BusinessLogic

  ''' <summary>
  ''' The State from the most recent RefreshState call, exposed so other parts of the screen can
  ''' read it without recomputing it.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  ''' <summary>
  ''' Shared screen configuration; every handler reaches fields, data binder, spawn parameters and
  ''' abort flags through this one reference.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Private _currentState As State
  ''' <summary>
  ''' True while a Load No value is present and the other filters are saved and locked; it keeps
  ''' repeated Load No edits from saving the snapshot again.
  ''' </summary>
  Private _isLoadNoSuperFilterActive As Boolean
  ''' <summary>
  ''' Saved filter values: LoadNoFilterTextBox_TextChanged fills them when a Load No is first typed,
  ''' restores them when Load No is cleared, and ResetSuperFilterValues wipes them.
  ''' </summary>
  Private _FilterSalesOrderLoadStatusIDLockValue As Integer?
  Private _LoadTypeIDLockValue As Integer?
  Private _HaulierTypeIDLockValue As Integer?
  Private _HaulierIDLockValue As Integer?
  Private _FilterConsignmentClientIDLockValue As Integer?
  Private _FilterSalesOrderIDLockValue As Integer?
  Private _ScheduledDeliveryDateFromLockValue As Date?
  Private _ScheduledDeliveryDateToLockValue As Date?

  ''' <summary>
  ''' Keeps the configuration so that each handler below can work on the same screen instance.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Opens the details screen with empty spawn parameters, so no SalesOrderLoadID is passed, unlike
  ''' the edit path in Grid_ButtonClick.
  ''' </summary>
  Public Sub ADDSALESORDERLOADBUTTON_Click(sender As Object, e As EventArgs)
    Dim cmpFIELDS = _cfg.Fields
    Dim spw As New Screens.SalesOrderLoad.Details.SpawnParameters()
    App.MainForm.OpenScreen(GetType(Screens.SalesOrderLoad.Details.Configuration), spw)
  End Sub

  ''' <summary>
  ''' Builds the Excel report straight from the filter controls as they are now, which may differ
  ''' from the filters the grid was last loaded with.
  ''' </summary>
  Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
    Dim cmpFIELDS = _cfg.Fields
    Try
      Dim rpt As IReport = New Excel.Report(cmpFIELDS.LoadNoFilterTextBox.Value, cmpFIELDS.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValue, cmpFIELDS.LoadTypeIDFilterComboBox.SelectedValue, cmpFIELDS.HaulierTypeIDFilterComboBox.SelectedValue, cmpFIELDS.HaulierIDFilterComboBox.SelectedValue, cmpFIELDS.FilterConsignmentClientIDFilterComboBox.SelectedValue, cmpFIELDS.FilterSalesOrderID, cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value, cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value)
      Dim rptUtil As New ReportHelper(rpt)
      ' OpenAsExcel reports failure through its return value rather than by throwing, so its
      ' ErrorMessage is shown here separately from the catch blocks.
      If Not rptUtil.OpenAsExcel() Then Helpers.MessageBoxHelper.ShowOK(rptUtil.ErrorMessage)
    Catch ex As Common.Structures.CacheItemException
      MainForm.LogCustomMethodException(ex)
      Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex)
      MessageBoxHelper.ShowOK(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Maps filter-panel shortcuts onto the same actions as the buttons. Errors abort the screen
  ''' through the shared Finally check.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      Dim cmpFIELDS = _cfg
      ' F11 and Alt+C are consumed here without any action.
      If e.KeyCode = Keys.F11 Then
        Exit Sub
      ElseIf e.Alt And e.KeyCode = Keys.C Then
        Exit Sub
      ElseIf e.KeyCode = Keys.F4 Then
        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
          _cfg.Fields.FilterPanelExpandButton.Highlight()
        Else
          _cfg.Fields.FilterPanelCollapseButton.Highlight()
        End If
        Exit Sub
      ElseIf e.Alt And e.KeyCode = Keys.F Then
        If cmpFIELDS.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
          cmpFIELDS.Fields.FilterPanelFilterButton.Select()
          cmpFIELDS.BusinessLogic.FilterButton_Click(Nothing, Nothing)
        End If
        Exit Sub
      ElseIf e.Alt And e.KeyCode = Keys.L Then
        If cmpFIELDS.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
          cmpFIELDS.Fields.FilterPanelClearButton.Select()
          cmpFIELDS.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
        End If
        Exit Sub
      End If
    Catch ex As Common.Structures.ScreenDataException
      ' The exception's ParameterText and UserErrorMessage are read through its CacheItemException
      ' view and passed on for the abort report.
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Runs on every path, including success, so an abort flag set earlier by another handler
      ' also leads to the critical-error close here.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Called when the grid tab needs data: the grid is initialised on first use, then reloaded only
  ''' if the screen is not yet initialised, the grid is dirty, or Grid_DATA is invalid.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      ' Marks the grid's dependency as satisfied once data has been bound, which lets the other
      ' permission layers decide whether it is usable.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
  End Sub

  ''' <summary>
  ''' Dispatches grid button clicks by name; only the edit button is handled, and any other name
  ''' falls through with no effect.
  ''' </summary>
  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
    Dim cmpFIELDS = _cfg.Fields
    Select Case buttonName
      Case "GRID_EDITSALESORDERLOADBUTTON"
        ' Rows without a SalesOrderLoadID are ignored rather than opening an empty details screen.
        If row.Value(Fields.Grid_Columns.SalesOrderLoadID) IsNot Nothing Then
          Dim SALESORDERLOADSPW As New Screens.SalesOrderLoad.Details.SpawnParameters()
          SALESORDERLOADSPW.SalesOrderLoadID = row.Value(Fields.Grid_Columns.SalesOrderLoadID)
          App.MainForm.OpenScreen(GetType(Screens.SalesOrderLoad.Details.Configuration), SALESORDERLOADSPW)
        End If
    End Select
  End Sub

  ''' <summary>
  ''' A double-click acts as the edit button when that button is Enabled, or when it is View-only
  ''' and is neither a data action nor modal-restricted; in every other case nothing happens.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
    Dim cmpFIELDS = _cfg.Fields
    If Fields.Grid_Columns.EditSalesOrderLoadButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Grid_Columns.EditSalesOrderLoadButton.ControlPermissions.CurrentPermissionType = PermissionType.View AndAlso Not Fields.Grid_Columns.EditSalesOrderLoadButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditSalesOrderLoadButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_EDITSALESORDERLOADBUTTON", row)
  End Sub

  ''' <summary>
  ''' Validates the date range before applying filters. For example, From 10/05 and To 01/05 adds
  ''' the message, the message box is shown, and the grid is not refreshed.
  ''' </summary>
  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim cmpFIELDS = _cfg.Fields
    Dim validationMessages As New List(Of String)
    If cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value > cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value Then validationMessages.Add("'Scheduled Delivery Date From' cannot be after 'Scheduled Delivery Date To'")
    If validationMessages.Count > 0 Then
      Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages))
    Else
      ' The cache is dropped and IsFilterButtonClicked is set before Refresh, so the refresh
      ' fetches fresh data under the current filters.
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End If
  End Sub

  ''' <summary>
  ''' Resets every filter and the spawn parameters, then refreshes with IsFilterButtonClicked False.
  ''' </summary>
  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim cmpFIELDS = _cfg.Fields
    Grid_DATA.CacheItem = Nothing
    _cfg.SpawnParameters = New SpawnParameters()
    ' Runs before the Load No box is cleared, so if its TextChanged handler fires it restores the
    ' already emptied lock values, not an older snapshot.
    ResetSuperFilterValues()
    cmpFIELDS.LoadNoFilterTextBox.Value = Nothing
    ' The status combo is set to -1 here, not Nothing like the other combos.
    cmpFIELDS.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValue = -1
    cmpFIELDS.LoadTypeIDFilterComboBox.SelectedValue = Nothing
    cmpFIELDS.HaulierTypeIDFilterComboBox.SelectedValue = Nothing
    cmpFIELDS.HaulierIDFilterComboBox.SelectedValue = Nothing
    cmpFIELDS.FilterConsignmentClientIDFilterComboBox.SelectedValue = Nothing
    cmpFIELDS.FilterSalesOrderID = Nothing
    ' Both the stored ID and the selector's display text are cleared, because the selector shows a
    ' name while FilterSalesOrderID holds the key.
    cmpFIELDS.FilterSalesOrderIDFilterSelector.Value = Nothing
    cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value = Nothing
    cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value = Nothing
    _cfg.IsFilterButtonClicked = False
    _cfg.Refresh()
  End Sub

  ''' <summary>
  ''' After collapsing, focus moves on from the first control of the content panel, so it does not
  ''' stay on a hidden filter.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
  End Sub

  ''' <summary>
  ''' Expanding puts focus on the first filter so the user can type straight away.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' The sales-order picker is limited to the consignment client chosen now, which is why a client
  ''' change clears the selected sales order.
  ''' </summary>
  Public Sub FilterSalesOrderIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim cmpFIELDS = _cfg.Fields
    Dim dlgRes As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), New Screens.SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.FilterConsignmentClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})
    ' Any result except Cancel is taken as a selection; the dialog's fields supply both the ID and
    ' the display name.
    If Not dlgRes.Result = Windows.Forms.DialogResult.Cancel Then
      cmpFIELDS.FilterSalesOrderID = DirectCast(dlgRes.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderID
      cmpFIELDS.FilterSalesOrderIDFilterSelector.Value = DirectCast(dlgRes.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderFullName
    End If
  End Sub

  ''' <summary>
  ''' Keeps the Load No super filter. While a Load No is present, the other filters are emptied and
  ''' locked so the search runs on Load No alone. Example: status 3 and client 12 are set and the
  ''' user types "5", so 3 and 12 are saved and both combos become Nothing and View-only. Typing
  ''' "57" then skips the snapshot because the flag is already True. Clearing the box puts back 3
  ''' and 12 and unlocks the controls.
  ''' </summary>
  Public Sub LoadNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      ' The Filter button's modal permission follows the data binder's overall filter validity
      ' after every change.
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      ' An empty Load No restores the saved values even if the super filter was never active;
      ' after a reset those saved values are Nothing.
      If cmpFIELDS.LoadNoFilterTextBox.Value Is Nothing Then
        _isLoadNoSuperFilterActive = False
        cmpFIELDS.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValue = _FilterSalesOrderLoadStatusIDLockValue
        cmpFIELDS.LoadTypeIDFilterComboBox.SelectedValue = _LoadTypeIDLockValue
        cmpFIELDS.HaulierTypeIDFilterComboBox.SelectedValue = _HaulierTypeIDLockValue
        cmpFIELDS.HaulierIDFilterComboBox.SelectedValue = _HaulierIDLockValue
        cmpFIELDS.FilterConsignmentClientIDFilterComboBox.SelectedValue = _FilterConsignmentClientIDLockValue
        cmpFIELDS.FilterSalesOrderID = _FilterSalesOrderIDLockValue
        cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value = _ScheduledDeliveryDateFromLockValue
        cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value = _ScheduledDeliveryDateToLockValue
        cmpFIELDS.FilterSalesOrderLoadStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        cmpFIELDS.LoadTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        cmpFIELDS.HaulierTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        cmpFIELDS.HaulierIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        cmpFIELDS.FilterConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        cmpFIELDS.FilterSalesOrderIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        cmpFIELDS.FilterSalesOrderIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
      ElseIf Not _isLoadNoSuperFilterActive Then
        _isLoadNoSuperFilterActive = True
        _FilterSalesOrderLoadStatusIDLockValue = cmpFIELDS.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValue
        _LoadTypeIDLockValue = cmpFIELDS.LoadTypeIDFilterComboBox.SelectedValue
        _HaulierTypeIDLockValue = cmpFIELDS.HaulierTypeIDFilterComboBox.SelectedValue
        _HaulierIDLockValue = cmpFIELDS.HaulierIDFilterComboBox.SelectedValue
        _FilterConsignmentClientIDLockValue = cmpFIELDS.FilterConsignmentClientIDFilterComboBox.SelectedValue
        _FilterSalesOrderIDLockValue = cmpFIELDS.FilterSalesOrderID
        _ScheduledDeliveryDateFromLockValue = cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value
        _ScheduledDeliveryDateToLockValue = cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value
        cmpFIELDS.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValue = Nothing
        cmpFIELDS.LoadTypeIDFilterComboBox.SelectedValue = Nothing
        cmpFIELDS.HaulierTypeIDFilterComboBox.SelectedValue = Nothing
        cmpFIELDS.HaulierIDFilterComboBox.SelectedValue = Nothing
        cmpFIELDS.FilterConsignmentClientIDFilterComboBox.SelectedValue = Nothing
        cmpFIELDS.FilterSalesOrderID = Nothing
        cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value = Nothing
        cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value = Nothing
        cmpFIELDS.FilterSalesOrderLoadStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.View
        cmpFIELDS.LoadTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.View
        cmpFIELDS.HaulierTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.View
        cmpFIELDS.HaulierIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.View
        cmpFIELDS.FilterConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.View
        cmpFIELDS.FilterSalesOrderIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.View
        ' The selector button is Disabled rather than View, since it opens a dialog and has no
        ' read-only form.
        cmpFIELDS.FilterSalesOrderIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disabled
        cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.View
        cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.View
      End If
      ' The selector's display text is rebuilt from FilterSalesOrderID, which was just restored or
      ' cleared above.
      _cfg.DataBinder.FilterSalesOrderIDFilterSelector_SetDisplayValue()
      ' Shared filter-change tail: drop cached grid data, and once the screen is initialised mark
      ' filters as not applied and hide the content panel, so stale results never show against
      ' edited filters. RefreshState then disables export because the cache is empty.
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Status filter change, using only the shared validity check and filter-change tail.
  ''' </summary>
  Public Sub FilterSalesOrderLoadStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Load type filter change, using only the shared validity check and filter-change tail.
  ''' </summary>
  Public Sub LoadTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' A haulier type change makes the haulier list depend on it: the haulier choice is cleared and
  ''' the list is reloaded for the new type before the shared tail runs.
  ''' </summary>
  Public Sub HaulierTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      cmpFIELDS.HaulierIDFilterComboBox.SelectedValue = Nothing
      ' A failed fetch is raised as ScreenDataException, which the catch below turns into an abort
      ' of the screen.
      FILTER_PANEL_DATA.HaulierID_CACHEITEM = APSV.DataLayer.Haulier.Get(cmpFIELDS.HaulierTypeIDFilterComboBox.SelectedValue, False)
      If Not FILTER_PANEL_DATA.HaulierID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.HaulierID_CACHEITEM, False, False)
      ' Events are suppressed while the combo is repopulated and switched back on directly after
      ' Initialize.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
      cmpFIELDS.HaulierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HaulierID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Haulier.Fields.HAULIERID, GALROREN.Common.DAL.Silos.Haulier.Fields.HAULIERNAME)
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
      ' Marks the haulier combo's dependency as satisfied now that its list matches the chosen
      ' haulier type.
      cmpFIELDS.HaulierIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Haulier filter change, using only the shared validity check and filter-change tail.
  ''' </summary>
  Public Sub HaulierIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' A client change invalidates any chosen sales order, because the picker is limited by client,
  ''' so both the ID and its display text are cleared.
  ''' </summary>
  Public Sub FilterConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      cmpFIELDS.FilterSalesOrderID = Nothing
      cmpFIELDS.FilterSalesOrderIDFilterSelector.Value = Nothing
      ' The picker button's dependency is marked as satisfied because a client context now exists
      ' for the dialog.
      cmpFIELDS.FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Runs when the sales order selector text changes, including when the code itself sets or clears
  ''' it, and uses the shared tail.
  ''' </summary>
  Public Sub FilterSalesOrderIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Date From change, using the shared tail; the From and To order is checked only in
  ''' FilterButton_Click.
  ''' </summary>
  Public Sub ScheduledDeliveryDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Date To change, the same as the From handler.
  ''' </summary>
  Public Sub ScheduledDeliveryDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Dim cmpFIELDS = _cfg.Fields
      If _cfg.DataBinder.Filters_IsValid Then
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        cmpFIELDS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      Grid_DATA.CacheItem = Nothing
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      RefreshState()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Range check when Load No loses focus: a value outside MinValue to MaxValue is reported and
  ''' cleared. The format prints the limit as a whole number without group separators, so a MinValue
  ''' of 1 reads "cannot be less than 1".
  ''' </summary>
  Public Sub LoadNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)
    Dim cmpFIELDS = _cfg.Fields
    If cmpFIELDS.LoadNoFilterTextBox.Value IsNot Nothing AndAlso cmpFIELDS.LoadNoFilterTextBox.Value < cmpFIELDS.LoadNoFilterTextBox.MinValue Then
      Helpers.MessageBoxHelper.ShowOK(String.Format("'Load No' cannot be less than {0:################0}", cmpFIELDS.LoadNoFilterTextBox.MinValue))
      ' Clearing the value, rather than clamping it, leaves no filter in place instead of a
      ' changed one.
      cmpFIELDS.LoadNoFilterTextBox.Value = Nothing
    End If
    If cmpFIELDS.LoadNoFilterTextBox.Value IsNot Nothing AndAlso cmpFIELDS.LoadNoFilterTextBox.Value > cmpFIELDS.LoadNoFilterTextBox.MaxValue Then
      Helpers.MessageBoxHelper.ShowOK(String.Format("'Load No' cannot be greater than {0:################0}", cmpFIELDS.LoadNoFilterTextBox.MaxValue))
      cmpFIELDS.LoadNoFilterTextBox.Value = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Same bounds check for Date From, with limits shown as dd/MM/yyyy; an out-of-range date is
  ''' cleared.
  ''' </summary>
  Public Sub ScheduledDeliveryDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    Dim cmpFIELDS = _cfg.Fields
    If cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value IsNot Nothing AndAlso cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value < cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.MinValue Then
      Helpers.MessageBoxHelper.ShowOK(String.Format("'Scheduled Delivery Date From' cannot be before {0:dd/MM/yyyy}", cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.MinValue))
      cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value = Nothing
    End If
    If cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value IsNot Nothing AndAlso cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value > cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.MaxValue Then
      Helpers.MessageBoxHelper.ShowOK(String.Format("'Scheduled Delivery Date From' cannot be after {0:dd/MM/yyyy}", cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.MaxValue))
      cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.Value = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Same bounds check for Date To.
  ''' </summary>
  Public Sub ScheduledDeliveryDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    Dim cmpFIELDS = _cfg.Fields
    If cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value IsNot Nothing AndAlso cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value < cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.MinValue Then
      Helpers.MessageBoxHelper.ShowOK(String.Format("'Scheduled Delivery Date To' cannot be before {0:dd/MM/yyyy}", cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.MinValue))
      cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value = Nothing
    End If
    If cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value IsNot Nothing AndAlso cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value > cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.MaxValue Then
      Helpers.MessageBoxHelper.ShowOK(String.Format("'Scheduled Delivery Date To' cannot be after {0:dd/MM/yyyy}", cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.MaxValue))
      cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.Value = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Ends any super filter without restoring values: all saved values go back to Nothing and every
  ''' locked control returns to Enabled for the super-filter layer.
  ''' </summary>
  Friend Sub ResetSuperFilterValues()
    Dim cmpFIELDS = _cfg.Fields
    _isLoadNoSuperFilterActive = False
    _FilterSalesOrderLoadStatusIDLockValue = Nothing
    _LoadTypeIDLockValue = Nothing
    _HaulierTypeIDLockValue = Nothing
    _HaulierIDLockValue = Nothing
    _FilterConsignmentClientIDLockValue = Nothing
    _FilterSalesOrderIDLockValue = Nothing
    _ScheduledDeliveryDateFromLockValue = Nothing
    _ScheduledDeliveryDateToLockValue = Nothing
    cmpFIELDS.FilterSalesOrderLoadStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
    cmpFIELDS.LoadTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
    cmpFIELDS.HaulierTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
    cmpFIELDS.HaulierIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
    cmpFIELDS.FilterConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
    cmpFIELDS.FilterSalesOrderIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
    cmpFIELDS.FilterSalesOrderIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
    cmpFIELDS.ScheduledDeliveryDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
    cmpFIELDS.ScheduledDeliveryDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
  End Sub

  ''' <summary>
  ''' The grid has no data when nothing is cached or the cached data is empty; because filter
  ''' changes set the cache to Nothing, any change produces a no-data state.
  ''' </summary>
  Protected Function GetState() As State
    Dim cmpFIELDS = _cfg.Fields
    Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
  End Function

  ''' <summary>
  ''' Recomputes the screen state and reapplies permissions: each control's state layer is reset,
  ''' the export button is disabled when there is no grid data, and then the combined permissions
  ''' are applied.
  ''' </summary>
  Public Sub RefreshState()
    Try
      Dim cmpFIELDS = _cfg.Fields
      _currentState = GetState()
      ' Resetting before setting StatePermissionType means the disable from an earlier no-data
      ' state does not remain once data exists.
      cmpFIELDS.GridTab.ControlPermissions.ResetState()
      cmpFIELDS.ExportReportButton.ControlPermissions.ResetState()
      If _currentState.HasNoGridData Then
        cmpFIELDS.ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      ' Apply comes after every layer is set, so the combined permission is worked out once from
      ' the final values.
      cmpFIELDS.ExportReportButton.ControlPermissions.ApplyPermissionType()
      cmpFIELDS.GridTab.ControlPermissions.ApplyPermissionType()
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, CType(ex, Common.Structures.CacheItemException).ParameterText, CType(ex, Common.Structures.CacheItemException).UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

End Class

End Namespace
