' Runs a filtered report screen for sales order line processing. It reacts to filter edits, to the
' filter, clear, collapse and expand buttons, to keyboard shortcuts and to seven export buttons,
' and keeps button permissions in step with the filters and the cached summary grid data. Each
' filter change follows the same steps: it recomputes the filter button permission, drops the
' cached grid data, hides the content panel once the screen is initialised, and calls
' RefreshState, which rebuilds CurrentState through GetState and reapplies the export button
' permissions. The filter and clear buttons set IsFilterButtonClicked and call the configuration's
' Refresh, and RefreshGrids reloads the summary grid through the data binder when it needs to.
' Handlers with a Try block send exceptions to SetAbortAndClose and raise ScreenCriticalError in
' Finally, while the export handlers only log the exception and show its message.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ProcessingReport.Details

  ''' <summary>
  ''' Keeps only the last captured State of its own; every control, cache and flag it changes is
  ''' reached through _cfg or the shared data holders.
  ''' </summary>
  Public Class BusinessLogic

    '-----------------------------------------------------------------------------------
    '  non-visual members
    '-----------------------------------------------------------------------------------
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced as a whole on each RefreshState call and read back by the permission checks in that
    ''' same method.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Returns the State captured by the most recent RefreshState without recomputing it, so
    ''' callers see the snapshot from that call.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    '-----------------------------------------------------------------------------------
    '  form handler methods
    '-----------------------------------------------------------------------------------
    Public Sub New(ByVal config As Configuration)
      ' _cfg is ReadOnly, so every handler in this class works on the configuration given here.
      _cfg = config
    End Sub

    ''' <summary>
    ''' Export work is delegated to the custom methods. Failures are logged and shown but do not
    ''' close the screen, unlike the filter handlers. The result's message is shown if it has one.
    ''' </summary>
    Public Sub ExportSalesOrderLine_ProcessingButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
       Try
          ' The result goes on the shared configuration rather than into a local, so it can still
          ' be read after the handler returns. If the custom method throws, the assignment never
          ' runs and CustomMethodResult keeps the value from the previous call.
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_ProcessingButton_Click(sender, e)

          ' A result with no message counts as a silent success, and nothing is shown.
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          ' Every exception, ScreenDataException included, takes this path. IsAbortAndClose is
          ' never set here and there is no Finally, so no critical error is raised.
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same shape as ExportSalesOrderLine_ProcessingButton_Click; only the custom method called
    ''' differs. All seven export handlers repeat this body, so a change to their error handling has
    ''' to be made in each one.
    ''' </summary>
    Public Sub ExportSalesOrderLine_CheckedInBreakdownButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
       Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_CheckedInBreakdownButton_Click(sender, e)

          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

    Public Sub ExportSalesOrderLine_CheckInPhotoBreakdownButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
       Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_CheckInPhotoBreakdownButton_Click(sender, e)

          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

    Public Sub ExportSalesOrderLine_StockCageReSortBreakdownButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
       Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_StockCageReSortBreakdownButton_Click(sender, e)

          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

    Public Sub ExportSalesOrderLine_ProcessingBreakdownButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
       Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_ProcessingBreakdownButton_Click(sender, e)

          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

    Public Sub ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
       Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton_Click(sender, e)

          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Last of the seven export handlers, with the same delegate, show-message and log-on-failure
    ''' pattern as the others.
    ''' </summary>
    Public Sub ExportSalesOrderLine_DestructionBreakdownButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
       Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_DestructionBreakdownButton_Click(sender, e)

          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Screen-level shortcuts. F11 and Alt+C return at once without doing anything, F4 highlights
    ''' the expand or collapse button for the filter panel, and Alt+F and Alt+L act as the filter
    ''' and clear buttons.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg

          If e.KeyCode = Keys.F11 Then Exit Sub 'Before, the F11 key was used to produce the custom report.

          If e.Alt And e.KeyCode = Keys.C Then 'It clashes with the "Single View".
            Exit Sub
          End If

          If e.KeyCode = Keys.F4 Then
            ' A zero-width expanded filter column means the panel is collapsed, so the expand
            ' button is highlighted. Any other width highlights the collapse button.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If

          ElseIf e.Alt And e.KeyCode = Keys.F Then
            With .Fields
              ' The shortcut follows the button's permission: it runs only when the current
              ' permission is exactly Enable, so EnableButDirty or Disable makes Alt+F do nothing.
              If .FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable Then
                .FilterPanelFilterButton.Select()
                ' Passing Nothing for sender and e works because FilterButton_Click reads neither
                ' argument.
                _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
              End If
            End With

          ElseIf e.Alt And e.KeyCode = Keys.L Then
            With .Fields
              ' Same permission rule as Alt+F, applied to the clear button.
              ' ClearFilterButton_Click also ignores its arguments.
              If .FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable Then
                .FilterPanelClearButton.Select()
                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
              End If
            End With
          End If

        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        ' A ScreenDataException passes its parameter text and user message on. Any other exception
        ' uses the single-argument overload.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs on every path, including normal completion, and escalates only when IsAbortAndClose
        ' has been set.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    '-----------------------------------------------------------------------------------
    '  report-specific business logic
    '-----------------------------------------------------------------------------------
    Public Sub RefreshGrids_SalesOrderLine_ProcessingSummaryTab(ByVal sender As Object, ByVal e As EventArgs)
      ' The grid is initialised lazily, the first time this tab is refreshed.
      If Not _cfg.Fields.SalesOrderLine_ProcessingSummaryGrid.IsInitialised Then _cfg.Fields.SalesOrderLine_ProcessingSummaryGrid.Initialise()
      ' Reloads when the configuration is not yet initialised, when the grid is marked dirty, or
      ' when the cached data is not valid. Otherwise the rows already loaded are kept.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderLine_ProcessingSummaryGrid.IsDirty OrElse Not SalesOrderLine_ProcessingSummaryGrid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_SalesOrderLine_ProcessingSummaryGrid()
        ' The grid's dependency permission is enabled only after a reload, so a grid that was
        ' never loaded keeps whatever dependency permission it had.
        _cfg.Fields.SalesOrderLine_ProcessingSummaryGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
      End If
    End Sub
    ''' <summary>
    ''' Validates the filters, then forces a fresh query by dropping the cached grid data before it
    ''' asks the configuration to refresh.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
       ' Messages are gathered in a list and shown together, one per line, in a single box. Today
       ' only the date-order rule adds to it.
       Dim validationErrorMessageLineList As New List(Of String)

        ' Both values are nullable. If either is Nothing the comparison yields Nothing, which If
        ' treats as False, so a missing date passes this check. Example: From later than To adds
        ' the message, and the cache and refresh steps are skipped.
        If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then validationErrorMessageLineList.Add("'Date From' cannot be after 'Date To'")

        If validationErrorMessageLineList.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationErrorMessageLineList.ToArray()))
        Else
          ' With the cache cleared, GetState reports no grid data until a reload fills it again,
          ' so the export buttons stay EnableButDirty meanwhile.
          SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

        ' The flag is raised before Refresh runs. Every filter-change handler lowers it again once
        ' the screen is initialised.
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
        End If
      End With
    End Sub
    ''' <summary>
    ''' Restores the default filters: a new SpawnParameters, a one-month date window ending at
    ''' APSV.SysDate, and all five combo boxes empty. It then refreshes with IsFilterButtonClicked
    ''' lowered.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

        _cfg.SpawnParameters = New SpawnParameters()


        ' The ?. operator leaves Date From as Nothing when SysDate is Nothing instead of throwing.
        ' AddMonths(-1) keeps the day number where it can and moves to the last day of the shorter
        ' month otherwise, so the 31st lands on the 30th, 29th or 28th.
        .DateFromFilterDatePicker.Value = APSV.SysDate?.AddMonths(-1)

        .DateToFilterDatePicker.Value = APSV.SysDate


        ' The dependent boxes, service contract and asset model, are cleared here as well, rather
        ' than being left to their parent boxes.
        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

        .ServiceTypeIDFilterComboBox.SelectedValue = Nothing

        .ServiceContractIDFilterComboBox.SelectedValue = Nothing

        .AssetTypeIDFilterComboBox.SelectedValue = Nothing

        .AssetModelIDFilterComboBox.SelectedValue = Nothing


        ' Lowered before Refresh, the reverse of FilterButton_Click.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Collapses the panel, then moves focus starting from the content panel's first child control.
    ''' Controls(0) expects that panel to have at least one child.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      ' The panel is expanded first and focus then moves to the first filter.
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub


    ''' <summary>
    ''' Each filter handler follows the same steps: recompute the filter button permission, drop the
    ''' cached grid data, hide the results once initialised, then call RefreshState. Dropping the
    ''' cache is what makes GetState report no grid data, so all seven export buttons turn
    ''' EnableButDirty until the user filters again.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          ' Filters_IsValid chooses between Enable and EnableButDirty; the filter button is never
          ' disabled here.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If

          SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

          ' Guarded by IsInitialised, so changes made before the screen is initialised neither
          ' lower IsFilterButtonClicked nor hide the content panel.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          ' Called last, so GetState sees the cache that was cleared above.
          RefreshState()
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Mirrors the Date From handler for the upper end of the date window.
    ''' </summary>
    Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If

          SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Client and service type together decide the service contract list. This handler and the
    ''' service type handler have the same body apart from which control raises them.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If

          ' The contract selection is cleared first, so a contract chosen under the old client
          ' cannot outlive the change.
          .ServiceContractIDFilterComboBox.SelectedValue = Nothing

          ' Both the client and the service type must be selected. Example: a client is chosen but
          ' no service type, so the Else branch runs and the contract box is cleared and disabled
          ' rather than loaded.
          If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing AndAlso .ServiceTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
            ' Only the service type and client arguments vary. The two leading Nothing values and
            ' the four False flags are fixed. The result is kept in FILTER_PANEL_DATA and also
            ' bound to the combo box.
            FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get _
        (Nothing, _
        Nothing, _
        .ServiceTypeIDFilterComboBox.SelectedValue, _
        .ConsignmentClientIDFilterComboBox.SelectedValue, _
        False, False,
        False,
        False)

            ' A failed lookup becomes a ScreenDataException built from the cache item. The catch
            ' below passes it to SetAbortAndClose with its parameter text and user message, and
            ' Finally then raises ScreenCriticalError.
            If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)

            ' WFSV.IsSuppressEvents is raised only around Initialize and lowered straight after.
            ' Every dependent list in this class is loaded inside this same bracket.
            WFSV.IsSuppressEvents = True
            .ServiceContractIDFilterComboBox.Initialize _
            (FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
            WFSV.IsSuppressEvents = False

            ' The contract box is enabled only after its list loaded successfully, since a failure
            ' throws before this line.
            .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .ServiceContractIDFilterComboBox.Clear()
            .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
          End If

          ' The cache is dropped after the dependent list is rebuilt and before RefreshState, as
          ' in the other filter handlers.
          SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()

        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Same dependency rule as the client handler: the contract list reloads only when both the
    ''' client and the service type are set.
    ''' </summary>
    Public Sub ServiceTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If

          ' Cleared before the reload, for the same reason as in the client handler.
          .ServiceContractIDFilterComboBox.SelectedValue = Nothing

          If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing AndAlso .ServiceTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
            FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get _
        (Nothing, _
        Nothing, _
        .ServiceTypeIDFilterComboBox.SelectedValue, _
        .ConsignmentClientIDFilterComboBox.SelectedValue, _
        False, False,
        False,
        False)

            If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)

            WFSV.IsSuppressEvents = True
            .ServiceContractIDFilterComboBox.Initialize _
            (FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
            WFSV.IsSuppressEvents = False

            .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .ServiceContractIDFilterComboBox.Clear()
            .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
          End If

          SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' A leaf filter with no dependent list, so only the common steps run.
    ''' </summary>
    Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If

          SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Asset type alone drives the asset model list. Unlike the contract list, it needs only one
    ''' parent value.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If

          ' The model selection is cleared first, so a model from the previous type is never kept.
          .AssetModelIDFilterComboBox.SelectedValue = Nothing

          If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get _
          (Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)

            ' Same failure route as the contract lookup: the exception ends in SetAbortAndClose
            ' and then ScreenCriticalError.
            If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)

            ' Same bracket around Initialize as for the contract list.
            WFSV.IsSuppressEvents = True
      .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
            WFSV.IsSuppressEvents = False

      .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
      ' With no asset type chosen, the model box is emptied and disabled instead of loaded.
      .AssetModelIDFilterComboBox.Clear()
      .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
          End If

          SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' A leaf filter, like the service contract box; no other box depends on it.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields


          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If

          SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Checks the picker's own Min and Max range when focus leaves it, apart from the
    ''' From-before-To check in FilterButton_Click. An empty value is left as it is.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        If .DateFromFilterDatePicker.Value Is Nothing Then Exit Sub

        ' An out-of-range value is reported with the bound formatted as dd/MM/yyyy and then
        ' blanked, not clamped, so the user has to enter the date again.
        If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK(String.Format("'Date From' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
          .DateFromFilterDatePicker.Value = Nothing
        ElseIf .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK(String.Format("'Date From' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
          .DateFromFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Same range check as Date From, using the Date To picker's own bounds.
    ''' </summary>
    Public Sub DateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        If .DateToFilterDatePicker.Value Is Nothing Then Exit Sub

        ' As with Date From, the offending value is blanked after the message, not moved to the
        ' bound.
        If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK(String.Format("'Date To' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
          .DateToFilterDatePicker.Value = Nothing
        ElseIf .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK(String.Format("'Date To' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
          .DateToFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

    '-----------------------------------------------------------------------------------
    '  state
    '-----------------------------------------------------------------------------------
    Protected Function GetState() As State
      ' Builds a fresh State from two conditions. The first is true when Date From, Date To or the
      ' consignment client is missing. The second is true when no grid data is cached or
      ' GeneralHelpers.IsEmpty finds the cached data empty. Service type, contract, asset type and
      ' asset model do not affect it.
      With _cfg.Fields
        Return New State( _
        .DateFromFilterDatePicker.Value Is Nothing OrElse .DateToFilterDatePicker.Value Is Nothing OrElse .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing, _
        SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem.Data))
      End With
    End Function
    ''' <summary>
    ''' Recomputes CurrentState and turns it into permissions for the seven export buttons by
    ''' resetting, setting the state permission, then applying. Either flag alone makes a button
    ''' EnableButDirty, because the paired If blocks act as an OR. Example: dates and client are set
    ''' but a filter change dropped the cache, so the first flag is false, the second true, and all
    ''' seven buttons become EnableButDirty.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          'capture the current state
          _currentState = GetState()

          ' set the permissions on all controls
          .SalesOrderLine_ProcessingSummaryTab.ControlPermissions.ResetState()
          ' Every reset runs before any StatePermissionType is written, so the resets cannot undo
          ' the writes below.
          .ExportSalesOrderLine_ProcessingButton.ControlPermissions.ResetState()
          .ExportSalesOrderLine_CheckedInBreakdownButton.ControlPermissions.ResetState()
          .ExportSalesOrderLine_CheckInPhotoBreakdownButton.ControlPermissions.ResetState()
          .ExportSalesOrderLine_StockCageReSortBreakdownButton.ControlPermissions.ResetState()
          .ExportSalesOrderLine_ProcessingBreakdownButton.ControlPermissions.ResetState()
          .ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton.ControlPermissions.ResetState()
          .ExportSalesOrderLine_DestructionBreakdownButton.ControlPermissions.ResetState()

          ' Each button gets two checks writing the same value, so one of them being true is
          ' enough.
          If _currentState.HasNoDateFromOrDateToOrConsignmentClientID Then
              .ExportSalesOrderLine_ProcessingButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoSalesOrderLine_ProcessingSummaryGridData Then
              .ExportSalesOrderLine_ProcessingButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoDateFromOrDateToOrConsignmentClientID Then
              .ExportSalesOrderLine_CheckedInBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoSalesOrderLine_ProcessingSummaryGridData Then
              .ExportSalesOrderLine_CheckedInBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoDateFromOrDateToOrConsignmentClientID Then
              .ExportSalesOrderLine_CheckInPhotoBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoSalesOrderLine_ProcessingSummaryGridData Then
              .ExportSalesOrderLine_CheckInPhotoBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoDateFromOrDateToOrConsignmentClientID Then
              .ExportSalesOrderLine_StockCageReSortBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoSalesOrderLine_ProcessingSummaryGridData Then
              .ExportSalesOrderLine_StockCageReSortBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoDateFromOrDateToOrConsignmentClientID Then
              .ExportSalesOrderLine_ProcessingBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoSalesOrderLine_ProcessingSummaryGridData Then
              .ExportSalesOrderLine_ProcessingBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoDateFromOrDateToOrConsignmentClientID Then
              .ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoSalesOrderLine_ProcessingSummaryGridData Then
              .ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoDateFromOrDateToOrConsignmentClientID Then
              .ExportSalesOrderLine_DestructionBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If
          If _currentState.HasNoSalesOrderLine_ProcessingSummaryGridData Then
              .ExportSalesOrderLine_DestructionBreakdownButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnableButDirty
          End If

          ' Applied only after both flags have been checked for every button, so each button is
          ' applied once with its final state permission.
          .ExportSalesOrderLine_ProcessingButton.ControlPermissions.ApplyPermissionType()
          .ExportSalesOrderLine_CheckedInBreakdownButton.ControlPermissions.ApplyPermissionType()
          .ExportSalesOrderLine_CheckInPhotoBreakdownButton.ControlPermissions.ApplyPermissionType()
          .ExportSalesOrderLine_StockCageReSortBreakdownButton.ControlPermissions.ApplyPermissionType()
          .ExportSalesOrderLine_ProcessingBreakdownButton.ControlPermissions.ApplyPermissionType()
          .ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton.ControlPermissions.ApplyPermissionType()
          .ExportSalesOrderLine_DestructionBreakdownButton.ControlPermissions.ApplyPermissionType()

          ' The summary tab is reset and applied, but this method sets no StatePermissionType for
          ' it.
          .SalesOrderLine_ProcessingSummaryTab.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        ' Same exception handling as the other handlers; a failure while applying permissions
        ' escalates through ScreenCriticalError in Finally.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


  End Class

End Namespace
