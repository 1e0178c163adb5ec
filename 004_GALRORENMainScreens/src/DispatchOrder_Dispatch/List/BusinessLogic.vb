' Handles the events of the dispatch order list screen: filter input, keyboard shortcuts, grid
' buttons and the Excel export, and it enables or disables controls based on whether grid data is
' cached. All state is shared through the Configuration held in _cfg and through
' Grid_DATA.CacheItem. Changing any filter clears the cache, hides the content panel and calls
' RefreshState, which disables export until data is loaded again. The Filter button checks the
' date range, then sets IsFilterButtonClicked and calls _cfg.Refresh. RefreshGrids_GridTab reloads
' through the DataBinder when the cache is invalid or the grid is dirty.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.DispatchOrder_DispatchOrder.Excel

Namespace DispatchOrder_Dispatch.List
  Public Class BusinessLogic
    ''' <summary>
    ''' Screen configuration passed in by the constructor. Every handler reaches the screen's
    ''' fields, data binder and flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Written only by RefreshState, and Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region


#Region "Base Class Overrides"

    ''' <summary>
    ''' Builds the report from whatever the four filter controls hold at the moment of the click. If
    ''' OpenAsExcel returns False, the report's own ErrorMessage is shown. Exceptions are logged and
    ''' shown but do not set the abort flag, so the screen stays open.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Try
          Dim report As New ReportHelper(
            New Report(
              .DispatchedDateFromFilterDatePicker.Value,
              .DispatchedDateToFilterDatePicker.Value,
              .ConsignmentClientIDFilterComboBox.SelectedValue,
              .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked))

          If Not report.OpenAsExcel Then
            MessageBoxHelper.ShowOK(report.ErrorMessage, False)
          End If
        Catch ex As Structures.CacheItemException
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
          Return
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
          Return
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Dispatches the screen's keyboard shortcuts
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          ' F11 and Alt+C get no handling here; the method simply returns.
          If e.KeyCode = System.Windows.Forms.Keys.F11 Then Return
          If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then Return
          If e.KeyCode = System.Windows.Forms.Keys.F4 Then
            ' A zero-width expanded-filter column means the panel is collapsed, so F4 highlights
            ' the Expand button; otherwise it highlights Collapse.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Return
          End If
          If e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
            ' Alt+F runs the filter only when the Filter button's current permission is Enabled,
            ' so the shortcut cannot bypass a button disabled because Filters_IsValid failed.
            ' Selecting the button first moves focus off the filter control being edited.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
              .Fields.FilterPanelFilterButton.Select()
              ' Called through the configuration's BusinessLogic reference with Nothing arguments;
              ' FilterButton_Click uses neither argument.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Return
          End If
          If e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Return
          End If

        End With
      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Finally runs on every exit, so the abort flag set by either catch branch reaches
        ' ScreenCriticalError.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
#End Region

#Region "Grid Tab"

    Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields
        ' The grid is initialised lazily, the first time the tab is refreshed.
        If Not .Grid.IsInitialised Then .Grid.Initialise()

      End With

      ' A reload happens if the screen is not initialised yet, the grid is marked dirty, or the
      ' cached grid data fails IsValid. Otherwise the existing cache is kept. After a reload, the
      ' grid's dependency permission is set to Enabled.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      End If
    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' All buttons on Grid should call this
    ''' </summary>
    ''' <param name="sender">Who is calling it</param>
    ''' <param name="buttonName">The name of the control that was clicked</param>
    ''' <param name="row">The row with the button</param>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, ByVal row As GridRow)
      With _cfg.Fields
        ' Only the edit button's name is handled; any other buttonName does nothing.
        Select Case buttonName
          Case "GRID_EDITDISPATCHORDERBUTTON"


            ' A row with no DispatchOrderID opens nothing. Otherwise the details screen is spawned
            ' with that ID as its parameter.
            If row.Value(Fields.Grid_Columns.DispatchOrderID) IsNot Nothing Then
              App.MainForm.OpenScreen(GetType(Screens.DispatchOrder.Details.Configuration), New Screens.DispatchOrder.Details.SpawnParameters With {
                .DispatchOrderID = row.Value(Fields.Grid_Columns.DispatchOrderID)}, False)
            End If

        End Select
      End With
    End Sub

    ''' <summary>
    ''' Open the edit screen if we have permission
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        ' A double-click counts as pressing the edit button only if that column's permission is
        ' Enabled, or is Modal while the button is neither a data action nor modal in its own
        ' permissions. The call goes through Grid_ButtonClick, so the same empty-ID check applies.
        If Fields.Grid_Columns.EditDispatchOrderButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse (Fields.Grid_Columns.EditDispatchOrderButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal AndAlso Not Fields.Grid_Columns.EditDispatchOrderButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditDispatchOrderButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_EDITDISPATCHORDERBUTTON", row)

      End With
    End Sub

#End Region

#Region "Filter Panel"

    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim errors as New List(Of String)

        ' The pickers hold nullable dates, so comparing against an empty value does not evaluate
        ' to True and the check passes. Example: From 10/03 and To 05/03 adds the error; From
        ' empty and To 05/03 does not.
        If .DispatchedDateFromFilterDatePicker.Value > .DispatchedDateToFilterDatePicker.Value Then
          errors.Add("'Dispatched From' cannot be after 'Dispatched To'")
        End If

        ' Messages collect into a list and are joined with CRLF, so further checks can be added
        ' without changing the display.
        If errors.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(ControlChars.CrLf, errors), False)
          Return
        End If

        ' Clearing the cache forces the refresh to fetch data for the new filters.
        ' IsFilterButtonClicked is set before Refresh so the refresh sees it.
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields

        ' SpawnParameters is replaced with a fresh instance, so parameters the screen was opened
        ' with stop applying. The filter controls are then blanked to match.
        Grid_DATA.CacheItem = Nothing

        _cfg.SpawnParameters = New SpawnParameters

        .DispatchedDateFromFilterDatePicker.Value = Nothing
        .DispatchedDateToFilterDatePicker.Value = Nothing
        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
        .HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked = False
        ' Set False before Refresh so the cleared screen is not treated as having an applied
        ' filter.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      ' After collapsing, focus moves into the content panel, starting from its first child.
      ' DirectCast throws if that panel is not a TableLayoutPanel.
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      ' After expanding, focus goes to the first filter so the user can type straight away.
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    Public Sub DispatchedDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The Filter button's modal permission follows Filters_IsValid, so an invalid filter
          ' combination disables it.
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          ' The cached results no longer match the filters, so the cache is dropped. RefreshState
          ' below then sees no data and disables export.
          Grid_DATA.CacheItem = Nothing
          ' Before initialisation, the flag and the content panel are left alone. After it, the
          ' old results are hidden until Filter is pressed again.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

          RefreshState()
        End With

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub DispatchedDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' Same sequence as the From picker: the validity check, cache drop, hiding of content
          ' and state refresh.
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

          RefreshState()
        End With

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' A client change invalidates the results just as a date change does.
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

          RefreshState()
        End With

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' Toggling the transport-cost checkbox also counts as a filter change.
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

          RefreshState()
        End With

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub DispatchedDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' An out-of-range date is reported and cleared, not clamped. HasValue skips the check for
        ' an empty picker. The date in the message is always formatted dd/MM/yyyy.
        If .DispatchedDateFromFilterDatePicker.Value.HasValue AndAlso .DispatchedDateFromFilterDatePicker.Value < .DispatchedDateFromFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Dispatched From' cannot be before {.DispatchedDateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
          .DispatchedDateFromFilterDatePicker.Value = Nothing
        End If

        ' If the first check cleared the value, HasValue is now False, so at most one message is
        ' shown.
        If .DispatchedDateFromFilterDatePicker.Value.HasValue AndAlso .DispatchedDateFromFilterDatePicker.Value > .DispatchedDateFromFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Dispatched From' cannot be after {.DispatchedDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
          .DispatchedDateFromFilterDatePicker.Value = Nothing
        End If

      End With
    End Sub

    Public Sub DispatchedDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Same range checks as the From picker, applied to the To picker's own Min and Max values.
        If .DispatchedDateToFilterDatePicker.Value.HasValue AndAlso .DispatchedDateToFilterDatePicker.Value < .DispatchedDateToFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Dispatched To' cannot be before {.DispatchedDateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
          .DispatchedDateToFilterDatePicker.Value = Nothing
        End If

        If .DispatchedDateToFilterDatePicker.Value.HasValue AndAlso .DispatchedDateToFilterDatePicker.Value > .DispatchedDateToFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Dispatched To' cannot be after {.DispatchedDateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
          .DispatchedDateToFilterDatePicker.Value = Nothing
        End If

      End With
    End Sub

#End Region

#Region "State Engine"

    Protected Function GetState() As State
      With _cfg.Fields
        ' HasNoGridData is True when there is no cache item or when GeneralHelpers.IsEmpty reports
        ' its Data as empty.
        Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
      End With
    End Function

    Public Sub RefreshState()
      Try
        With _cfg.Fields

          ' State permissions are reset before being set again, so a Disabled state from an
          ' earlier call does not persist once data exists.
          _currentState = GetState()
          .GridTab.ControlPermissions.ResetState()
          .ExportReportButton.ControlPermissions.ResetState()

          If _currentState.HasNoGridData Then
            .ExportReportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
          End If
          ' Nothing takes effect until ApplyPermissionType is called. The grid tab is reset and
          ' reapplied even though no state is set on it here.
          .ExportReportButton.ControlPermissions.ApplyPermissionType()
          .GridTab.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

  End Class
End Namespace
