' Handles the events of an asset overview list screen: the filter panel, the results grid,
' keyboard shortcuts, and buttons that open a dialog or a details screen or call custom methods.
' Handlers share state through the configuration object _cfg, which supplies fields, data binder,
' refresh and error handling, and through the Grid_DATA cache. Every filter change re-checks the
' Filter button, clears the cached grid data, hides results once the screen has loaded, and ends
' in RefreshState. RefreshState derives a State from the filters and the cache and turns it into
' control permissions. The location, cage name and layer name filters form a chain, where each is
' cleared and made read-only when the one before it changes or is empty.
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Main.Screens.Asset_Overview.List
Imports System.Diagnostics.CodeAnalysis

Namespace Asset_Overview.List
Public Class BusinessLogic

  ' Auto-generated member variable to store the configuration of this screen.
  Private ReadOnly _cfg As GALROREN.Main.Screens.Asset_Overview.List.Configuration

  ' Store the state of your form.
  Private _currentState As State

  ' Returns the state of your form.
  Friend ReadOnly Property CurrentState() As State
    Get
      ' Holds whatever RefreshState last computed; before its first run this is the default value
      ' of State.
      Return _currentState
    End Get
  End Property

#Disable Warning IDE0060
  ''' <summary>
  ''' Every handler reads fields, binder and screen services through this stored configuration.
  ''' </summary>
  Public Sub New(ByVal config As GALROREN.Main.Screens.Asset_Overview.List.Configuration)
    ' Auto-generated constructor placed here by the UI Designer.
    _cfg = config
  End Sub
#Enable Warning IDE0060

  Public Sub EDITSTOCKLOCATION_COMPLETEBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim fields As Asset_Overview.List.Fields = _cfg.Fields

    Dim result As ScreenResult

    ' The dialog is seeded with the current cage and layer filter values, and its ScreenResult
    ' decides between refreshing and refocusing below.
    result = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StockLocation_Complete.Editor.Configuration), New GALROREN.Main.Screens.StockLocation_Complete.Editor.SpawnParameters() With {
         .StockCageStockLocationName = _cfg.Fields.InStockStockCageStockLocationNameFilterTextBox.Value,
         .StockLayerStockLocationName = _cfg.Fields.InStockStockLayerStockLocationNameFilterTextBox.Value
            })

    ' Refresh the data if a button other than CANCEL was clicked
    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
      ' A cancelled dialog still refreshes when HasRowVersionValidation is set, so that case both
      ' refreshes and moves focus to the first filter.
      _cfg.Refresh()
    End If

    ' On Cancel, focus returns to the first filter control.
    If result.Result = DialogResult.Cancel Then
      _cfg.SelectFirstFilter()
      Exit Sub
    End If

  End Sub

  Public Sub AssetStorage_AddButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim fields As Asset_Overview.List.Fields = _cfg.Fields

    Try
      ' The work is delegated to the custom methods object, and its result is kept on
      ' _cfg.CustomMethodResult where other code can read it.
      _cfg.CustomMethodResult = _cfg.CustomMethods.AssetStorage_AddButton_Click(sender, e)


      ' A message box appears only when the custom method supplied a message.
      If _cfg.CustomMethodResult.HasMessage Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If
    Catch ex As Exception
      ' Exceptions here are logged and swallowed, so unlike the SetAbortAndClose handlers below,
      ' the screen stays open.
      MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "AssetStorage_AddButton_Click")
    End Try

  End Sub

  Public Sub AssetStorage_EndButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim fields As Asset_Overview.List.Fields = _cfg.Fields

    Try
      ' Same delegation, message and logging pattern as the Add button above, for the End action.
      _cfg.CustomMethodResult = _cfg.CustomMethods.AssetStorage_EndButton_Click(sender, e)


      If _cfg.CustomMethodResult.HasMessage Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "AssetStorage_EndButton_Click")
    End Try

  End Sub

  ' Purpose: Handles the keyboard shortcuts for this screen
  Public Sub KeyDown(ByVal e As KeyEventArgs)

    Try
      With _cfg

        ' Check if the shortcut key was pressed
        Select Case True
          ' Select Case True takes the first case that is true, so order matters. F11 and Alt+C
          ' are matched but do nothing. Alt+F4 reaches the F4 case, because that case ignores Alt.
          Case e.KeyCode = Keys.F11

          Case e.Alt And e.KeyCode = Keys.C

          Case e.KeyCode = Keys.F4
            ' A zero-width expanded-filter column means the panel is collapsed, so the expand
            ' button is highlighted. Otherwise the collapse button is.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
          Case e.Alt And e.KeyCode = Keys.F
            ' The shortcut works only while the Filter button is editable, which the filter change
            ' handlers below control.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable Then
              .Fields.FilterPanelFilterButton.Select()
              ' The click handlers are called directly with Nothing for sender and e; neither
              ' handler reads its arguments.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
          Case e.Alt And e.KeyCode = Keys.L
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
          Case Else
            Exit Sub
        End Select

      End With

    Catch ex_solvExc As ScreenDataException
      ' A ScreenDataException carries its own parameter and user-facing text into the abort. Any
      ' other exception passes Nothing for those.
      _cfg.SetAbortAndClose(ex_solvExc, ex_solvExc.Message, ex_solvExc.ParameterText, ex_solvExc.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "KeyDown")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "KeyDown")
    Finally
      ' The Finally block checks the abort flag even when nothing was thrown in this call, and
      ' hands the screen to the main form's critical error handling.
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ' Auto-generated event handler for when the grid or data tab is clicked.
  ' Use code behind this method to refresh grids when switching tabs.
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)

    ' The grid is initialised lazily, on the first visit to the grid tab.
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    ' Only refresh the grid dirty or has no data
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
      ' A reload happens on first load, when the grid is dirty, or when the cached grid data is
      ' not valid. Otherwise switching tabs keeps the existing rows.
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
    End If

  End Sub

  ' Auto-generated event handler for when any grid button is clicked.
  ' Use code behind this method to open related screens off this grid.
  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

    Dim fields As Asset_Overview.List.Fields = _cfg.Fields

    ' switch on the button clicked
    Select Case buttonName

      Case "GRID_EDITASSETBUTTON"
        ' Rows without an AssetID open nothing, and any other button name is ignored by the
        ' Select.
        If row.Value(fields.Grid_Columns.AssetID) IsNot Nothing Then
          App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters() With
            {
              .AssetID = row.Value(fields.Grid_Columns.AssetID)
            }, False)
        End If

    End Select

  End Sub

  ' Called when a row is [double] clicked. Determines button precedence.
  Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

    ' A double-click acts as the Edit Asset button when that button is editable. It also acts when
    ' the button is read-only but neither a data action nor modal. Any other permission leaves the
    ' double-click without effect.
    Dim fields As Asset_Overview.List.Fields = _cfg.Fields

    ' Edit Asset
    If fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable OrElse
       (fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso
        Not fields.Grid_Columns.EditAssetButton.IsDataAction AndAlso
        Not fields.Grid_Columns.EditAssetButton.ControlPermissions.IsModal) Then
      Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
      Exit Sub
    End If

  End Sub

  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim fields As Asset_Overview.List.Fields = _cfg.Fields

    ' Clearing the cached grid data first means GetState reports no grid data until it is loaded
    ' again.
    Grid_DATA.CacheItem = Nothing

    ' The flag is set before Refresh is called, marking the filters as applied.
    _cfg.IsFilterButtonClicked = True

    _cfg.Refresh()

  End Sub

  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim fields As Asset_Overview.List.Fields = _cfg.Fields

    Grid_DATA.CacheItem = Nothing

    ' A fresh SpawnParameters discards any filter values the screen was opened with.
    _cfg.SpawnParameters = New SpawnParameters

    ' All four filters are emptied, which by RefreshState's rules leaves the cage and layer text
    ' boxes read-only.
    fields.LocationIDFilterComboBox.SelectedValue = Nothing

    fields.InStockStockCageStockLocationNameFilterTextBox.Value = Nothing
    fields.InStockStockLayerStockLocationNameFilterTextBox.Value = Nothing

    fields.ManufactureYearFilterComboBox.SelectedValue = Nothing

    ' Unlike the Filter button, clearing marks the filters as not applied before refreshing.
    _cfg.IsFilterButtonClicked = False

    _cfg.Refresh()


  End Sub

  ' Collapse the filter panel.
  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

    ' Focus moves to the first control of the content panel. This requires the content panel to be
    ' a TableLayoutPanel with at least one child, or the cast or Controls(0) throws.
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

  End Sub

  ' Expand the filter panel.
  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

    ' After expanding, focus goes to the first filter control.
    _cfg.SelectFirstFilter()

  End Sub

  Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Try
      With _cfg.Fields
        ' The Filter button is usable only while the filters are valid; otherwise it is shown but
        ' inactive (Invisible greys a button, as at load). The Alt+F shortcut checks this same permission.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
        End If

        ' A location change clears the cage name, the next step in the location → cage → layer
        ' chain.
        If Not .LocationIDFilterComboBox.SelectedValue.HasValue Then
          .InStockStockCageStockLocationNameFilterTextBox.Value = Nothing
        End If

        If .LocationIDFilterComboBox.SelectedValue.HasValue Then
          .InStockStockCageStockLocationNameFilterTextBox.Value = Nothing
        End If
        ' The selected location, which may be empty, is stored on the shared auto-populate helper
        ' as well as in the combo box.
        GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
        ' Any filter change invalidates the cached rows, so the grid counts as empty for GetState.
        Grid_DATA.CacheItem = Nothing

        ' Once the screen has loaded, a filter change marks the filters as not applied and hides
        ' the content panel. During initial load this step is skipped.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        ' RefreshState runs last so it sees the cleared cache and the updated filter values.
        RefreshState()

      End With

    Catch ex_solvExc As ScreenDataException
      _cfg.SetAbortAndClose(ex_solvExc, ex_solvExc.Message, ex_solvExc.ParameterText, ex_solvExc.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub InStockStockCageStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
        End If

        ' Changing the cage name clears the layer name, continuing the chain that RefreshState
        ' also enforces with read-only states.
        If .InStockStockCageStockLocationNameFilterTextBox.Value Is Nothing Then
          .InStockStockLayerStockLocationNameFilterTextBox.Value = Nothing
        End If

        If .InStockStockCageStockLocationNameFilterTextBox.Value IsNot Nothing Then
          .InStockStockLayerStockLocationNameFilterTextBox.Value = Nothing
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ex_solvExc As ScreenDataException
      _cfg.SetAbortAndClose(ex_solvExc, ex_solvExc.Message, ex_solvExc.ParameterText, ex_solvExc.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "InStockStockCageStockLocationNameFilterTextBox_TextChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "InStockStockCageStockLocationNameFilterTextBox_TextChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' The layer name ends the chain, so this handler clears no other filter; the remaining steps
  ''' match the handlers above.
  ''' </summary>
  Public Sub InStockStockLayerStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
        End If


        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ex_solvExc As ScreenDataException
      _cfg.SetAbortAndClose(ex_solvExc, ex_solvExc.Message, ex_solvExc.ParameterText, ex_solvExc.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "InStockStockLayerStockLocationNameFilterTextBox_TextChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "InStockStockLayerStockLocationNameFilterTextBox_TextChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Manufacture year stands outside the location chain, so it only re-checks the Filter button,
  ''' invalidates the cache and refreshes state.
  ''' </summary>
  Public Sub ManufactureYearFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
        End If


        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ex_solvExc As ScreenDataException
      _cfg.SetAbortAndClose(ex_solvExc, ex_solvExc.Message, ex_solvExc.ParameterText, ex_solvExc.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "ManufactureYearFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "ManufactureYearFilterComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub


  ''' <summary>
  ''' State's arguments are positional, so their order (no grid data, no cage name, no location)
  ''' must match State's constructor. Grid data counts as missing when the cache item is Nothing or
  ''' its data is empty.
  ''' </summary>
  Protected Function GetState() As State

    With _cfg.Fields
      Return New State(
        Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
        .InStockStockCageStockLocationNameFilterTextBox.Value Is Nothing,
        Not .LocationIDFilterComboBox.SelectedValue.HasValue)
    End With

  End Function

  ''' <summary>
  ''' Permissions follow three phases: reset each control, set state permissions from the current
  ''' State, then apply them. Applying before every state is set would show stale permissions.
  ''' </summary>
  Sub RefreshState()

    Try
      With _cfg.Fields
        ' Store the current state so others can use it (it is a Friend member).
        _currentState = GetState()

        ' Reset control states before working out the latest state.
        .GridTab.ControlPermissions.ResetState()
        .InStockStockCageStockLocationNameFilterTextBox.ControlPermissions.ResetState()
        .InStockStockLayerStockLocationNameFilterTextBox.ControlPermissions.ResetState()
        .EditStockLocation_CompleteButton.ControlPermissions.ResetState()
        .AssetStorage_AddButton.ControlPermissions.ResetState()
        .AssetStorage_EndButton.ControlPermissions.ResetState()
        ' For example, with no location chosen, GetState returns HasNoLocationIDFilter = True, so
        ' the cage text box becomes read-only.
        If _currentState.HasNoLocationIDFilter Then
          .InStockStockCageStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If
        ' Without a cage name, the layer text box is read-only. The same condition drops the
        ' complete-location button to Visible.
        If _currentState.HasNoInStockStockCageStockLocationNameFilter Then
          .InStockStockLayerStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If
        If _currentState.HasNoInStockStockCageStockLocationNameFilter Then
          .EditStockLocation_CompleteButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        End If
        ' Every filter change clears the cache, so right after one, HasNoGridData is True and both
        ' storage buttons drop to Visible until data is reloaded.
        If _currentState.HasNoGridData Then
          .AssetStorage_AddButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        End If
        If _currentState.HasNoGridData Then
          .AssetStorage_EndButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        End If
        ' Apply all modal and state permissions calculated above.
        .InStockStockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .InStockStockLayerStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .EditStockLocation_CompleteButton.ControlPermissions.ApplyPermissionType()
        .AssetStorage_AddButton.ControlPermissions.ApplyPermissionType()
        .AssetStorage_EndButton.ControlPermissions.ApplyPermissionType()

        ' Set minimum visible details
        .GridTab.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex_solvExc As ScreenDataException
      ' Errors while computing permissions go through the same abort-and-close path as the event
      ' handlers.
      _cfg.SetAbortAndClose(ex_solvExc, ex_solvExc.Message, ex_solvExc.ParameterText, ex_solvExc.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "RefreshState")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset_Overview\Asset_Overview.List\BusinessLogic.vb", "RefreshState")
    Finally
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

End Class
End Namespace
