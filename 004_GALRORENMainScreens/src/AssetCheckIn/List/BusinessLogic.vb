' Implements the behaviour of an asset check-in list screen: filter panel input, grid actions,
' keyboard shortcuts, Excel export and the enabled state of the export button and grid tab. Every
' handler works through one shared Configuration object, which holds the screen's fields, data
' binder and flags such as IsInitialised, IsFilterButtonClicked and IsAbortAndClose. Changing any
' filter clears Grid_DATA.CacheItem, hides the content panel once the screen is initialised, and
' calls RefreshState, so the export button stays disabled until a new search loads data. Most
' handlers catch errors by flagging the configuration for abort and close, then report a critical
' screen error in their Finally block.
Imports System.Windows.Forms
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports
Imports GALROREN.Common.Reports.AssetCheckIn.Excel
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Filters
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Namespace AssetCheckIn.List
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration passed in by the caller; every handler reads fields, the data
  ''' binder and screen flags through it, so this class keeps no screen state of its own apart from
  ''' the last computed State.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#Region "Helper Functions"

#End Region

#Region "Toolbar & Key Events"

  ''' <summary>
  ''' Builds the report from the filter values as they are now, not from those of the last search.
  ''' The sales order comes from the SalesOrderID field set by the selector dialog, not from the
  ''' selector's display text.
  ''' </summary>
  Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      Try

        Dim helper As New ReportHelper(
          New Report(
            .DateFromFilterDatePicker.Value,
            .DateToFilterDatePicker.Value,
            .SalesOrderID,
            .FilterConveyorStatusIDFilterComboBox.SelectedValue,
            CStr(.DBSearchTextFilterTextBox.Value),
            .AssetTypeIDFilterComboBox.SelectedValue,
            .AssetModelIDFilterComboBox.SelectedValue,
            .BadgeClientIDFilterComboBox.SelectedValue,
            .LabelClientIDFilterComboBox.SelectedValue
          )
        )

        ' A False result means the report was not opened; the helper's own error text is shown and
        ' nothing else changes.
        If Not helper.OpenAsExcel() Then
          MessageBoxHelper.ShowOK(helper.ErrorMessage)
          Exit Sub
        End If

      Catch ex As Structures.CacheItemException
        ' This catch has to come before the general Exception catch, because VB takes the first
        ' matching catch; in that order this exception's UserErrorMessage is shown instead of its
        ' raw Message.
        Dim ex2 As Structures.CacheItemException

        ex2 = ex
        MainForm.LogCustomMethodException(ex2, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetCheckIn\AssetCheckIn.List\BusinessLogic.vb", "ExportReportButton_Click")

        MessageBoxHelper.ShowOK(ex2.UserErrorMessage)
        Exit Sub

      Catch ex As Exception
        ' Other exceptions are logged, and their message is shown to the user.
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetCheckIn\AssetCheckIn.List\BusinessLogic.vb", "ExportReportButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)

        Exit Sub
      End Try

    End With

  End Sub

  ''' <summary>
  ''' Screen keyboard shortcuts: keys that are handled return early, and any failure flags the
  ''' configuration for abort and close, which the Finally block then reports as a critical screen
  ''' error.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg

        ' pass these through to base
        If e.KeyCode = Keys.F11 Then
          Exit Sub
        End If
        ' The = comparison is done before And, so this reads as Alt held together with KeyCode
        ' equal to C.
        If e.Alt And e.KeyCode = Keys.C Then
          Exit Sub
        End If

        If e.KeyCode = Keys.F4 Then
          ' A zero-width expanded filter column means the filter panel is collapsed, so F4
          ' highlights the expand button then, and the collapse button otherwise.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub
        End If
        If e.Alt And e.KeyCode = Keys.F Then
          ' The shortcut acts only when the filter button is currently Enabled, so Alt+F cannot
          ' get round a disabled or read-only button; selecting it first moves focus there, as a
          ' mouse click would.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            ' Nothing is passed for sender and e, which FilterButton_Click does not read.
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If
        If e.Alt And e.KeyCode = Keys.L Then
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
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
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "Grid Events"

  ''' <summary>
  ''' Runs when the grid tab needs its data: the grid is initialised the first time only, then
  ''' reloaded through the data binder when the screen is not yet initialised, the grid is dirty, or
  ''' the cached grid data is no longer valid.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      ' Once data has been bound, the grid's dependency permission is set to Enabled; this leaves
      ' the other permission layers on the grid unchanged.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
    End If
  End Sub

  ''' <summary>
  ''' Only the button named by this literal is handled; any other button name falls through the
  ''' Select Case and does nothing.
  ''' </summary>
  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "GRID_EDITASSETCHECKINBUTTON"
          Dim value As Object = row.Value(Fields.Grid_Columns.AssetCheckInID)
          ' With no AssetCheckInID in the row, no editor is opened.
          If value IsNot Nothing Then
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.AssetCheckInID = value})
            ' The list is refreshed when the editor is closed other than by Cancel, or when it
            ' reports row-version validation, so a cancelled editor that ran into such a
            ' validation still reloads the list.
            If result.Result <> DialogResult.Cancel _
              OrElse result.HasRowVersionValidation Then
              _cfg.Refresh()
            End If
          End If
      End Select
    End With

  End Sub

  ''' <summary>
  ''' Double-clicking a row acts like clicking its edit button, under the same permission rules.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
    With _cfg.Fields
      ' AndAlso binds tighter than OrElse, so this reads: (button Enabled, or button ReadOnly and
      ' neither a data action nor modal) and the row's IsNotSuccess value is true. Example: a
      ' ReadOnly, non-modal, non-data-action button on a row whose IsNotSuccess is False opens
      ' nothing.
      If _
      (
        (.Grid_Columns.EditAssetCheckInButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
         OrElse .Grid_Columns.EditAssetCheckInButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.[ReadOnly] _
           AndAlso Not .Grid_Columns.EditAssetCheckInButton.IsDataAction _
           AndAlso Not .Grid_Columns.EditAssetCheckInButton.ControlPermissions.IsModal) _
                       AndAlso CBool(row.Value(Fields.Grid_Columns.IsNotSuccess))
          ) Then

        Grid_ButtonClick(sender, Fields.Grid_Columns.EditAssetCheckInButton.Name, row)
      End If
    End With

  End Sub

#End Region

#Region "Filter Panel Buttons Clicked"

  ''' <summary>
  ''' Runs a search: checks the filters, clears the cached grid data and refreshes the screen, with
  ''' IsFilterButtonClicked set first so that Refresh sees the search as user-requested.
  ''' </summary>
  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      Dim validationErrors As New List(Of String) ' At the moment, no mandatory filters, but leaving in the validation code, future proof, because this is what happens when it's got to go in.
      ' Check Dates Are in Order
      If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
        validationErrors.Add("'Date From' cannot be after 'Date To'")
      End If
      ' All validation messages are joined into a single dialog, one per line, and the search
      ' stops if there are any.
      If validationErrors.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationErrors))
        Exit Sub
      End If

      Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Resets every filter to its default and refreshes with IsFilterButtonClicked False; the spawn
  ''' parameters are replaced as well, so values the screen was opened with are not applied again.
  ''' </summary>
  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing          ' To ensure the data is refreshed
      _cfg.SpawnParameters = New SpawnParameters

      ' Clear Filters
      .DateFromFilterDatePicker.Value = APSV.SysDate
      ' Both dates default to APSV.SysDate, which makes From equal To, a range that passes the
      ' order check in FilterButton_Click.
      .DateToFilterDatePicker.Value = APSV.SysDate
      ' The sales order is stored twice, as the ID field and as the selector's display text, and
      ' both must be cleared so that export and search do not use an ID the user can no longer
      ' see.
      .SalesOrderID = Nothing
      .SalesOrderIDFilterSelector.Value = Nothing
      .FilterConveyorStatusIDFilterComboBox.SelectedValue = Nothing
      .DBSearchTextFilterTextBox.Value = Nothing
      .AssetTypeIDFilterComboBox.SelectedValue = Nothing
      .AssetModelIDFilterComboBox.SelectedValue = Nothing
      .BadgeClientIDFilterComboBox.SelectedValue = Nothing
      .LabelClientIDFilterComboBox.SelectedValue = Nothing
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' After the filter panel collapses, focus is moved on from the first control in the content
  ''' panel, so it does not stay on a filter control that is now hidden.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

#End Region

#Region "Filter Controls' Events"

  ''' <summary>
  ''' Opens the sales order selector; on Cancel both the stored ID and the displayed text stay as
  ''' they were.
  ''' </summary>
  Public Sub SalesOrderIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(SalesOrder.Selector.Configuration), New SalesOrder.Selector.SpawnParameters() With {.SalesOrderID = Nothing})

      If result.Result <> DialogResult.Cancel Then
        ' Set Values From Selector
        .SalesOrderID = DirectCast(result.Fields, SalesOrder.Selector.Fields).SalesOrderID
        ' The selector control shows the full name, while the ID is kept in the separate
        ' SalesOrderID field that search and export read.
        .SalesOrderIDFilterSelector.Value = DirectCast(result.Fields, SalesOrder.Selector.Fields).SalesOrderFullName
      End If

      ' No need to reset value of SalesOrderIDFilterSelector as is already in .Value
    End With
  End Sub

  ''' <summary>
  ''' Every filter change handler follows these same steps: the filter button's modal permission
  ''' follows Filters_IsValid, the cached grid data is dropped, the content panel is hidden once the
  ''' screen is initialised, and RefreshState runs.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        ' During initial setup, IsInitialised is False, so setting the filters' starting values
        ' does not hide the content panel or reset the search flag.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        ' With CacheItem now Nothing, GetState reports no grid data, so this call disables the
        ' export button until a new search loads rows.
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub SalesOrderIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub FilterConveyorStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Apart from the steps every filter handler shares, this one rebuilds the asset model list so
  ''' that it matches the selected asset type.
  ''' </summary>
  Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        ' Update Asset Model ComboBox to only show Asset Models relating to selected Asset Type
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        ' With a type selected, the model list is reloaded for that type; with none, the model
        ' combo box is emptied and set to ReadOnly, so a model cannot be picked without a type.
        If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          FILTER_PANEL_DATA.AssetModelID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
          ' A failed lookup throws ScreenDataException, which the catch below turns into an abort
          ' and close using the exception's parameter and user message text.
          If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
          ' Events are suppressed only while Initialize refills the list, then turned back on
          ' before the dependency permission is set.
          WFSV.IsSuppressEvents = True
          .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
          WFSV.IsSuppressEvents = False
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        Else
          .AssetModelIDFilterComboBox.Clear()
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.[ReadOnly]
        End If

        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub BadgeClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub LabelClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing ' To ensure data is refreshed before searching/clearing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False ' just in case it is showing a message
          _cfg.SetContentPanelVisibility(False) ' clear screen if a filter changes.
        End If
        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "LEAVE EVENTS"

  ''' <summary>
  ''' Range checks run when focus leaves the picker: a date outside the picker's MinValue to
  ''' MaxValue range is reported and then cleared, not clamped to the limit.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      ' Validate Dates are in range
      If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
        MessageBoxHelper.ShowOK(String.Format("'Date From' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
        .DateFromFilterDatePicker.Value = Nothing
      End If
      ' If the first check has cleared the value, HasValue is now False, so this check is skipped
      ' and the user sees one message at most.
      If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
        MessageBoxHelper.ShowOK(String.Format("'Date From' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
        .DateFromFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same range rule as for Date From, applied to the Date To picker with its own limits.
  ''' </summary>
  Public Sub DateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      ' Validate Dates are in range
      If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
        MessageBoxHelper.ShowOK(String.Format("'Date To' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
        .DateToFilterDatePicker.Value = Nothing
      End If
      If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
        MessageBoxHelper.ShowOK(String.Format("'Date To' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
        .DateToFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

#End Region

#Region "Set State"

  ''' <summary>
  ''' Works out the hidden screen state: grid data counts as missing when there is no cache item or
  ''' its data is empty according to GeneralHelpers.IsEmpty.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields

      ' Change Any Specific Criteria On The Screen Builder File
      ' *******************************************************
      Dim HasNoData As Boolean = Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)

      Return New State(HasNoData)
    End With
  End Function

  ''' <summary>
  ''' Last state computed by RefreshState; it is Nothing until RefreshState first runs.
  ''' </summary>
  Private _currentState As State
  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property

  ''' <summary>
  ''' Recomputes the state and reapplies state-based permissions; it has to run after anything that
  ''' changes Grid_DATA.CacheItem for the export button to stay in step with the data.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields

        ' Get hidden state
        _currentState = GetState()

        ' set state permissions
        .GridTab.ControlPermissions.ResetState()
        ' State permissions are reset before they are set again, so a Disabled value from an
        ' earlier empty result does not persist once data is present.
        .ExportReportButton.ControlPermissions.ResetState()
        If _currentState.HasNoGridData Then
          .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If

        ' apply permissions based on state
        .ExportReportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As ScreenDataException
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
