' Drives the client list screen: it reacts to the filter panel, the grid, the function keys and
' the export button, working through the screen configuration held in _cfg. Every filter change
' re-checks the filters, drops the cached grid data, hides the content panel once the screen is
' initialised, and then recomputes the button state. The Filter button clears the cache, marks the
' filter as applied and asks the configuration to refresh. RefreshState derives a State from the
' cached grid data and locks or unlocks the export button from it. Edit and add actions open the
' client details screen.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Reports.OwnerInstaller.Excel
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports GALROREN.Main.Screens.Client.Details

Namespace Client.List

  Public Class BusinessLogic
    ''' <summary>
    ''' Screen configuration passed in by the constructor; it gives access to the fields, the data
    ''' binder, the spawn parameters and the abort-and-close flow.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The backing field _currentState is written only by RefreshState, so this reflects the grid
    ''' data as of the last state refresh.
    ''' </summary>
    Friend ReadOnly Property [CurrentState] As State


    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#Region "Screen Button Click"

    ''' <summary>
    ''' Opens the client details screen with default spawn parameters and no ClientID, unlike the
    ''' edit path, which passes the selected row's ClientID.
    ''' </summary>
    Public Sub ADDCLIENTBUTTON_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields
        App.MainForm.OpenScreen(GetType(Global.GALROREN.Main.Screens.Client.Details.Configuration), New Global.GALROREN.Main.Screens.Client.Details.SpawnParameters)
      End With
    End Sub

    ''' <summary>
    ''' Builds the report from the live filter control values rather than from the last applied
    ''' filter, so the export follows what the user currently sees in the panel.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Try
          Dim _rh As New ReportHelper(New Report(.ClientTypeIDFilterComboBox.SelectedValue,
                                          .DBSearchTextFilterTextBox.Value,
                                          .IsOwnerFilterCheckBox.IsChecked.Value,
                                          .IsInstallerFilterCheckBox.IsChecked.Value,
                                          .IsManufacturerFilterCheckBox.IsChecked.Value,
                                          .IsOtherFilterCheckBox.IsChecked.Value,
                                          .HasActiveConfirmedServiceContractFilterCheckBox.IsChecked.Value,
                                          .IsActiveFilterCheckBox.IsChecked.Value))

          ' OpenAsExcel reports failure through its return value and ErrorMessage rather than by
          ' throwing, so both paths end in a message box.
          If Not _rh.OpenAsExcel() Then
            MessageBoxHelper.ShowOK(_rh.ErrorMessage)
          End If
        Catch ex As CacheItemException
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

#End Region

#Region "Screen Function Keys"

    ''' <summary>
    ''' Handles screen shortcuts; each recognised key exits early so later checks never run for it.
    ''' Any failure goes through the abort-and-close flow in Finally.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          ' F11 and Alt+C are claimed here with no action.
          If e.KeyCode = Keys.F11 Then Exit Sub
          If e.Alt And e.KeyCode = Keys.C Then Exit Sub

          If e.KeyCode = Keys.F4 Then
            ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights
            ' the expand button; otherwise it highlights the collapse button.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.F Then
            ' The shortcut only fires when the button itself is updatable, so Alt+F cannot run a
            ' filter that the locked button would refuse.
            If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
              _cfg.Fields.FilterPanelFilterButton.Select()
              _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.L Then
            If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
              _cfg.Fields.FilterPanelClearButton.Select()
              _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If
        End With
      Catch ex As ScreenDataException
        ' ScreenDataException carries a parameter text and a user message, which are forwarded for
        ' the critical-error report.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs on both success and failure, so an abort flag set anywhere in the try leads to the
        ' critical-error screen.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Grid Events"

    ''' <summary>
    ''' Initialises the grid once, lazily. It reloads the data when the screen is not yet
    ''' initialised, the grid is dirty, or the cached data is invalid, for example after a filter
    ''' change has set the cache to Nothing.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
        ' Set only after a reload, so the grid becomes updatable once it holds fresh data.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Update
      End If
    End Sub

    ''' <summary>
    ''' Dispatches grid button clicks by name; names other than the edit button are ignored.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, _
                                  buttonName As String, _
                                  row As GridRow)

      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITCLIENTBUTTON"
            ' Rows without a ClientID, such as an empty new row, open nothing.
            If Not row(Fields.Grid_Columns.ClientID) Is Nothing Then
              App.MainForm.OpenScreen(GetType(Global.GALROREN.Main.Screens.Client.Details.Configuration), New Global.GALROREN.Main.Screens.Client.Details.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID)})
            End If
        End Select
      End With

    End Sub


    ''' <summary>
    ''' Treats a double-click as an edit-button click, but only when the button could be used.
    ''' Example: permission Update opens the screen; permission NonModalLock opens it only if the
    ''' button is neither a data action nor modal; any other permission does nothing.
    ''' </summary>
    Friend Sub [Grid_RowDoubleClick](sender As System.Object, row As Grids.GridRow)
      With _cfg.Fields
        If ((Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = PermissionType.Update OrElse _
         (Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = PermissionType.NonModalLock AndAlso _
          Fields.Grid_Columns.EditClientButton.IsDataAction = False AndAlso _
          Fields.Grid_Columns.EditClientButton.ControlPermissions.IsModal = False))) Then
          Grid_ButtonClick(sender, "GRID_EDITCLIENTBUTTON", row)
        End If
      End With
    End Sub

#End Region

#Region "Filter Panel Events"

    ''' <summary>
    ''' Clearing the cache forces the next grid refresh to reload the data with the current filters
    ''' instead of showing cached rows.
    ''' </summary>
    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Resets every filter to its default. The only non-empty default is IsActive, which is
    ''' checked, so a cleared screen shows active clients of any kind.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        ' Replaces the spawn parameters so that values the screen was opened with are not applied
        ' again on refresh.
        _cfg.SpawnParameters = New SpawnParameters
        .ClientTypeIDFilterComboBox.SelectedValue = Nothing
        .DBSearchTextFilterTextBox.Value = Nothing
        .IsOwnerFilterCheckBox.IsChecked = False
        .IsInstallerFilterCheckBox.IsChecked = False
        .IsManufacturerFilterCheckBox.IsChecked = False
        .IsOtherFilterCheckBox.IsChecked = False
        .HasActiveConfirmedServiceContractFilterCheckBox.IsChecked = False
        .IsActiveFilterCheckBox.IsChecked = True
        ' The cleared filters have not been applied yet, so the flag is reset before Refresh.
        _cfg.IsFilterButtonClicked = False

        _cfg.Refresh()
      End With
    End Sub

    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' Moves focus to the first control inside the content panel so keyboard input follows the
      ' collapse; the panel is expected to be a TableLayoutPanel with at least one child.
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Every filter-change handler shares this pattern. It enables the Filter button only when the
    ''' filters validate, discards the cached results, hides the content on an initialised screen so
    ''' stale rows are never shown against new filters, and then refreshes state.
    ''' </summary>
    Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Update
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Lock
          End If

          ' With the cache now Nothing, RefreshState sees no grid data and locks export until the
          ' user filters again.
          Grid_DATA.CacheItem = Nothing
          ' During initial setup the content panel is left as is; only user edits after
          ' initialisation invalidate the shown results.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Update
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Lock
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub IsOwnerFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Update
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Lock
          End If

          ' Owner excludes Other: ticking Owner unticks Other, while Owner can still be combined
          ' with Installer and Manufacturer.
          If .IsOwnerFilterCheckBox.IsChecked Then .IsOtherFilterCheckBox.IsChecked = False


          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub IsInstallerFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Update
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Lock
          End If

          ' Installer is exclusive with Other in the same way as Owner.
          If .IsInstallerFilterCheckBox.IsChecked Then .IsOtherFilterCheckBox.IsChecked = False

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub IsManufacturerFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Update
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Lock
          End If

          ' Manufacturer is exclusive with Other in the same way as Owner.
          If .IsManufacturerFilterCheckBox.IsChecked Then .IsOtherFilterCheckBox.IsChecked = False

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub IsOtherFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Update
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Lock
          End If

          ' Other clears all three role boxes. Example: Owner and Installer ticked, then Other
          ' ticked, leaves only Other ticked. Unticking Other clears nothing.
          If .IsOtherFilterCheckBox.IsChecked Then .IsOwnerFilterCheckBox.IsChecked = False
          If .IsOtherFilterCheckBox.IsChecked Then .IsInstallerFilterCheckBox.IsChecked = False
          If .IsOtherFilterCheckBox.IsChecked Then .IsManufacturerFilterCheckBox.IsChecked = False

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub HasActiveConfirmedServiceContractFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Update
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Lock
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Update
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Lock
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


#End Region

#Region "State Functions"

    ''' <summary>
    ''' No data is reported when the cache is missing or its data is empty, which covers both a
    ''' never-run filter and a filter returning zero rows.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
      End With
    End Function

    ''' <summary>
    ''' Recomputes the screen state and applies it to the tab and export permissions; the filter
    ''' handlers call it after each change.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()

          ' Resetting first drops any lock left by an earlier state, so export unlocks again once
          ' data arrives.
          .GridTab.ControlPermissions.ResetState()
          .ExportReportButton.ControlPermissions.ResetState()

          ' Export is locked only from the state here; the other permission layers are left
          ' untouched.
          If [CurrentState].HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Lock

          ' Applying after the state lock combines all permission layers into the controls'
          ' effective state.
          .ExportReportButton.ControlPermissions.ApplyPermissionType()
          .GridTab.ControlPermissions.ApplyPermissionType()
        End With
      Catch scEx As ScreenDataException
        _cfg.SetAbortAndClose(scEx, scEx.Message, scEx.ParameterText, scEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region


  End Class

End Namespace
