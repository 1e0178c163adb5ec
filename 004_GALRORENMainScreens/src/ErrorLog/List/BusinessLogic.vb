' Backs the error log list screen: keyboard shortcuts, loading the grid, opening the editor from a
' row, and the filter panel's search, clear, collapse and range checks. All shared state lives on
' the Configuration passed to the constructor, which holds the Fields, DataBinder, Grid_DATA cache
' and flags such as IsInitialised and IsFilterButtonClicked. A search follows a fixed order:
' filter edits drop the cache and hide the content, then the Filter button validates the dates,
' sets IsFilterButtonClicked and calls Refresh. Clear resets every filter to its default before
' refreshing. Several handlers catch exceptions into SetAbortAndClose, and their Finally blocks
' escalate to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants.View
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace ErrorLog.List
''' <summary>
''' Keeps no state of its own besides the configuration reference, so every handler reads and writes
''' the screen through _cfg.
''' </summary>
Public Class BusinessLogic

  ''' <summary>
  ''' Set once in the constructor and never reassigned; each handler works through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#Region "Overrides"

  ''' <summary>
  ''' Handles screen shortcuts. Every branch that matches a key ends with Exit Sub, so at most one
  ''' shortcut acts per key press, and unmatched keys fall through without effect.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        ' F11 and Alt+C return here with no action.
        If e.KeyCode = Keys.F11 Then Exit Sub
        If e.Alt And e.KeyCode = Keys.C Then Exit Sub      'Field Cascade
        ' A zero-width column for the expanded filter panel means the panel is collapsed, so F4
        ' highlights the expand button in that case and the collapse button otherwise.
        If e.KeyCode = Keys.F4 Then
          'Shortcut Key to open or close FILTER_PANEL
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
          Exit Sub
        End If
        ' Alt+F works like pressing Filter: focus moves to the button and its click handler runs
        ' with Nothing arguments, which that handler never reads. Without PermissionType.All the
        ' key is still consumed, but nothing happens.
        If e.Alt And e.KeyCode = Keys.F Then
                If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.All Then
                    .Fields.FilterPanelFilterButton.Select()
                    .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If
                Exit Sub
            ElseIf e.Alt And e.KeyCode = Keys.L Then
                If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.All Then
                    .Fields.FilterPanelClearButton.Select()
                    .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                End If
                Exit Sub
            End If

      End With
    Catch ex As ScreenDataException
            ' ScreenDataException passes its parameter text and user error message on to the
            ' abort. Any other exception passes only the exception itself.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
    Finally
      ' Escalates whenever the abort flag is set, even when this call did not set it.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region 'Overrides

#Region "Grid"

  ''' <summary>
  ''' Loads the grid lazily. The control is initialised on first use, and data is reloaded only when
  ''' the screen is not yet initialised, the grid is dirty, or Grid_DATA is no longer valid. For
  ''' example, returning to the tab with a valid cache and a clean grid reloads nothing.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_Grid()
      ' The grid's dependency permission is raised to All only after a reload.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.All
    End If
  End Sub

  ''' <summary>
  ''' Only GRID_EDITERRORLOGBUTTON is acted on, and other button names are ignored. The row's
  ''' ErrorLogID is passed to the editor dialog through SpawnParameters.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "GRID_EDITERRORLOGBUTTON"
          ' A row without an ErrorLogID opens nothing.
          If row(Fields.Grid_Columns.ErrorLogID) IsNot Nothing Then
            Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.ErrorLogID = row(Fields.Grid_Columns.ErrorLogID)})
            ' Refreshes after any result other than Cancel. A cancelled dialog still triggers a
            ' refresh when HasRowVersionValidation is set.
            If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
              _cfg.Refresh()
            End If
          End If
      End Select
    End With
  End Sub

  ''' <summary>
  ''' Double-clicking a row behaves like pressing the edit button, but only when that button has
  ''' permission All, or Execute while it is neither a data action nor modal. A button with Hidden
  ''' permission, for example, ignores double-clicks.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
    With _cfg.Fields
      If (.Grid_Columns.EditErrorLogButton.ControlPermissions.CurrentPermissionType = PermissionType.All OrElse (.Grid_Columns.EditErrorLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Execute AndAlso Not .Grid_Columns.EditErrorLogButton.IsDataAction AndAlso Not .Grid_Columns.EditErrorLogButton.ControlPermissions.IsModal)) Then
        Grid_ButtonClick(sender, "GRID_EDITERRORLOGBUTTON", row)
      End If
    End With
  End Sub

#End Region 'Grid

#Region "Filter Panel"

  ''' <summary>
  ''' Checks the date pair before searching. Both dates must be entered or both left empty, and From
  ''' may not be later than To. For example, From set and To empty gives only the 'Error Date To'
  ''' message. From 10th and To 5th gives the ordering message.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Dim v As New List(Of String)
      If .DateFromFilterDatePicker.Value Is Nothing And .DateToFilterDatePicker.Value IsNot Nothing Then
        v.Add("'Error Date From' must be entered due to criteria entered")
      End If
      If .DateFromFilterDatePicker.Value IsNot Nothing And .DateToFilterDatePicker.Value Is Nothing Then
        v.Add("'Error Date To' must be entered due to criteria entered")
      End If
      If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
        v.Add("'Error Date From' cannot be after 'Error Date To'")
      End If

      ' All collected messages appear together, one per line, and the search stops without
      ' touching the cache or the flag.
      If v.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbNewLine, v))
        Exit Sub
      End If
      ' The cache is dropped and the flag set before Refresh, so the refresh does not reuse rows
      ' from an earlier search.
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Restores the default filters: both dates become APSV.SysDate, the error checkbox is ticked,
  ''' and every other filter is emptied. SpawnParameters is replaced with a fresh instance, so
  ''' values passed in when the screen was opened no longer apply.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing
      _cfg.SpawnParameters = New SpawnParameters
      .ErrorTypeIDFilterComboBox.SelectedValue = CType(Nothing, Integer?)
      .ErrorNoFilterTextBox.Value = Nothing
      .UserNameFilterTextBox.Value = Nothing
      .WebUserNameFilterTextBox.Value = Nothing
      .MajorVersionFilterTextBox.Value = Nothing
      .MinorVersionFilterTextBox.Value = Nothing
      .DateFromFilterDatePicker.Value = APSV.SysDate
      .DateToFilterDatePicker.Value = APSV.SysDate
      .IsErrorFilterCheckBox.IsChecked = True
      .DBSearchTextFilterTextBox.Value = Nothing
      ' The flag is cleared before Refresh, unlike in FilterButton_Click, which sets it.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub


  ''' <summary>
  ''' Collapses the panel, then moves focus starting from the first control of the content panel.
  ''' The panel found by CONTENT_PANEL must be a TableLayoutPanel with at least one control, or the
  ''' cast or the index fails.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
  End Sub

  ''' <summary>
  ''' The panel is expanded before focus moves to the first filter.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Every filter change follows this rule, repeated in the handlers below. The Filter button gets
  ''' full permission only while all filters are valid, otherwise Hidden, which greys it. The cache is
  ''' dropped. Once the screen is initialised, the grid content is hidden and the filter flag
  ''' cleared, so shown rows never reflect filters other than those on screen. Before
  ''' initialisation, filter changes do not hide the content.
  ''' </summary>
  Public Sub ErrorTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same validity, cache and visibility rule as the handler above.
  ''' </summary>
  Public Sub ErrorNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same rule for the user name filter.
  ''' </summary>
  Public Sub UserNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same rule for the web user name filter.
  ''' </summary>
  Public Sub WebUserNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same rule for the major version filter.
  ''' </summary>
  Public Sub MajorVersionFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same rule for the minor version filter.
  ''' </summary>
  Public Sub MinorVersionFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same rule again. Enabling the Filter button depends on Filters_IsValid, but FilterButton_Click
  ''' still checks the date pair itself before searching.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same rule for the upper date.
  ''' </summary>
  Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same rule for the error checkbox.
  ''' </summary>
  Public Sub IsErrorFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same rule for the database search text.
  ''' </summary>
  Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.All
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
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
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Enforces the control's own MinValue and MaxValue when focus leaves. An out-of-range number is
  ''' reported and then cleared. The format ################0 prints a whole number with at least
  ''' one digit, so a MinValue of 1 with an entry of 0 shows "cannot be less than 1".
  ''' </summary>
  Public Sub ErrorNoFilterTextBox_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If .ErrorNoFilterTextBox.Value IsNot Nothing AndAlso .ErrorNoFilterTextBox.Value < .ErrorNoFilterTextBox.MinValue Then
        MessageBoxHelper.ShowOK($"'Error No' cannot be less than {.ErrorNoFilterTextBox.MinValue:################0}")
        .ErrorNoFilterTextBox.Value = Nothing
      End If
      ' Re-checks Value for Nothing, so a value already cleared by the lower-bound check skips
      ' this test and cannot raise a second message.
      If .ErrorNoFilterTextBox.Value IsNot Nothing AndAlso .ErrorNoFilterTextBox.Value > .ErrorNoFilterTextBox.MaxValue Then
        MessageBoxHelper.ShowOK($"'Error No' cannot be greater than {.ErrorNoFilterTextBox.MaxValue:################0}")
        .ErrorNoFilterTextBox.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Uses the same bound checks as the Error No filter, with the major version field's own MinValue
  ''' and MaxValue.
  ''' </summary>
  Public Sub MajorVersionFilterTextBox_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If .MajorVersionFilterTextBox.Value IsNot Nothing AndAlso .MajorVersionFilterTextBox.Value < .MajorVersionFilterTextBox.MinValue Then
        MessageBoxHelper.ShowOK($"'Major Version' cannot be less than {.MajorVersionFilterTextBox.MinValue:################0}")
        .MajorVersionFilterTextBox.Value = Nothing
      End If
      If .MajorVersionFilterTextBox.Value IsNot Nothing AndAlso .MajorVersionFilterTextBox.Value > .MajorVersionFilterTextBox.MaxValue Then
        MessageBoxHelper.ShowOK($"'Major Version' cannot be greater than {.MajorVersionFilterTextBox.MaxValue:################0}")
        .MajorVersionFilterTextBox.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Uses the same bound checks again, with the minor version field's limits.
  ''' </summary>
  Public Sub MinorVersionFilterTextBox_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If .MinorVersionFilterTextBox.Value IsNot Nothing AndAlso .MinorVersionFilterTextBox.Value < .MinorVersionFilterTextBox.MinValue Then
        MessageBoxHelper.ShowOK($"'Minor Version' cannot be less than {.MinorVersionFilterTextBox.MinValue:################0}")
        .MinorVersionFilterTextBox.Value = Nothing
      End If
      If .MinorVersionFilterTextBox.Value IsNot Nothing AndAlso .MinorVersionFilterTextBox.Value > .MinorVersionFilterTextBox.MaxValue Then
        MessageBoxHelper.ShowOK($"'Minor Version' cannot be greater than {.MinorVersionFilterTextBox.MaxValue:################0}")
        .MinorVersionFilterTextBox.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Compares an entered date with the picker's MinValue and MaxValue and clears it when out of
  ''' range. Bounds appear as dd/MM/yyyy in the message. Each check first tests for Nothing, so an
  ''' empty picker is left alone.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
        If .DateFromFilterDatePicker.Value IsNot Nothing Then
            If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Error Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}")
                .DateFromFilterDatePicker.Value = Nothing
            End If
        End If

        ' Runs only if the lower-bound check left a value in place.
        If .DateFromFilterDatePicker.Value IsNot Nothing Then
            If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Error Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}")
                .DateFromFilterDatePicker.Value = Nothing
            End If
        End If

    End With
  End Sub

  ''' <summary>
  ''' Applies the same range checks to the upper date, using that picker's own limits.
  ''' </summary>
  Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
        If .DateToFilterDatePicker.Value IsNot Nothing Then
            If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Error Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd/MM/yyyy}")
                .DateToFilterDatePicker.Value = Nothing
            End If
        End If

        If .DateToFilterDatePicker.Value IsNot Nothing Then
            If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Error Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}")
                .DateToFilterDatePicker.Value = Nothing
            End If
        End If

    End With
  End Sub

#End Region 'Filter Panel

End Class
End Namespace
