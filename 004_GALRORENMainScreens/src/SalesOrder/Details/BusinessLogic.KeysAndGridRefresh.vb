' Drives the sales order details screen's audit trail buttons, keyboard shortcuts and per-tab grid
' refreshes, all through the shared _cfg object that holds the fields, data binder and business
' logic. Export buttons build a Report for the current SalesOrderID and open it as a PDF, while
' send buttons hand off to BusinessLogic send methods. KeyDown turns function keys and Alt
' shortcuts into focus moves or save and cancel actions for whichever tab is selected, and routes
' failures into the screen's abort-and-close path. Each grid refresh initialises its grid on first
' use and rebinds data only when the screen, grid or cached data call for it.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Reports.SalesOrder_Summary.Custom
Imports GALROREN.Common.Structures
Namespace SalesOrder.Details
Partial Public Class BusinessLogic


#Region "Audit Trail Tab Control - Audit Trail Buttons"

    ''' <summary>
    ''' Exports the current sales order as a PDF using the Report flag pattern False, True, False,
    ''' False.
    ''' </summary>
    Sub AuditTrail_ExportSalesOrder_TriageConsignmentButton_Click(sender As Object, e As EventArgs)
        Dim F As Fields = _cfg.Fields

        Try
            ' The disposal export differs only in the first two Report flags (True, False there,
            ' False, True here), so swapping them swaps which report is produced.
            Dim rpt = New ReportHelper(New Report(F.SalesOrderID, False, True, False, False))
            ' OpenAsPDF signals failure by returning False rather than throwing, and the reason is
            ' left in ErrorMessage for the user.
            If Not rpt.OpenAsPDF() Then
                MessageBoxHelper.ShowOK(rpt.ErrorMessage)
            End If
        Catch ex as CacheItemException
            ' A CacheItemException carries a user-facing message, so it is both logged and shown.
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Catch ex as Exception
            ' Any other exception is only logged and the user gets no message.
            MainForm.LogCustomMethodException(ex)
        End Try
    End Sub

    Sub AuditTrail_ExportSalesOrder_DisposalButton_Click(sender As Object, e As EventArgs)
        Dim F As Fields = _cfg.Fields

        Try
            ' Same handling as the triage consignment export, with only the Report flags changed.
            Dim rpt = New ReportHelper(New Report(F.SalesOrderID, True, False, False, False))
            If Not rpt.OpenAsPDF() Then
                MessageBoxHelper.ShowOK(rpt.ErrorMessage)
            End If
        Catch ex as CacheItemException
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Catch ex as Exception
            MainForm.LogCustomMethodException(ex)
        End Try
    End Sub

    Sub AuditTrail_SendDispsoalServiceSummaryButton_Click(sender As Object, e As EventArgs)
        Dim F As Fields = _cfg.Fields
        ' Calls through _cfg.BusinessLogic with no Try block, so any exception from the send
        ' escapes this click handler to its caller.
        _cfg.BusinessLogic.SendDisposalServiceSummary()

    End Sub

    Sub AuditTrail_SendTriageConsignmentServiceSummaryButton_Click(sender As Object, e As EventArgs)
        Dim F As Fields = _cfg.Fields
        ' Same delegation pattern as the disposal summary, and it also has no local exception
        ' handling.
        _cfg.BusinessLogic.SendTriageConsignmentServiceSummary()

    End Sub

    Sub AuditTrail_SendTriageOriginatorServiceSummaryButton_Click(sender As Object, e As EventArgs)
        Dim F As Fields = _cfg.Fields
        ' Same delegation pattern, with no local exception handling.
        _cfg.BusinessLogic.SendTriageOriginatorServiceSummary()

    End Sub

    Sub AuditTrail_SendRepatriationServiceSummaryButton_Click(sender As Object, e As EventArgs)
        Dim F As Fields = _cfg.Fields
        ' Same delegation pattern, with no local exception handling.
        _cfg.BusinessLogic.SendRepatriationServiceSummary()

    End Sub

#End Region


  ''' <summary>
  ''' Handles one key per call through a nested Else chain, so only the first matching branch runs.
  ''' F7 and F8 move focus, and F12 and F11 only focus the selected tab's save or cancel button.
  ''' Alt+S and Alt+C also run the handler, but only when that button's permission is Enabled.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)

    Try
      With _cfg
        If e.KeyCode = Keys.F7 Then
          ' F7 and F8 differ only in the direction flag passed to SelectNextControl.
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)   'select next
        Else
          If e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)  'select previous
          Else
            If e.KeyCode = Keys.F12 Then
              ' Each tab name is tested on its own, so a selected tab matching none of these six
              ' names leaves focus where it is.
              If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
              If .Fields.Tabs.SelectedTab = "SalesOrderLine" Then _cfg.Fields.SalesOrderLineSaveButton.Select()
              If .Fields.Tabs.SelectedTab = "SalesOrderTransferLine" Then _cfg.Fields.SalesOrderTransferLineSaveButton.Select()
              If .Fields.Tabs.SelectedTab = "SalesOrderAssetType" Then _cfg.Fields.SalesOrderAssetTypeSaveButton.Select()
              If .Fields.Tabs.SelectedTab = "InvoiceSettings" Then _cfg.Fields.InvoiceSettingsSaveButton.Select()
              If .Fields.Tabs.SelectedTab = "SalesOrderFile" Then _cfg.Fields.SalesOrderFileSaveButton.Select()
            Else
              ' Comparison binds tighter than And, so this reads as Alt held and key S. For
              ' example, Alt+S on the SalesOrderLine tab with its save button Enabled focuses that
              ' button and runs SalesOrderLineSaveButton_Click. If the button is Hidden or
              ' Disabled, nothing happens.
              If e.Alt And e.KeyCode = Keys.S Then
                ' The button is selected before its handler runs, as with a real click, and the
                ' handler receives Nothing for sender and e, so save handlers must not depend on
                ' those arguments.
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                  _cfg.Fields.MainSaveButton.Select()
                  _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
                If .Fields.SalesOrderLineSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "SalesOrderLine" Then
                  _cfg.Fields.SalesOrderLineSaveButton.Select()
                  _cfg.BusinessLogic.SalesOrderLineSaveButton_Click(Nothing, Nothing)
                End If
                If .Fields.SalesOrderTransferLineSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "SalesOrderTransferLine" Then
                  _cfg.Fields.SalesOrderTransferLineSaveButton.Select()
                  _cfg.BusinessLogic.SalesOrderTransferLineSaveButton_Click(Nothing, Nothing)
                End If
                If .Fields.SalesOrderAssetTypeSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "SalesOrderAssetType" Then
                  _cfg.Fields.SalesOrderAssetTypeSaveButton.Select()
                  _cfg.BusinessLogic.SalesOrderAssetTypeSaveButton_Click(Nothing, Nothing)
                End If
                If .Fields.InvoiceSettingsSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "InvoiceSettings" Then
                  _cfg.Fields.InvoiceSettingsSaveButton.Select()
                  _cfg.BusinessLogic.InvoiceSettingsSaveButton_Click(Nothing, Nothing)
                End If
                If .Fields.SalesOrderFileSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "SalesOrderFile" Then
                  _cfg.Fields.SalesOrderFileSaveButton.Select()
                  _cfg.BusinessLogic.SalesOrderFileSaveButton_Click(Nothing, Nothing)
                End If
              Else
                ' Like F12, F11 only moves focus and does not cancel anything.
                If e.KeyCode = Keys.F11 Then
                  If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
                  If .Fields.Tabs.SelectedTab = "SalesOrderLine" Then _cfg.Fields.SalesOrderLineCancelButton.Select()
                  If .Fields.Tabs.SelectedTab = "SalesOrderTransferLine" Then _cfg.Fields.SalesOrderTransferLineCancelButton.Select()
                  If .Fields.Tabs.SelectedTab = "SalesOrderAssetType" Then _cfg.Fields.SalesOrderAssetTypeCancelButton.Select()
                  If .Fields.Tabs.SelectedTab = "InvoiceSettings" Then _cfg.Fields.InvoiceSettingsCancelButton.Select()
                  If .Fields.Tabs.SelectedTab = "SalesOrderFile" Then _cfg.Fields.SalesOrderFileCancelButton.Select()
                Else
                  ' Alt+C follows the same permission and tab check as Alt+S.
                  If e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                      _cfg.Fields.MainCancelButton.Select()
                      ' Every tab's cancel shortcut calls the single CancelButton_Click, whereas
                      ' save has a separate handler per tab.
                      _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.SalesOrderLineCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "SalesOrderLine" Then
                      _cfg.Fields.SalesOrderLineCancelButton.Select()
                      _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.SalesOrderTransferLineCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "SalesOrderTransferLine" Then
                      _cfg.Fields.SalesOrderTransferLineCancelButton.Select()
                      _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.SalesOrderAssetTypeCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "SalesOrderAssetType" Then
                      _cfg.Fields.SalesOrderAssetTypeCancelButton.Select()
                      _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.InvoiceSettingsCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "InvoiceSettings" Then
                      _cfg.Fields.InvoiceSettingsCancelButton.Select()
                      _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.SalesOrderFileCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "SalesOrderFile" Then
                      _cfg.Fields.SalesOrderFileCancelButton.Select()
                      _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      End With
    Catch ex As ScreenDataException
      ' A ScreenDataException supplies its message, parameter text and user message to the abort.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' Other exceptions pass only the exception object.
      _cfg.SetAbortAndClose(ex)
    Finally
      ' This is checked in Finally, so the critical-error path also runs when no exception reached
      ' this method but the abort flag is set, for example by a save or cancel handler called
      ' above.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Refreshes the sales order line grid, guarded by the tab's filters.
  ''' </summary>
  Public Sub RefreshGrids_SalesOrderLineTab(sender As Object, e As EventArgs)
    ' Skips the refresh while a tab filter refresh is running or filter events are still pending,
    ' so the grid is not reloaded in the middle of a filter change.
    If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub

    ' When the filters are invalid, the grid is cleared and its dependency permission set to
    ' Hidden instead of being loaded.
    If _cfg.DataBinder.SalesOrderLineTabFilters_IsValid() Then

      ' The grid is initialised on its first refresh only.
      If Not _cfg.Fields.SalesOrderLineGrid.IsInitialised Then _cfg.Fields.SalesOrderLineGrid.Initialise()

      ' State is refreshed on every valid call, even when the data reload below is skipped.
      _cfg.BusinessLogic.RefreshState_SalesOrderLineGrid()

      ' Rebinds only if the screen is not yet initialised, the grid is dirty or its cached data is
      ' invalid. For example, an initialised screen with a clean grid and valid data skips the
      ' reload and leaves the permission unchanged.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderLineGrid.IsDirty OrElse Not SalesOrderLineGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_SalesOrderLineGrid()
        ' Enabled is set only after a reload, which undoes a Hidden set by an earlier
        ' invalid-filter pass.
        _cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType =  RalnoRo.WinForms.Security.PermissionType.Enabled
      End If
    Else
      _cfg.Fields.SalesOrderLineGrid.Clear()
      _cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType =  RalnoRo.WinForms.Security.PermissionType.Hidden
    End If

  End Sub

  ''' <summary>
  ''' Same filter guard and reload rules as the sales order line grid, applied to the transfer line
  ''' grid.
  ''' </summary>
  Public Sub RefreshGrids_SalesOrderTransferLineTab(sender As Object, e As EventArgs)
    If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub

    If _cfg.DataBinder.SalesOrderTransferLineTabFilters_IsValid() Then

      If Not _cfg.Fields.SalesOrderTransferLineGrid.IsInitialised Then _cfg.Fields.SalesOrderTransferLineGrid.Initialise()

      _cfg.BusinessLogic.RefreshState_SalesOrderTransferLineGrid()

      If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderTransferLineGrid.IsDirty OrElse Not SalesOrderTransferLineGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_SalesOrderTransferLineGrid()
        _cfg.Fields.SalesOrderTransferLineGrid.ControlPermissions.DependencyPermissionType =  RalnoRo.WinForms.Security.PermissionType.Enabled
      End If
    Else
      _cfg.Fields.SalesOrderTransferLineGrid.Clear()
      _cfg.Fields.SalesOrderTransferLineGrid.ControlPermissions.DependencyPermissionType =  RalnoRo.WinForms.Security.PermissionType.Hidden
    End If

  End Sub

  ''' <summary>
  ''' Unlike the sales order line tabs, there is no filter check and no RefreshState call, so this
  ''' grid is never cleared or hidden here.
  ''' </summary>
  Public Sub RefreshGrids_StockLocation_DeliveryPalletTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.StockLocation_DeliveryPalletGrid.IsInitialised Then _cfg.Fields.StockLocation_DeliveryPalletGrid.Initialise()

    ' Same reload rule: not initialised, dirty, or invalid cached data.
    If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocation_DeliveryPalletGrid.IsDirty OrElse Not StockLocation_DeliveryPalletGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_StockLocation_DeliveryPalletGrid()
      _cfg.Fields.StockLocation_DeliveryPalletGrid.ControlPermissions.DependencyPermissionType =  RalnoRo.WinForms.Security.PermissionType.Enabled
    End If

  End Sub

  ''' <summary>
  ''' Calls RefreshState like the filtered tabs, but has no filter guard.
  ''' </summary>
  Public Sub RefreshGrids_SalesOrderAssetTypeTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.SalesOrderAssetTypeGrid.IsInitialised Then _cfg.Fields.SalesOrderAssetTypeGrid.Initialise()

    _cfg.BusinessLogic.RefreshState_SalesOrderAssetTypeGrid()

    ' The dependency permission is only ever set to Enabled here, after a reload.
    If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderAssetTypeGrid.IsDirty OrElse Not SalesOrderAssetTypeGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_SalesOrderAssetTypeGrid()
      _cfg.Fields.SalesOrderAssetTypeGrid.ControlPermissions.DependencyPermissionType =  RalnoRo.WinForms.Security.PermissionType.Enabled
    End If

  End Sub

  ''' <summary>
  ''' Same shape as the delivery pallet refresh, with lazy initialisation and a conditional reload
  ''' and no state refresh.
  ''' </summary>
  Public Sub RefreshGrids_SalesOrderFileTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.SalesOrderFileGrid.IsInitialised Then _cfg.Fields.SalesOrderFileGrid.Initialise()

    ' Reloads on the same three conditions as the other grids.
    If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderFileGrid.IsDirty OrElse Not SalesOrderFileGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_SalesOrderFileGrid()
      _cfg.Fields.SalesOrderFileGrid.ControlPermissions.DependencyPermissionType =  RalnoRo.WinForms.Security.PermissionType.Enabled
    End If

  End Sub


End Class
End Namespace
