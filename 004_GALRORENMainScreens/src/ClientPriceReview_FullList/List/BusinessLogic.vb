' Handles user actions for a filterable client price review list screen: keyboard shortcuts, grid
' button clicks, filter validation and filter panel layout. Every handler works through one shared
' configuration object, which gives access to the screen's controls, data binder and state flags
' such as IsInitialised, IsFilterButtonClicked and IsAbortAndClose. Changing any filter control
' discards the cached grid item and hides the content panel. Pressing Filter validates the date
' ranges, marks the filter as applied and refreshes the screen, and RefreshGrids_GridTab then
' decides whether the grid must reload.
Namespace ClientPriceReview_FullList.List

  ''' <summary>
  ''' Its handlers are public so they can be wired to control events; KeyDown also calls
  ''' FilterButton_Click and ClearFilterButton_Click directly, passing Nothing for sender and e,
  ''' which neither handler reads.
  ''' </summary>
  Public Class BusinessLogic
    ''' <summary>
    ''' Shared configuration for the screen, set once in the constructor; all controls, flags and
    ''' data refreshes are reached through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Shortcut keys for the screen. Each recognised key ends the method right after its branch, so
    ''' at most one shortcut is handled per key press, and keys that match no branch fall through
    ''' with no effect.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      ' Errors are not rethrown. They are recorded on the configuration through SetAbortAndClose,
      ' and the Finally block then reports them as a critical screen error.
      Try
        With _cfg
          ' F11 and Alt+C return at once and take no action in this method.
          If e.KeyCode = Keys.F11 Then ' F11 :  Full Screen
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.C Then
            'Alt - C : Close 
            Exit Sub
          End If

          If e.KeyCode = Keys.F4 Then ' F4 :  collapse/expand the filter panel
            ' A zero width on the expanded filter panel column means the panel is collapsed, so
            ' the expand button is highlighted; any other width highlights the collapse button.
            If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              .Fields.FilterPanelExpandButton.Highlight()
            Else
              .Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.F Then
            ' The shortcut only runs the filter when the Filter button's current permission is
            ' Allow, so it cannot bypass a button that is denied, for example while the filters
            ' are invalid.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow Then
              .Fields.FilterPanelFilterButton.Select()
              ' The button is selected first so that focus sits on it, as it would after a real
              ' click, before the handler runs its validation and refresh.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          ' Alt+L mirrors Alt+F for the Clear button, with the same permission check.
          If e.Alt And e.KeyCode = Keys.L Then
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If
        End With
      Catch exA As Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own message, parameter text and user-facing message,
        ' and these are passed on; the general catch below has only the exception itself.
        _cfg.SetAbortAndClose(exA, exA.Message, exA.ParameterText, exA.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Finally
        ' This runs after success as well as after failure, so the critical error screen appears
        ' whenever the abort flag is set at this point, whichever code set it.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Initialises the grid on first use, then reloads its data only when needed: when the screen
    ''' has not finished initialising, when the grid is marked dirty, or when Grid_DATA reports that
    ''' its data is not valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

      ' INITIALISATION : Grids 
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

      ' REFRESH DATA : Grid
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then _cfg.DataBinder.Refresh_Grid() : _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow

    End Sub

    ''' <summary>
    ''' Dispatches grid button clicks by button name. Every case first requires a ClientID on the
    ''' clicked row and passes it to the screen it opens. A name that matches no case does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName

          Case Constants.GRID_ADDCLIENTPRICEREVIEWBUTTON
            ' A row without a ClientID has nothing to open, so the click is ignored.
            If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then Exit Sub

            ' The editor opens as a dialog, so this method waits here until it closes and then
            ' reads its result.
            Dim oScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.ClientPriceReview.Editor.Configuration),
                                                                                  New Screens.ClientPriceReview.Editor.SpawnParameters _
                                                                                       With {
                                                                                              .ClientID = row.Value(Fields.Grid_Columns.ClientID)
                                                                                            })
            ' Example: the user cancels with no row-version validation, so the list is left as it
            ' is. A confirmed dialog, or a cancel that still reports row-version validation, goes
            ' on to refresh the list.
            If oScreenResult.Result = DialogResult.Cancel AndAlso Not oScreenResult.HasRowVersionValidation Then Exit Sub

            _cfg.Refresh()

          ' Opens the client's price review list as a separate screen rather than a dialog, so
          ' nothing is refreshed here.
          Case Constants.GRID_VIEWCLIENTPRICEREVIEWBUTTON

            If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then Exit Sub

            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ClientPriceReview.List.Configuration),
                                                              New Screens.ClientPriceReview.List.SpawnParameters _
                                                  With {
                                                         .ClientID = row.Value(Fields.Grid_Columns.ClientID)
                                                        }, False)

          ' Same as the case above, except that the client price list also receives FromDate set
          ' from APSV.SysDate.
          Case Constants.GRID_VIEWCLIENTPRICEBUTTON
            If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then Exit Sub

            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ClientPrice.List.Configuration),
                                                              New Screens.ClientPrice.List.SpawnParameters _
                                                  With {
                                                         .ClientID = row.Value(Fields.Grid_Columns.ClientID),
                                                         .FromDate = common.Helpers.APSV.SysDate
                                                        }, False)
        End Select
      End With

    End Sub

    ''' <summary>
    ''' Validates both date ranges and collects every error before showing any, so the user sees all
    ''' problems in one message box. Only when no error is found does it apply the filter and
    ''' refresh.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      Dim oFields = _cfg.Fields
      Dim oMessageErrors As New List(Of String)

      ' Date Validations
      Dim oFilterFromDate As DateTime? = oFields.LastPriceReviewFromDateFilterDatePicker.Value
      ' The comparisons below use nullable dates. If either date is empty, the result is Nothing,
      ' which If treats as False, so an open-ended range is accepted. Example: From 10/03 and To
      ' 01/03 adds an error; From 10/03 with To empty does not.
      Dim oFilterToDate As DateTime? = oFields.LastPriceReviewToDateFilterDatePicker.Value

      ' Last Price Review Date - from cannot be after to
      If oFilterFromDate > oFilterToDate Then oMessageErrors.Add("'Last Review From Date' cannot be after 'Last Review To Date'")


      ' Next Review Due Date validation - from cannot be after to
      oFilterFromDate = oFields.NextPriceReviewDueFromDateFilterDatePicker.Value
      oFilterToDate = oFields.NextPriceReviewDueToDateFilterDatePicker.Value
      If oFilterFromDate > oFilterToDate Then oMessageErrors.Add("'Next Review Due From Date' cannot be after 'Next Review Due To Date'")

      ' Errors are joined with line breaks into a single message, and the method exits without
      ' touching the cache or the filter flag.
      If oMessageErrors.Count > 0 Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, oMessageErrors))
        Exit Sub
      End If

      ' The cached grid item is discarded and IsFilterButtonClicked is set before Refresh, so the
      ' refresh runs with the filter marked as applied.
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Restores the filter to its defaults. It replaces SpawnParameters with a new instance, so
    ''' values passed in when the screen was opened no longer apply, and it then empties each filter
    ''' control.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing

        ' Reset filter
        _cfg.SpawnParameters = New SpawnParameters
        .ClientIDFilterComboBox.SelectedValue = Nothing
        ' The status combo box is reset to -1 rather than Nothing, unlike the client combo box
        ' above.
        .FilterClientPriceReviewStatusIDFilterComboBox.SelectedValue = -1
        .LastPriceReviewFromDateFilterDatePicker.Value = Nothing
        .LastPriceReviewToDateFilterDatePicker.Value = Nothing
        .NextPriceReviewDueFromDateFilterDatePicker.Value = Nothing
        .NextPriceReviewDueToDateFilterDatePicker.Value = Nothing

        ' Unlike FilterButton_Click, the filter is marked as not applied before the refresh.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus by calling SelectNextControl on the first
    ''' control in the content panel.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls.Item(0), True)
    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Runs when a filter value changes. The Filter button is allowed or denied depending on
    ''' whether the data binder judges the current filters valid. The cached grid item is always
    ''' discarded.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          ' ModalPermissionType is set in both branches, so each change re-evaluates the button
          ' from scratch instead of keeping an earlier state.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
          End If

          Grid_DATA.CacheItem = Nothing
          ' After initialisation, a changed filter marks the filter as not applied and hides the
          ' content panel, so rows for the old filter stay hidden until Filter is pressed again.
          ' Changes made before initialisation leave the panel as it is.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch exA As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(exA, exA.Message, exA.ParameterText, exA.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same handling as the client combo box: re-check the Filter button permission, discard the
    ''' cache and, once initialised, hide the content panel.
    ''' </summary>
    Public Sub FilterClientPriceReviewStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch exA As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(exA, exA.Message, exA.ParameterText, exA.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same handling as the other filter change handlers, for the last review from date.
    ''' </summary>
    Public Sub LastPriceReviewFromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch exA As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(exA, exA.Message, exA.ParameterText, exA.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same handling as the other filter change handlers, for the last review to date.
    ''' </summary>
    Public Sub LastPriceReviewToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch exA As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(exA, exA.Message, exA.ParameterText, exA.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same handling as the other filter change handlers, for the next review due from date.
    ''' </summary>
    Public Sub NextPriceReviewDueFromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch exA As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(exA, exA.Message, exA.ParameterText, exA.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same handling as the other filter change handlers, for the next review due to date.
    ''' </summary>
    Public Sub NextPriceReviewDueToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With
      Catch exA As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(exA, exA.Message, exA.ParameterText, exA.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPriceReview_FullList\ClientPriceReview_FullList.List\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)

      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' When focus leaves the picker, its value is checked against the picker's own MinValue and
    ''' MaxValue. An out-of-range date is reported with the limit formatted as dd/MM/yyyy, and the
    ''' field is then emptied.
    ''' </summary>
    Public Sub LastPriceReviewFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        ' Validation - Minimum date
        If .LastPriceReviewFromDateFilterDatePicker.Value IsNot Nothing Then
          ' A date earlier than MinValue is cleared here, and the maximum check below tests for
          ' Nothing again, so a cleared value skips that check and only one message is shown.
          If .LastPriceReviewFromDateFilterDatePicker.Value < .LastPriceReviewFromDateFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Review From Date' cannot be before {0:dd/MM/yyyy}", .LastPriceReviewFromDateFilterDatePicker.MinValue), False)
            .LastPriceReviewFromDateFilterDatePicker.Value = Nothing
          End If
        End If

        ' Validation - Maximum date
        If .LastPriceReviewFromDateFilterDatePicker.Value IsNot Nothing Then
          ' Reached only when the value is still set, that is, when it was not already cleared by
          ' the minimum check.
          If .LastPriceReviewFromDateFilterDatePicker.Value > .LastPriceReviewFromDateFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Review From Date' cannot be after {0:dd/MM/yyyy}", .LastPriceReviewFromDateFilterDatePicker.MaxValue), False)
            .LastPriceReviewFromDateFilterDatePicker.Value = Nothing
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Same minimum and maximum checks on leave, applied to the last review to date picker.
    ''' </summary>
    Public Sub LastPriceReviewToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        ' Validation - Minimum date
        If .LastPriceReviewToDateFilterDatePicker.Value IsNot Nothing Then
          If .LastPriceReviewToDateFilterDatePicker.Value < .LastPriceReviewToDateFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Review To Date' cannot be before {0:dd/MM/yyyy}", .LastPriceReviewToDateFilterDatePicker.MinValue), False)
            .LastPriceReviewToDateFilterDatePicker.Value = Nothing
          End If
        End If

        ' Validation - Maximum date
        If .LastPriceReviewToDateFilterDatePicker.Value IsNot Nothing Then
          If .LastPriceReviewToDateFilterDatePicker.Value > .LastPriceReviewToDateFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Review To Date' cannot be after {0:dd/MM/yyyy}", .LastPriceReviewToDateFilterDatePicker.MaxValue), False)
            .LastPriceReviewToDateFilterDatePicker.Value = Nothing
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Same minimum and maximum checks on leave, applied to the next review due from date picker.
    ''' </summary>
    Public Sub NextPriceReviewDueFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        ' Validation - Minimum date
        If .NextPriceReviewDueFromDateFilterDatePicker.Value IsNot Nothing Then
          If .NextPriceReviewDueFromDateFilterDatePicker.Value < .NextPriceReviewDueFromDateFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Next Review Due From Date' cannot be before {0:dd/MM/yyyy}", .NextPriceReviewDueFromDateFilterDatePicker.MinValue), False)
            .NextPriceReviewDueFromDateFilterDatePicker.Value = Nothing
          End If
        End If

        ' Validation - Maximum date
        If .NextPriceReviewDueFromDateFilterDatePicker.Value IsNot Nothing Then
          If .NextPriceReviewDueFromDateFilterDatePicker.Value > .NextPriceReviewDueFromDateFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Next Review Due From Date' cannot be after {0:dd/MM/yyyy}", .NextPriceReviewDueFromDateFilterDatePicker.MaxValue), False)
            .NextPriceReviewDueFromDateFilterDatePicker.Value = Nothing
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Same minimum and maximum checks on leave, applied to the next review due to date picker.
    ''' </summary>
    Public Sub NextPriceReviewDueToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        ' Validation - Minimum date
        If .NextPriceReviewDueToDateFilterDatePicker.Value IsNot Nothing Then
          If .NextPriceReviewDueToDateFilterDatePicker.Value < .NextPriceReviewDueToDateFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Next Review Due To Date' cannot be before {0:dd/MM/yyyy}", .NextPriceReviewDueToDateFilterDatePicker.MinValue), False)
            .NextPriceReviewDueToDateFilterDatePicker.Value = Nothing
          End If
        End If

        ' Validation - Maximum date
        If .NextPriceReviewDueToDateFilterDatePicker.Value IsNot Nothing Then
          If .NextPriceReviewDueToDateFilterDatePicker.Value > .NextPriceReviewDueToDateFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Next Review Due To Date' cannot be after {0:dd/MM/yyyy}", .NextPriceReviewDueToDateFilterDatePicker.MaxValue), False)
            .NextPriceReviewDueToDateFilterDatePicker.Value = Nothing
          End If
        End If

      End With

    End Sub
  End Class

End Namespace
