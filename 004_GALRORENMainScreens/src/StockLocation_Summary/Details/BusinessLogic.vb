' Runs a two-tab stock location screen: a summary tab and an item tab, each with a grid and a
' spreadsheet export. Main filter-panel events drop all three cached grid data sets and, once the
' screen is initialised, hide the content until the filter button is clicked again. Item-tab
' filter events reload only the item grid, and they use a shared event tally to hold back nested
' reloads. RefreshState builds a State from whether each grid's cache is missing or empty, uses it
' to disable export buttons, then applies tab permissions. Many handlers send failures to the
' configuration's abort-and-close flag, and a Finally block raises the main form's critical-error
' handling when that flag is set.
Namespace StockLocation_Summary.Details
Public Class BusinessLogic
#Region "Member Variables"

  ''' <summary>
  ''' Screen configuration passed in at construction. Every handler reaches controls, the data
  ''' binder and screen flags through it, so this class keeps no control state of its own beyond the
  ''' last State.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Holds the State from the last full RefreshState run, and is Nothing until the first one. It is
  ''' not updated while a tab filter refresh is in progress, because RefreshState returns early
  ''' then.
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
  ''' Only stores the configuration. No events are wired here.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Exposed Methods"

  ''' <summary>
  ''' Ignores its arguments and hands a tab switch to a full configuration Refresh.
  ''' </summary>
  Friend Sub TabChanged(sender As Object, e As EventArgs)
    _cfg.Refresh()
  End Sub

#End Region

#Region "Events"

  Public Sub StockLocation_Summary_ExportToExcelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try

        ' The report takes the main location selection and both asset checkbox states. IsChecked
        ' is read through .Value, so a checkbox with no state raises an exception that lands in
        ' the general Catch below.
        Dim rh As New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.StockLocation_Summary.Excel.Report(.LocationIDFilterComboBox.SelectedValue, .HasAssetFilterCheckBox.IsChecked.Value, .HasNoAssetFilterCheckBox.IsChecked.Value))

        ' A report that fails to open shows its own error message. A CacheItemException also shows
        ' a message, and so does any other exception, after logging.
        If Not rh.OpenAsExcel Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(rh.ErrorMessage)
        End If

      Catch ex As GALROREN.Common.Structures.CacheItemException
        ' CacheItemException is logged like any other failure, but the user sees its prepared user
        ' message instead of the raw exception text.
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_Summary\StockLocation_Summary.Details\BusinessLogic.vb", "StockLocation_Summary_ExportToExcelButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_Summary\StockLocation_Summary.Details\BusinessLogic.vb", "StockLocation_Summary_ExportToExcelButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)
      End Try
    End With
  End Sub

  Public Sub StockLocation_Item_ExportToExcelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try

        ' Same flow as the summary export, plus the two item-tab combo selections, so the export
        ' matches the item grid's tab filters as well as the main filters.
        Dim rh As New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.StockLocation_Item.Excel.Report(.LocationIDFilterComboBox.SelectedValue, .HasAssetFilterCheckBox.IsChecked.Value, .HasNoAssetFilterCheckBox.IsChecked.Value, .StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValue, .StockLocation_Item_StockLocationTypeIDFilterComboBox.SelectedValue))

        If Not rh.OpenAsExcel Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(rh.ErrorMessage)
        End If

      Catch ex As GALROREN.Common.Structures.CacheItemException
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_Summary\StockLocation_Summary.Details\BusinessLogic.vb", "StockLocation_Item_ExportToExcelButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_Summary\StockLocation_Summary.Details\BusinessLogic.vb", "StockLocation_Item_ExportToExcelButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Each recognised key returns at once after it is handled, and unrecognised keys fall through
  ''' with no effect. F11 and Alt+C return with no action here. Exceptions go to abort-and-close
  ''' like the other screen handlers.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg

        ' Use key combinations to access controls etc

        '-----------------
        ' MAIN FORM BUTTONS

        ' SERVER SYNCH
        If e.KeyCode = Keys.F11 Then
          Return
        End If

        ' Alt-C allows access to the close button of the screen, if you have enabled this feature
        If e.Alt And e.KeyCode = Keys.C Then Return

        ' SHOW/HIDE FILTER PANEL
        If e.KeyCode = Keys.F4 Then
          ' A width of zero on the expanded filter column means the panel is collapsed, so F4
          ' highlights the expand button; otherwise it highlights the collapse button.
          If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0F Then
            .Fields.FilterPanelExpandButton.Highlight()
          Else
            .Fields.FilterPanelCollapseButton.Highlight()
          End If
          Return
        End If

        '------------------------------
        ' FILTER PANEL KEYBOARD SUPPORT 

        ' FILTER BUTTON
        If (e.Alt And e.KeyCode = Keys.F) Then
          ' The shortcut works only when the button itself is fully enabled and visible, so
          ' keyboard access keeps the same permission rules as a mouse click. It focuses the
          ' button and then calls the click handler with no sender or arguments.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Return
        End If

        ' CLEAR FILTER BUTTON
        If (e.Alt And e.KeyCode = Keys.L) Then
          ' Same permission gate as Alt+F, applied to the clear button.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Return
        End If

      End With
    Catch ex As Common.Structures.ScreenDataException
      ' A ScreenDataException passes its parameter text and user message on to the abort path.
      ' Other exceptions go through the single-argument overload.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' This runs after either Catch and also after a normal return, but the critical-error
      ' handling only happens if some step set the abort flag.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Initialises the grid the first time it is needed. Data is reloaded when the configuration is
  ''' not yet initialised, the grid is dirty, or the cached data is not valid. After a reload, the
  ''' grid's dependency permission is made enabled and visible.
  ''' </summary>
  Public Sub RefreshGrids_StockLocation_SummaryTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.StockLocation_SummaryGrid.IsInitialised Then _cfg.Fields.StockLocation_SummaryGrid.Initialise()
    If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocation_SummaryGrid.IsDirty OrElse Not StockLocation_SummaryGrid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_StockLocation_SummaryGrid()
      _cfg.Fields.StockLocation_SummaryGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
    End If
  End Sub

  Public Sub RefreshGrids_StockLocation_ItemTab(sender As Object, e As EventArgs)


    ' Skipped while a screen-wide tab filter refresh runs or while any tab filter handler still
    ' holds the event tally. This way only the outermost handler, after it decrements, reaches the
    ' reload.
    If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then
      ' When the tab filters are invalid, the grid is emptied and disabled instead of being
      ' loaded.
      If Not _cfg.DataBinder.StockLocation_ItemTabFilters_IsValid Then
        _cfg.Fields.StockLocation_ItemGrid.Clear()
        _cfg.Fields.StockLocation_ItemGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
      Else
        ' Uses the same lazy initialise and reload conditions as the summary tab. This path is
        ' reached only when the tab filters are valid.
        If Not _cfg.Fields.StockLocation_ItemGrid.IsInitialised Then _cfg.Fields.StockLocation_ItemGrid.Initialise()
        If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocation_ItemGrid.IsDirty OrElse Not StockLocation_ItemGrid_DATA.IsValid Then
          _cfg.DataBinder.Refresh_StockLocation_ItemGrid()
          _cfg.Fields.StockLocation_ItemGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
        End If
      End If
    End If

  End Sub


#End Region

#Region "Grid Button Click Events"

  ''' <summary>
  ''' Only the edit button name is handled, and any other name does nothing. It opens a new instance
  ''' of this same screen type on the item tab. The main location and asset filters are copied
  ''' across, the row's StockLocationID becomes the item-tab stock location filter, and the main
  ''' location also fills the item-tab location. Rows with no StockLocationID are ignored.
  ''' </summary>
  Public Sub StockLocation_SummaryGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields

      Select Case buttonName

        Case "STOCKLOCATION_SUMMARYGRID_EDITSTOCKLOCATION_SUMMARYBUTTON"
          If row.Value(Fields.StockLocation_SummaryGrid_Columns.StockLocationID) IsNot Nothing Then
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With
            {
              .HasAsset = _cfg.Fields.HasAssetFilterCheckBox.IsChecked,
              .HasNoAsset = _cfg.Fields.HasNoAssetFilterCheckBox.IsChecked,
              .IsStockLocation_ItemTab = True,
              .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
              .StockLocation_Item_LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
              .StockLocation_Item_StockLocationStockLocationID = row.Value(Fields.StockLocation_SummaryGrid_Columns.StockLocationID),
              .StockLocation_Item_StockLocationTypeID = _cfg.Fields.StockLocation_Item_StockLocationTypeIDFilterComboBox.SelectedValue
            }
            )
          End If

      End Select
    End With

  End Sub

  ''' <summary>
  ''' Each of the three row flags is tested on its own, and each flag that converts to True opens
  ''' its own detail screen keyed by the row's ItemStockLocationID. A Nothing flag converts to
  ''' False, so that screen is skipped.
  ''' </summary>
  Public Sub StockLocation_ItemGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields

      Select Case buttonName

        Case "STOCKLOCATION_ITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"
          If row.Value(Fields.StockLocation_ItemGrid_Columns.ItemStockLocationID) IsNot Nothing Then

            If row.Value(Fields.StockLocation_ItemGrid_Columns.IsHandlingUnit) Then
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_HandlingUnit.Details.Configuration), New Screens.StockLocation_HandlingUnit.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StockLocation_ItemGrid_Columns.ItemStockLocationID)})
            End If

            If row.Value(Fields.StockLocation_ItemGrid_Columns.IsStockCage) Then
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), New Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StockLocation_ItemGrid_Columns.ItemStockLocationID)})
            End If

            If row.Value(Fields.StockLocation_ItemGrid_Columns.IsDispatchPallet) Then
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_DispatchPallet.Details.Configuration), New Screens.StockLocation_DispatchPallet.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StockLocation_ItemGrid_Columns.ItemStockLocationID)})
            End If

          End If

      End Select
    End With

  End Sub

  ''' <summary>
  ''' A double-click works as the edit button when that button is enabled and visible, or when it
  ''' has DataSelect permission and is neither a data action nor modal. In every other case the
  ''' double-click does nothing.
  ''' </summary>
  Friend Sub StockLocation_SummaryGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

    With _cfg.Fields
      If _
      (
          Fields.StockLocation_SummaryGrid_Columns.EditStockLocation_SummaryButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible _
          OrElse
          (
              Fields.StockLocation_SummaryGrid_Columns.EditStockLocation_SummaryButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.DataSelect _
              AndAlso Not Fields.StockLocation_SummaryGrid_Columns.EditStockLocation_SummaryButton.IsDataAction _
              AndAlso Not Fields.StockLocation_SummaryGrid_Columns.EditStockLocation_SummaryButton.ControlPermissions.IsModal _
          )
      ) Then
        StockLocation_SummaryGrid_ButtonClick(sender, "STOCKLOCATION_SUMMARYGRID_EDITSTOCKLOCATION_SUMMARYBUTTON", row)
      End If
    End With

  End Sub
  ''' <summary>
  ''' Uses the same permission rule as the summary grid, but the row's IsNotDeliveryPallet flag must
  ''' also convert to True before the edit button logic runs.
  ''' </summary>
  Friend Sub StockLocation_ItemGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

    With _cfg.Fields
      If _
      (
          Fields.StockLocation_ItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible _
          OrElse
          (
              Fields.StockLocation_ItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.DataSelect _
              AndAlso Not Fields.StockLocation_ItemGrid_Columns.EditStockLocation_HandlingUnitButton.IsDataAction _
              AndAlso Not Fields.StockLocation_ItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.IsModal
          )
      ) AndAlso row.Value(Fields.StockLocation_ItemGrid_Columns.IsNotDeliveryPallet) Then
        StockLocation_ItemGrid_ButtonClick(sender, "STOCKLOCATION_ITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON", row)
      End If
    End With

  End Sub

#End Region

#Region "Filter Button Click Events"

  ''' <summary>
  ''' Drops all three cached data sets, including the report grid, so no earlier results survive. It
  ''' then marks the filter as applied and has the configuration refresh the screen with the current
  ''' filter values.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      StockLocation_SummaryGrid_DATA.CacheItem = Nothing
      StockLocation_ItemGrid_DATA.CacheItem = Nothing
      StockLocation_ItemReportGrid_DATA.CacheItem = Nothing

      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()

    End With
  End Sub

  ''' <summary>
  ''' Resets the spawn parameters so that values passed in when the screen was opened are not
  ''' applied again. It then clears every main and item-tab filter control, marks the filter as not
  ''' applied, and refreshes.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      StockLocation_SummaryGrid_DATA.CacheItem = Nothing
      StockLocation_ItemGrid_DATA.CacheItem = Nothing
      StockLocation_ItemReportGrid_DATA.CacheItem = Nothing

      _cfg.SpawnParameters = New SpawnParameters
      .LocationIDFilterComboBox.SelectedValue = Nothing
      .HasAssetFilterCheckBox.IsChecked = False
      .HasNoAssetFilterCheckBox.IsChecked = False
      .StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
      .StockLocation_Item_StockLocationTypeIDFilterComboBox.SelectedValue = Nothing
      .StockLocation_Item_LocationIDFilter = Nothing

      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()

    End With
  End Sub

  ''' <summary>
  ''' After collapsing the panel, focus moves forward from the first control of the content panel,
  ''' which needs that panel to be a TableLayoutPanel with at least one control.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

  End Sub

  ''' <summary>
  ''' After expanding the panel, focus goes to the first filter control so the user can type right
  ''' away.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

    _cfg.SelectFirstFilter()

  End Sub

#End Region

#Region "Filter Control Events"

  ''' <summary>
  ''' The filter button is enabled only while the data binder reports the whole filter set as valid.
  ''' Any change drops all three caches. Once the screen is initialised, the change also requires a
  ''' new filter click and hides the content, so results from the old filter are not shown.
  ''' </summary>
  Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        ' sets value for Global Filter on Form Instance Level
        GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

        StockLocation_SummaryGrid_DATA.CacheItem = Nothing
        StockLocation_ItemGrid_DATA.CacheItem = Nothing
        StockLocation_ItemReportGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        ' The custom hook runs after the caches are cleared. If it reports a screen data error,
        ' that error is rethrown into the abort path below; if it only has a message, the message
        ' is shown and processing continues.
        _cfg.CustomMethodResult = _cfg.CustomMethods.LocationIDFilterComboBox_SelectedValueChanged(sender, e)

        If _cfg.CustomMethodResult.IsScreenDataException Then
          Throw New GALROREN.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
        ElseIf _cfg.CustomMethodResult.HasMessage Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        End If

        ' Runs last so the export buttons reflect the now-empty caches.
        RefreshState()

      End With
    Catch ex As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub HasAssetFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        ' Checking this box unchecks its partner, so both can never be checked at once. Unchecking
        ' it leaves the partner as it is, so both may end up unchecked.
        If .HasAssetFilterCheckBox.IsChecked = True Then
          .HasNoAssetFilterCheckBox.IsChecked = False
        End If

        StockLocation_SummaryGrid_DATA.CacheItem = Nothing
        StockLocation_ItemGrid_DATA.CacheItem = Nothing
        StockLocation_ItemReportGrid_DATA.CacheItem = Nothing

        ' During the initial load, IsInitialised is False, so the content stays visible and the
        ' filter-click flag is left unchanged.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        RefreshState()

      End With
    Catch ex As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  Public Sub HasNoAssetFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        ' Mirror of the rule in the has-asset handler: checking this box clears the has-asset box.
        If .HasNoAssetFilterCheckBox.IsChecked = True Then
          .HasAssetFilterCheckBox.IsChecked = False
        End If

        StockLocation_SummaryGrid_DATA.CacheItem = Nothing
        StockLocation_ItemGrid_DATA.CacheItem = Nothing
        StockLocation_ItemReportGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        RefreshState()

      End With
    Catch ex As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Only the item grid cache is dropped, and the summary grid is left alone. The tally is
  ''' decremented before the refresh call, so the refresh is not blocked by this handler's own
  ''' count. It still skips if an outer handler holds the tally.
  ''' </summary>
  Public Sub StockLocation_Item_StockLocationStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        _cfg.TabFilterEventTally.Increment()

        StockLocation_ItemGrid_DATA.CacheItem = Nothing

        _cfg.TabFilterEventTally.Decrement()
        _cfg.BusinessLogic.RefreshGrids_StockLocation_ItemTab(sender, e)

        RefreshState()

      End With

    Catch ex As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Same tally and refresh pattern as the stock location combo handler, for the stock location
  ''' type filter.
  ''' </summary>
  Public Sub StockLocation_Item_StockLocationTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        _cfg.TabFilterEventTally.Increment()

        StockLocation_ItemGrid_DATA.CacheItem = Nothing

        _cfg.TabFilterEventTally.Decrement()
        _cfg.BusinessLogic.RefreshGrids_StockLocation_ItemTab(sender, e)

        RefreshState()

      End With
    Catch ex As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' The tally is held for the whole body. If clearing the dependent combo raises that combo's own
  ''' change handler, the grid refresh inside it sees a pending event and skips, which leaves one
  ''' reload at the end of this method.
  ''' </summary>
  Public Sub StockLocation_Item_LocationIDFilter_TextChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        _cfg.TabFilterEventTally.Increment()

        ' reset filters in line with persisted data
        .StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

        If .StockLocation_Item_LocationIDFilter.HasValue Then
          ' Loads the stock location list for the newly chosen location. A failed load becomes a
          ' ScreenDataException, and the screen aborts and closes.
          TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.Get(False, .StockLocation_Item_LocationIDFilter, Nothing, False, Nothing, Nothing)
          If Not TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM)

          ' Events are switched off globally while the combo is filled again, so that filling it
          ' does not start filter handlers part-way through. They are switched back on right
          ' after.
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
          .StockLocation_Item_StockLocationStockLocationIDFilterComboBox.Initialize(TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM.Data, Common.DAL.SILOS.STOCKLOCATION_STOCKLOCATIONLIST.Fields.STOCKLOCATIONID, Common.DAL.SILOS.STOCKLOCATION_STOCKLOCATIONLIST.Fields.STOCKLOCATIONNAME)
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          .StockLocation_Item_StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
        Else
          ' With no location, the dependent combo is emptied and set to DataSelect instead of
          ' being enabled and visible.
          .StockLocation_Item_StockLocationStockLocationIDFilterComboBox.Clear()
          .StockLocation_Item_StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.DataSelect
        End If

        StockLocation_ItemGrid_DATA.CacheItem = Nothing

        ' The decrement comes before the refresh call so that this handler's own count does not
        ' block the refresh.
        _cfg.TabFilterEventTally.Decrement()
        _cfg.BusinessLogic.RefreshGrids_StockLocation_ItemTab(sender, e)

      End With

    Catch ex As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

#End Region

#Region "Screen State"

  ''' <summary>
  ''' Each flag is True when that grid's cache is missing or its data is empty. The item grid flag
  ''' comes first and the summary flag second, and this order must match the State constructor.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return _
      New State _
      (
          StockLocation_ItemGrid_DATA.CacheItem Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(StockLocation_ItemGrid_DATA.CacheItem.Data),
          StockLocation_SummaryGrid_DATA.CacheItem Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(StockLocation_SummaryGrid_DATA.CacheItem.Data)
      )
    End With
  End Function

  ''' <summary>
  ''' First every permission is reset, then the data-based disable rules are applied, then the
  ''' buttons, then the tabs. For example, with summary rows present and the item cache at Nothing,
  ''' only the item export button becomes Disabled, and the summary export button keeps its reset
  ''' permission.
  ''' </summary>
  Public Sub RefreshState()
    Try
      If _cfg.IsScreenTabFilterRefreshInProgress Then Return
      With _cfg.Fields

        _currentState = GetState()

        ' Reset state
        .StockLocation_SummaryTab.ControlPermissions.ResetState()
        .StockLocation_ItemTab.ControlPermissions.ResetState()

        .StockLocation_Summary_ExportToExcelButton.ControlPermissions.ResetState()

        .StockLocation_Item_ExportToExcelButton.ControlPermissions.ResetState()

        ' ExportToExcelButton Disabled in Absense of Grid Data (if there are no results)
        If _currentState.HasNoStockLocation_SummaryGridData Then
          ' Marking the state as Disabled only records the rule. The button does not change until
          ' ApplyPermissionType runs below.
          .StockLocation_Summary_ExportToExcelButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        If _currentState.HasNoStockLocation_ItemGridData Then
          .StockLocation_Item_ExportToExcelButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        ' Set Button State after Disable rule
        .StockLocation_Summary_ExportToExcelButton.ControlPermissions.ApplyPermissionType()

        .StockLocation_Item_ExportToExcelButton.ControlPermissions.ApplyPermissionType()

        ' Set Tab state after primary control state (ex. grids) for primary button permissions
        .StockLocation_SummaryTab.ControlPermissions.ApplyPermissionType()
        ' Tabs are applied last so that their permissions can take into account the button states
        ' applied just above.
        .StockLocation_ItemTab.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

End Class

End Namespace
