' Runs a list screen that filters dispatch-order stock locations into a grid, and responds to the
' filter controls, the grid buttons, keys and the Excel export. Each filter change clears the
' cached grid data in Grid_DATA.CacheItem. Once the screen is initialised, a filter change also
' clears the filter-clicked flag and hides the content panel, and it then calls RefreshState so
' the export button's permission matches whether grid data exists. The filter and clear buttons
' also drop the cache and call the configuration's Refresh, and RefreshGrids_GridTab reloads
' through the data binder when the cache is invalid or the grid is dirty. Most handlers pass
' failures to SetAbortAndClose and then call MainForm.ScreenCriticalError once IsAbortAndClose is
' set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.PreMade
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Reports.DispatchOrderStockLocation_StockCageFull
Imports GALROREN.Common.Permissions.DispatchOrderStockLocation

Namespace DispatchOrderStockLocation_StockCageFull.List

  Public Class BusinessLogic

#Region " CONFIGURATION "

    ''' <summary>
    ''' Screen configuration shared by every handler: it holds the fields, the data binder, the
    ''' spawn parameters and the initialised, filter-clicked and abort flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region " STATE "

    ''' <summary>
    ''' Snapshot built by GetState and replaced on every RefreshState call; it is Nothing until the
    ''' first call.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region " EVENT HANDLERS "

    ''' <summary>
    ''' Builds the Excel report from the five filter controls' current values rather than from the
    ''' grid rows; the two text filters are cast to String, so a Nothing value is passed on as
    ''' Nothing.
    ''' </summary>
    Public Sub ExportToExcelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      With _cfg.Fields
        Try

          Dim report As New Excel.Report(
            .LocationIDFilterComboBox.SelectedValue,
            .DispatchOrderPriorityIDFilterComboBox.SelectedValue,
            .StockLocationStockLocationIDFilterComboBox.SelectedValue,
CType(.HandlingUnitStockLocationNameFilterTextBox.Value, String),
CType(.StockCageStockLocationNameFilterTextBox.Value, String)
                                        )
          Dim helper As New ReportHelper(report)

          ' OpenAsExcel reports failure by returning False with the reason in ErrorMessage, so
          ' this path shows a message without reaching either catch.
          If Not helper.OpenAsExcel(Nothing, Nothing) Then MessageBoxHelper.ShowOK(helper.ErrorMessage, False)

        Catch ex As CacheItemException
          ' A cache item failure is logged and its user-facing message is shown; unlike the other
          ' handlers, export errors do not call SetAbortAndClose, so the screen stays open.
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "ExportToExcelButton_Click")
          MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
        Catch ex As Exception
          ' Any other failure is logged and its message is shown.
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "ExportToExcelButton_Click")
          MessageBoxHelper.ShowOK(ex.Message, False)
        End Try
      End With

    End Sub

    ''' <summary>
    ''' Maps keys to screen actions: F4 highlights the filter panel button that fits the panel's
    ''' current width, and Alt+F or Alt+L runs the filter or clear action.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

      Try

        With _cfg

          Select Case e.KeyCode
            ' F11 and C match empty cases, so these keys are recognised here but trigger nothing.
            Case Keys.F11
            Case Keys.C
              'If closing form, don't allow keypress to carry on

            Case Keys.F4
              'Filter Panel Show/Hide
              If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                ' A zero width on the expanded filter column means the panel is collapsed, so the
                ' expand button is highlighted; any other width highlights the collapse button.
                _cfg.Fields.FilterPanelExpandButton.Highlight()
              Else
                _cfg.Fields.FilterPanelCollapseButton.Highlight()
              End If
            Case Keys.F
              If e.Alt Then
                ' The Full permission check stops the shortcut from running a button the user
                ' could not press; Select moves focus to the button before its handler runs.
                If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                  .Fields.FilterPanelFilterButton.Select()
                  ' Nothing is passed for sender and e because neither filter handler reads them.
                  .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If
              End If
            Case Keys.L
              If e.Alt Then
                ' Same guard as Alt+F, applied to the clear button.
                If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                  .Fields.FilterPanelClearButton.Select()
                  .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                End If
              End If
          End Select

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "KeyDown")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "KeyDown")
      Finally
        ' Runs whether or not a catch ran, so an abort that _cfg has flagged is always passed to
        ' ScreenCriticalError.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

#Region " GRID "

#Region " GRID BUTTONS "

    ''' <summary>
    ''' Initialises the grid on first use, then reloads it only when the configuration is not yet
    ''' initialised, the grid is dirty or Grid_DATA reports invalid; otherwise the existing rows are
    ''' kept.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

      If Not _cfg.IsInitialised OrElse
         _cfg.Fields.Grid.IsDirty OrElse
         Not Grid_DATA.IsValid Then

        _cfg.DataBinder.Refresh_Grid()

        ' The grid's dependency permission is raised to Full only after a reload has run.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full

      End If

    End Sub

    ''' <summary>
    ''' Dispatches on the button name string, so the names must match the grid's button definitions
    ''' exactly; unmatched names fall through with no action. Each branch opens its screen only when
    ''' the row's StockLocationID is not Nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITDISPATCHORDER_PROCESSINGBUTTON"
            If row.Value(Fields.Grid_Columns.Child.StockLocationID) IsNot Nothing Then
              ' The processing screen receives both the dispatch order ID and the row's stock cage
              ' location name; the plain edit screen below gets only the ID.
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrder_Processing.Details.Configuration), New GALROREN.Main.Screens.DispatchOrder_Processing.Details.SpawnParameters() With {
                  .DispatchOrderID = row.Value(Fields.Grid_Columns.Child.DispatchOrderID),
                .StockCageStockLocationName = row.Value(Fields.Grid_Columns.Child.StockCageStockLocationName)
                                                }, False)
            End If
          Case "GRID_EDITDISPATCHORDERBUTTON"
            If row.Value(Fields.Grid_Columns.Child.StockLocationID) IsNot Nothing Then
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrder.Details.Configuration), New GALROREN.Main.Screens.DispatchOrder.Details.SpawnParameters() With {
                .DispatchOrderID = row.Value(Fields.Grid_Columns.Child.DispatchOrderID)
                                                }, False)
            End If

        End Select
      End With
    End Sub

    ''' <summary>
    ''' A double click reuses the edit button path. It runs when the button has Full permission, or
    ''' ReadOnly permission while the button is neither a data action nor modal, so read-only access
    ''' can still open the details screen.
    ''' </summary>
    Friend Sub Grid_ChildRowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
      With _cfg.Fields
        If Fields.Grid_Columns.Child.EditDispatchOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse
          (Fields.Grid_Columns.Child.EditDispatchOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
          Not Fields.Grid_Columns.Child.EditDispatchOrderButton.IsDataAction AndAlso
          Not Fields.Grid_Columns.Child.EditDispatchOrderButton.ControlPermissions.IsModal) Then
          Grid_ButtonClick(sender, "GRID_EDITDISPATCHORDERBUTTON", row)
        End If
      End With
    End Sub

#End Region

#End Region

#Region " PANELS "

#Region " FILTER "

    ''' <summary>
    ''' Clearing the cache before Refresh means the grid cannot reuse old rows;
    ''' IsFilterButtonClicked marks the filters as applied, and every filter change handler sets it
    ''' back to False.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' Drops the cache, replaces the spawn parameters with a fresh instance and empties all five
    ''' filter controls before refreshing with the filter-clicked flag cleared.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters
        .LocationIDFilterComboBox.SelectedValue = Nothing
        .DispatchOrderPriorityIDFilterComboBox.SelectedValue = Nothing
        .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
        .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
        .StockCageStockLocationNameFilterTextBox.Value = Nothing

        _cfg.IsFilterButtonClicked = False
      End With

      ' Refresh runs after the flag is reset, so it sees the filters as not applied.
      _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' After the panel collapses, focus moves on from the first child of the content panel. This
    ''' requires that panel to hold at least one control, because Controls(0) is indexed directly.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      ' Expanding the panel moves focus to the first filter so it can be edited at once.
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' The stock location combo box depends on this one. It is emptied first so a stock location
    ''' from the previous location cannot stay selected, then reloaded for the new location or made
    ''' ReadOnly when no location is chosen.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Filters_IsValid decides whether the filter button may be pressed; an invalid set of
          ' filters denies it through its modal permission.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
          End If

          .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

          If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then

            ' Loads only the stock locations of the selected location; a failed result is rethrown
            ' as ScreenDataException, which the first catch turns into an abort.
            FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)

            If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then
              Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM, False, False)
            End If
            ' Event suppression is switched on only for the duration of Initialize, which binds
            ' the loaded rows by ID with the name as display text.
            WFSV.IsSuppressEvents = True
            .StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data,
                                                                  StockLocation_StockLocationList.Fields.STOCKLOCATIONID,
                                                                  StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
            WFSV.IsSuppressEvents = False
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
          Else
            .StockLocationStockLocationIDFilterComboBox.Clear()
            ' With no location selected, the dependent combo box is emptied and made ReadOnly, so
            ' a stock location can only be picked under a location.
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If

          ' The selected location, Nothing included, is copied to FilterAutoPopulateHelper.
          FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

          Grid_DATA.CacheItem = Nothing

          ' During initialisation the flag and the content panel are left alone; after it, any
          ' change hides the content so the grid is not shown against filters that no longer
          ' match.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          ' With the cache now Nothing, RefreshState sees no grid data and denies the export
          ' button.
          RefreshState()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the location handler without the dependent combo box: update the filter
    ''' button permission, drop the cache, hide the content once initialised, refresh state.
    ''' </summary>
    Public Sub DispatchOrderPriorityIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "DispatchOrderPriorityIDFilterComboBox_SelectedValueChanged")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "DispatchOrderPriorityIDFilterComboBox_SelectedValueChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the priority handler; changing the stock location does not affect any other
    ''' filter.
    ''' </summary>
    Public Sub StockLocationStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "StockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "StockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Runs on each text change, so every keystroke clears the cached grid data and hides the
    ''' content panel once the screen is initialised.
    ''' </summary>
    Public Sub HandlingUnitStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "HandlingUnitStockLocationNameFilterTextBox_TextChanged")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "HandlingUnitStockLocationNameFilterTextBox_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same per-keystroke behaviour as the handling unit name filter.
    ''' </summary>
    Public Sub StockCageStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "StockCageStockLocationNameFilterTextBox_TextChanged")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "StockCageStockLocationNameFilterTextBox_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

#End Region

#End Region

#Region " STATE BEHAVIOR "

    ''' <summary>
    ''' The grid counts as empty when there is no cache item or GeneralHelpers.IsEmpty finds no
    ''' data. For example, right after any filter change CacheItem is Nothing, so HasNoGridData is
    ''' True.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Dim hasNoGridData As Boolean = Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)
        Return New State(hasNoGridData)
      End With
    End Function

    ''' <summary>
    ''' The export button and grid tab have their state permission reset before it is derived again,
    ''' so a Denied set while the grid was empty does not persist once data arrives.
    ''' ApplyPermissionType then applies the result.
    ''' </summary>
    Public Sub RefreshState()

      Try
        With _cfg.Fields

          _currentState = GetState()

          .GridTab.ControlPermissions.ResetState()
          .ExportToExcelButton.ControlPermissions.ResetState()

          ' An empty grid is the only state rule here: the export button is denied so an empty
          ' report cannot be produced.
          If CurrentState.HasNoGridData Then
            .ExportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Denied
          End If

          .ExportToExcelButton.ControlPermissions.ApplyPermissionType()

          ' The grid tab is reset and applied with no state-specific rule, which clears any state
          ' permission it held before.
          .GridTab.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "RefreshState")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\BusinessLogic.vb", "RefreshState")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

#End Region

  End Class

End Namespace
