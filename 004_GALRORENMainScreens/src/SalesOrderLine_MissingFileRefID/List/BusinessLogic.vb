' Handles the user events of a list screen of sales order lines: keyboard shortcuts, the filter
' panel, grid loading, and a button that opens a check-in photo editor dialog. All state is shared
' through the injected Configuration and the module-level Grid_DATA and FILTER_PANEL_DATA holders.
' When a filter input changes, its handler re-checks whether the Filter button may be enabled and
' drops the cached grid rows. Once the screen is initialised, that handler also hides the content
' panel until the user filters again. FilterButton_Click validates the date range before calling
' Refresh, and ClearFilterButton_Click resets every filter to its default. The value-change
' handlers and KeyDown route failures to SetAbortAndClose and raise a critical screen error when
' the abort flag ends up set.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures

Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grid
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base

Namespace SalesOrderLine_MissingFileRefID.List
''' <summary>
''' Holds no state of its own beyond the Configuration reference. Its handlers read and change the
''' screen fields, flags and data caches reachable from that object or from Grid_DATA.
''' </summary>
Public Class BusinessLogic
  ''' <summary>
  ''' Owning screen configuration, passed in once by the constructor. It gives access to the fields,
  ''' the data binder, the flags and the refresh and visibility operations the handlers use.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' The configuration must be non-null, because every handler dereferences _cfg without checking.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Refresh runs after OpenDialog returns, so rows added through the check-in photo editor can
  ''' appear in the list. The dialog receives fresh default spawn parameters, not values taken from
  ''' the current filters or selection.
  ''' </summary>
  Public Sub ADDSALESORDERLINE_CHECKINPHOTOBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_CheckInPhoto.Editor.Configuration), New Screens.SalesOrderLine_CheckInPhoto.Editor.SpawnParameters())
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' The first Try block handles the screen's own shortcuts. Exit Sub inside it leaves the whole
  ''' method, so the custom KeyDown hook below runs only for keys not handled here. The Finally
  ''' still runs on those exits. Example: pressing F4 highlights a filter-panel button and returns
  ''' without calling CustomMethods.KeyDown.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg

        ' F11 and Alt+C are swallowed here: the method returns without any screen action and
        ' without reaching the custom hook.
        If e.KeyCode = Keys.F11 Then
          Exit Sub
        End If

        If (e.Alt AndAlso e.KeyCode = Keys.C) Then
          Exit Sub
        End If

        If e.KeyCode = Keys.F4 Then
          ' A zero-width expanded filter column is taken to mean the panel is collapsed. In that
          ' case the Expand button is highlighted, and otherwise the Collapse button.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            .Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub
        End If

        If (e.Alt AndAlso e.KeyCode = Keys.F) Then
          ' The shortcut follows the button's current permission, so Alt+F does nothing while
          ' filters are invalid. The handler is called directly with Nothing arguments, which
          ' works because FilterButton_Click never reads sender or e.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

        If (e.Alt AndAlso e.KeyCode = Keys.L) Then
          ' Same permission gate as Alt+F, applied to the Clear button. ClearFilterButton_Click
          ' also ignores its arguments.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Runs on every exit from the Try block, including the Exit Sub paths. It escalates only
      ' when a catch above has set the abort flag.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

    ' Custom hook failures are logged only. They do not set the abort flag or close the screen.
    Try
      _cfg.CustomMethods.KeyDown(e)
    Catch ex As Exception
      'implement own exception handling in custom method, or raise new exception for base exception handling
      MainForm.LogCustomMethodException(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Lazily initialises the grid once, then reloads its rows in three cases: the screen is not yet
  ''' initialised, the grid is dirty, or the cached data is not valid. After a reload, the grid's
  ''' dependency permission is enabled, so the grid stays disabled until data has been bound at
  ''' least once.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' loads the grid
    If _cfg.Fields.Grid.IsInitialised = False Then _cfg.Fields.Grid.Initialise()

    If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
  End Sub

  ''' <summary>
  ''' Validates before any state changes. If validation fails, the cache, the IsFilterButtonClicked
  ''' flag and the grid are left untouched.
  ''' </summary>
  Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      Dim validationErrors As New List(Of String)
      Dim startDate = .CheckedInDateFromFilterDatePicker.Value
      Dim endDate = .CheckedInDateToFilterDatePicker.Value

      '#Validation - Check that start date does not come after end date
      If (startDate IsNot Nothing AndAlso endDate IsNot Nothing AndAlso startDate > endDate) Then validationErrors.Add("'Checked In Date From' cannot be after 'Checked In Date To'")

      ' All collected messages are shown in one OK box, one per line, and the method returns
      ' without refreshing.
      If validationErrors.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrors), False)
        Exit Sub
      End If
      ' Clearing CacheItem forces Refresh to reload rather than reuse cached rows.
      ' IsFilterButtonClicked is set before Refresh so the reload counts as a user-requested
      ' filter, also on the first click, when there are no cached rows yet.
      If Grid_DATA.IsValid Then
        ' reload the grid - basically everything on this screen
        Grid_DATA.CacheItem = Nothing
      End If
      _cfg.IsFilterButtonClicked = True

      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Restores every filter to its default and reloads the grid with IsFilterButtonClicked False, so
  ''' the reload does not count as a user-requested filter.
  ''' </summary>
  Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      ' Cleared first so the Refresh at the end reloads instead of reusing cached rows.
      Grid_DATA.CacheItem = Nothing
      ' Replaces the spawn parameters with fresh defaults, dropping any values the screen was
      ' opened with.
      _cfg.SpawnParameters = New SpawnParameters
      .LocationIDFilterComboBox.SelectedValue = Nothing
      .StockCageStockLocationNameFilterTextBox.Value = Nothing
      .StockLayerStockLocationNameFilterTextBox.Value = Nothing
      ' The default range covers the previous day up to the system date. Example: SysDate 15/06
      ' gives From 14/06 and To 15/06. If SysDate is Nothing, the null-conditional leaves From as
      ' Nothing, and To is set to Nothing as well.
      .CheckedInDateFromFilterDatePicker.Value = Helpers.APSV.SysDate?.AddDays(-1)
      .CheckedInDateToFilterDatePicker.Value = Helpers.APSV.SysDate
      .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
      .AssetStatusIDFilterComboBox.SelectedValue = Nothing
      .OwnerClientIDFilterComboBox.SelectedValue = Nothing
      .AssetTypeIDFilterComboBox.SelectedValue = Nothing
      .AssetModelIDFilterComboBox.SelectedValue = Nothing
      .ManufacturerIDFilterComboBox.SelectedValue = Nothing
      .AssetSerialNoFilterTextBox.Value = Nothing

      _cfg.IsFilterButtonClicked = False

      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Collapses the filter panel, then moves focus forward from the first child of the content
  ''' panel. This needs that panel to contain at least one control.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True) 'Setting focus to the content panel
  End Sub

  ''' <summary>
  ''' Expands the filter panel and then puts focus on the first filter, so typing can continue in
  ''' the filters.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Template for the filter-change handlers. It re-evaluates the Filter button, invalidates the
  ''' cached rows and, once initialised, hides the content panel until Filter is pressed again. This
  ''' one also publishes the chosen location to FilterAutoPopulateHelper.
  ''' </summary>
  Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        ' Filters_IsValid on the data binder decides the Filter button's modal permission. This
        ' covers both the button and the Alt+F shortcut, which checks the same permission.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Publishes the selected location to FilterAutoPopulateHelper as shared state. A cleared
        ' combo passes Nothing.
        Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
        Grid_DATA.CacheItem = Nothing
        ' Before initialisation, the flag and the content panel are left alone, so filter values
        ' set while the screen is being loaded do not hide it.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler, triggered by edits to the stock cage name filter.
  ''' </summary>
  Public Sub StockCageStockLocationNameFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler, triggered by edits to the stock layer name filter.
  ''' </summary>
  Public Sub StockLayerStockLocationNameFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler. Range validation between the two dates happens only in
  ''' FilterButton_Click, and the picker bounds are checked in the Leave handler.
  ''' </summary>
  Public Sub CheckedInDateFromFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the From date handler, for the upper end of the checked-in range.
  ''' </summary>
  Public Sub CheckedInDateToFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler, for the consignment client filter.
  ''' </summary>
  Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler, for the asset status filter.
  ''' </summary>
  Public Sub AssetStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler, for the owner client filter.
  ''' </summary>
  Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Adds a cascade to the usual filter-change pattern: the asset model list is reloaded for the
  ''' chosen asset type. With no type selected, the model combo is emptied and disabled.
  ''' </summary>
  Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Cleared before reloading, so a model chosen under the previous type is not kept.
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          'if there is no item selected then assetmodel options will not be displayed on the combobox
          FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
          ' A failed load throws a ScreenDataException built from the result. The catch below
          ' turns it into an abort and close.
          If FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
          'populate the combo box
          WFSV.IsSuppressEvents = True
          ' The model combo is filled with the loaded rows, passing the ASSETMODELID and
          ' ASSETMODELNAME columns.
          .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
          WFSV.IsSuppressEvents = False
          ' The model combo is enabled only once a type has been chosen and its models loaded.
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        Else
          .AssetModelIDFilterComboBox.Clear()
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler, for the asset model filter populated by the asset type
  ''' cascade.
  ''' </summary>
  Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler, for the manufacturer filter.
  ''' </summary>
  Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the location handler, for the serial number text filter.
  ''' </summary>
  Public Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Checks the picker value against its own MinValue and MaxValue when focus leaves. An
  ''' out-of-range value triggers a message and is cleared. Example: with MinValue 01/01/2020,
  ''' entering 31/12/2019 shows the message and empties the field.
  ''' </summary>
  Public Sub CheckedInDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If (.CheckedInDateFromFilterDatePicker.Value IsNot Nothing AndAlso .CheckedInDateFromFilterDatePicker.Value < .CheckedInDateFromFilterDatePicker.MinValue) Then
        MessageBoxHelper.ShowOK($"'Checked In Date From' cannot be before {.CheckedInDateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
        .CheckedInDateFromFilterDatePicker.Value = Nothing
      End If
      ' Runs after the lower-bound check. A value cleared there is Nothing here, so at most one
      ' message appears.
      If (.CheckedInDateFromFilterDatePicker.Value IsNot Nothing AndAlso .CheckedInDateFromFilterDatePicker.Value > .CheckedInDateFromFilterDatePicker.MaxValue) Then
        MessageBoxHelper.ShowOK($"'Checked In Date From' cannot be after {.CheckedInDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
        .CheckedInDateFromFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same bound checks as the From picker, applied to the To picker with its own MinValue and
  ''' MaxValue.
  ''' </summary>
  Public Sub CheckedInDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If (.CheckedInDateToFilterDatePicker.Value IsNot Nothing AndAlso .CheckedInDateToFilterDatePicker.Value < .CheckedInDateToFilterDatePicker.MinValue) Then
        MessageBoxHelper.ShowOK($"'Checked In Date To' cannot be before {.CheckedInDateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
        .CheckedInDateToFilterDatePicker.Value = Nothing
      End If
      ' Skipped when the lower-bound check above has already cleared the value.
      If (.CheckedInDateToFilterDatePicker.Value IsNot Nothing AndAlso .CheckedInDateToFilterDatePicker.Value > .CheckedInDateToFilterDatePicker.MaxValue) Then
        MessageBoxHelper.ShowOK($"'Checked In Date To' cannot be after {.CheckedInDateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
        .CheckedInDateToFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

End Class
End Namespace
