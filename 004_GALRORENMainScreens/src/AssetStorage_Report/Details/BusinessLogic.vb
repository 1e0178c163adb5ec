' Runs the two-tab asset storage report screen: a filter panel with two dates and three combo
' boxes drives an asset grid and a summary grid, and each grid has its own export button. Editing
' any filter re-checks the filters, clears the cached data of both grids, hides the content once
' the screen is initialised and recomputes state, which disables the exports until data is
' reloaded. Clicking Filter checks the date order, clears both caches, sets IsFilterButtonClicked
' and refreshes the configuration. The tab refresh handlers then reload a grid when needed. Most
' handlers send failures to SetAbortAndClose and escalate in a Finally block.
#Region "Imported Namespaces"
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Constants

#End Region
Namespace AssetStorage_Report.Details

  ''' <summary>
  ''' Holds no screen data of its own: every control, data binder and flag is reached through the
  ''' configuration passed to the constructor.
  ''' </summary>
  Public Class BusinessLogic
#Region "Member Variables"

    ''' <summary>
    ''' Set once in the constructor, and every handler in this class depends on it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState and read from outside through CurrentState, so it holds
    ''' whatever the most recent RefreshState computed.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Only stores the configuration; the grids and permissions are set up later by the refresh and
    ''' state methods.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

    ''' <summary>
    ''' Any tab switch triggers a full configuration refresh rather than working on a single grid.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

#Region "Custom Button Click Events"

    Public Sub ExportAssetStorageButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Try
          ' The export is handed to the custom method. Its exceptions are logged and shown rather
          ' than aborting the screen, and the result's message is shown when it carries one.
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportAssetStorageButton_Click(sender, e)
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
    ''' Uses the same custom-method, message and exception handling as the asset storage export, but
    ''' calls the summary export method.
    ''' </summary>
    Public Sub ExportAssetStorage_SummaryButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.ExportAssetStorage_SummaryButton_Click(sender, e)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
        End Try
      End With
    End Sub

#End Region

#Region "Keyboard Events"

    ''' <summary>
    ''' Keys not matched here fall through with nothing done; matched keys leave early with Exit
    ''' Sub.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          ' Here we can disable any of the default event keystrokes e.g F11, ctrl + Nnn etc.
          If (e.KeyCode = Keys.F11) Then
            Exit Sub
          ElseIf (e.Alt And e.KeyCode = Keys.C) Then
            Exit Sub
          ElseIf (e.KeyCode = Keys.F4) Then
            ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights
            ' the button that would toggle it from its current state.
            If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              ' Filter Pane is Collapsed
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              ' Filter Pane is Expanded
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          ElseIf (e.Alt And e.KeyCode = Keys.F) Then ' Alt + F = Filter Button Click
            With .Fields.FilterPanelFilterButton
              ' Alt+F does nothing unless the Filter button's current permission is Enabled, so
              ' the shortcut cannot bypass a disabled button; focus moves to the button before the
              ' click logic runs.
              If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                .Select()
                _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
              End If
            End With
            Exit Sub
          ElseIf (e.Alt And e.KeyCode = Keys.L) Then ' Alt + L = Clear Button Click
            ' Alt+L follows the same permission check and focus move, then runs the Clear logic.
            With .Fields.FilterPanelClearButton
              If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                .Select()
                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
              End If
            End With
            Exit Sub
          End If
        End With

      Catch ex1 As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs after both success and failure, so the screen is escalated whenever the abort flag
        ' is set on the configuration.
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Refresh Grids"

    ''' <summary>
    ''' The grid is initialised the first time its tab is refreshed. Data is reloaded only when the
    ''' screen is not yet initialised, the grid is dirty, or its cached data is not valid; otherwise
    ''' the existing rows stay.
    ''' </summary>
    Public Sub RefreshGrids_AssetStorageTab(sender As Object, e As EventArgs)
      If (Not _cfg.Fields.AssetStorageGrid.IsInitialised) Then _cfg.Fields.AssetStorageGrid.Initialise()
      If (Not _cfg.IsInitialised OrElse _cfg.Fields.AssetStorageGrid.IsDirty OrElse Not AssetStorageGrid_DATA.IsValid()) Then
        _cfg.DataBinder.Refresh_AssetStorageGrid()
        ' Reset dependency permissions after data is refreshed
        _cfg.Fields.AssetStorageGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
      End If
    End Sub

    ''' <summary>
    ''' Same lazy initialisation, reload conditions and permission reset as the asset storage tab,
    ''' applied to the summary grid.
    ''' </summary>
    Public Sub RefreshGrids_AssetStorage_SummaryTab(sender As Object, e As EventArgs)
      If (Not _cfg.Fields.AssetStorage_SummaryGrid.IsInitialised) Then _cfg.Fields.AssetStorage_SummaryGrid.Initialise()
      If (Not _cfg.IsInitialised OrElse _cfg.Fields.AssetStorage_SummaryGrid.IsDirty OrElse Not AssetStorage_SummaryGrid_DATA.IsValid()) Then
        _cfg.DataBinder.Refresh_AssetStorage_SummaryGrid()
        ' Reset dependency permissions after data is refreshed
        _cfg.Fields.AssetStorage_SummaryGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
      End If
    End Sub

#End Region

#Region "Custom Button Clicks"

    ''' <summary>
    ''' Only the edit-asset button name is handled; any other name falls through the Select Case
    ''' with no action.
    ''' </summary>
    Public Sub AssetStorageGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "ASSETSTORAGEGRID_EDITASSETBUTTON"
            ' The Asset details screen opens with the row's AssetID, but only when the row's
            ' SalesOrderLineID cell is not Nothing; otherwise the click does nothing.
            If row(Fields.AssetStorageGrid_Columns.SalesOrderLineID) IsNot Nothing Then
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Asset.Details.Configuration), New Asset.Details.SpawnParameters() With {.AssetID = row(Fields.AssetStorageGrid_Columns.AssetID)})
            End If

        End Select
      End With
    End Sub

#End Region

#Region "Grid Event Handlers"

    ''' <summary>
    ''' A double click acts like the edit button when that button is Enabled, or Visible and neither
    ''' a data action nor modal. For example, a Visible, non-modal, non-data-action button still
    ''' opens the asset, but a Disabled one does not.
    ''' </summary>
    Friend Sub AssetStorageGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If (Fields.AssetStorageGrid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled) _
            OrElse (Fields.AssetStorageGrid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Visible _
                    AndAlso Not Fields.AssetStorageGrid_Columns.EditAssetButton.IsDataAction _
                    AndAlso Not Fields.AssetStorageGrid_Columns.EditAssetButton.ControlPermissions.IsModal) Then
          AssetStorageGrid_ButtonClick(sender, "ASSETSTORAGEGRID_EDITASSETBUTTON", row)
        End If
      End With
    End Sub

#End Region

#Region "Filter Events"

    ''' <summary>
    ''' Errors are collected in a list and shown together in one message box. When any exist, the
    ''' method returns before the caches, the flag or the refresh are touched.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim errors As New List(Of String)()
        ' Both dates must be set for the check to apply, so a range with one open end passes. From
        ' 10/05 with To 01/05 is rejected; equal dates pass.
        If (.FromDateFilterDatePicker.Value.HasValue And .ToDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value.Value > .ToDateFilterDatePicker.Value.Value) Then errors.Add("'From Date' cannot be after 'To Date'")
        If (errors.Count > 0) Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))
          Exit Sub
        End If
        ' Clearing both caches before the refresh means the next grid refresh cannot reuse rows
        ' fetched under the old filters.
        AssetStorageGrid_DATA.CacheItem = Nothing
        AssetStorage_SummaryGrid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Besides blanking all five filter controls, it replaces the spawn parameters with a new
    ''' instance, so filter values the screen was opened with are dropped too.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        AssetStorageGrid_DATA.CacheItem = Nothing
        AssetStorage_SummaryGrid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters
        .FromDateFilterDatePicker.Value = Nothing
        .ToDateFilterDatePicker.Value = Nothing
        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
        .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' After collapsing, focus moves to the first child control of the content panel, so that panel
    ''' must contain at least one control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
    End Sub

    ''' <summary>
    ''' After expanding, focus moves to the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

#End Region

#Region "Filter Property Changed Events"

    ''' <summary>
    ''' The Filter button's modal permission follows Filters_IsValid. Both caches are cleared, so
    ''' the RefreshState call at the end reports an invalid grid and disables both exports.
    ''' </summary>
    Public Sub FromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          AssetStorageGrid_DATA.CacheItem = Nothing
          AssetStorage_SummaryGrid_DATA.CacheItem = Nothing
          ' Before initialisation the content panel is left alone. Afterwards any filter edit
          ' cancels the previous Filter click and hides the results until Filter is clicked again.
          If (_cfg.IsInitialised) Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Same sequence as the From date handler: filter validity, cache clearing, hiding the content
    ''' once initialised, then a state refresh.
    ''' </summary>
    Public Sub ToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          AssetStorageGrid_DATA.CacheItem = Nothing
          AssetStorage_SummaryGrid_DATA.CacheItem = Nothing
          If (_cfg.IsInitialised) Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Same sequence as the date handlers, triggered by a new consignment client selection.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          AssetStorageGrid_DATA.CacheItem = Nothing
          AssetStorage_SummaryGrid_DATA.CacheItem = Nothing
          If (_cfg.IsInitialised) Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Same sequence as the date handlers, triggered by a new asset type selection.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          AssetStorageGrid_DATA.CacheItem = Nothing
          AssetStorage_SummaryGrid_DATA.CacheItem = Nothing
          If (_cfg.IsInitialised) Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Same sequence as the date handlers, triggered by a new asset model selection.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
          End If
          AssetStorageGrid_DATA.CacheItem = Nothing
          AssetStorage_SummaryGrid_DATA.CacheItem = Nothing
          If (_cfg.IsInitialised) Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex1 As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


#End Region

#Region "Filter Lost Focus Prevention Events"

    ''' <summary>
    ''' A date outside the picker's MinValue and MaxValue is reported and blanked when focus leaves.
    ''' Because the first check blanks the value, the second check then sees no value, so at most
    ''' one message appears.
    ''' </summary>
    Public Sub FromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If (.FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value.Value < .FromDateFilterDatePicker.MinValue) Then
          MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MinValue))
          .FromDateFilterDatePicker.Value = Nothing
        End If
        If (.FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value.Value > .FromDateFilterDatePicker.MaxValue) Then
          MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MaxValue))
          .FromDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Applies the same range check and blanking to the To date, using that picker's own limits.
    ''' </summary>
    Public Sub ToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If (.ToDateFilterDatePicker.Value.HasValue AndAlso .ToDateFilterDatePicker.Value.Value < .ToDateFilterDatePicker.MinValue) Then
          MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MinValue))
          .ToDateFilterDatePicker.Value = Nothing
        End If
        If (.ToDateFilterDatePicker.Value.HasValue AndAlso .ToDateFilterDatePicker.Value.Value > .ToDateFilterDatePicker.MaxValue) Then
          MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MaxValue))
          .ToDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

#End Region

#Region "State Management"

    ''' <summary>
    ''' Passes True to State only when both grid caches are Nothing. If either grid still holds
    ''' cached data, it passes False.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(AssetStorageGrid_DATA.CacheItem Is Nothing AndAlso AssetStorage_SummaryGrid_DATA.CacheItem Is Nothing)
      End With
    End Function

    ''' <summary>
    ''' Each tab and export permission is reset before the state rule is applied, and
    ''' ApplyPermissionType runs last, so the controls reflect only this call's state.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()
          ' Set permission for tabs
          .AssetStorageTab.ControlPermissions.ResetState()
          .AssetStorage_SummaryTab.ControlPermissions.ResetState()

          .ExportAssetStorageButton.ControlPermissions.ResetState()
          .ExportAssetStorage_SummaryButton.ControlPermissions.ResetState()

          ' The same state flag governs both export buttons, so they are always enabled or
          ' disabled together.
          If (_currentState.HasInvalidGrid) Then
            .ExportAssetStorageButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
          End If

          If (_currentState.HasInvalidGrid) Then
            .ExportAssetStorage_SummaryButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
          End If

          .ExportAssetStorageButton.ControlPermissions.ApplyPermissionType()
          .ExportAssetStorage_SummaryButton.ControlPermissions.ApplyPermissionType()
          .AssetStorageTab.ControlPermissions.ApplyPermissionType()
          .AssetStorage_SummaryTab.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex1 As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

  End Class

End Namespace
