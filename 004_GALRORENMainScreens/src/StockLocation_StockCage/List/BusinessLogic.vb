' Runs the stock location and stock cage list screen: the filter panel, the results grid, hotkeys,
' and the buttons that add, edit, export or pass work to custom methods. Every filter change
' handler revalidates the filters, drops Grid_DATA.CacheItem, hides the content on an initialised
' screen and calls RefreshState. RefreshState rebuilds CurrentState through GetState and
' re-applies state permissions. Choosing a location, consignment client, asset type or service
' contract reloads dependent combos from the data layer, and some filters clear one another. A
' non-empty stock location name snapshots, blanks and later restores every other filter through
' the lock-value fields.
Namespace StockLocation_StockCage.List

  Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration given at construction. Every handler reaches the controls through its
    ''' Fields. IsInitialised, IsFilterButtonClicked, CustomMethodResult and the abort flag live
    ''' here too, and the rest of the screen reads them.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState, from GetState. The permission rules in the same call read it
    ''' back through CurrentState.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' True from the first non-empty stock location name until the name is emptied again. While it
    ''' stays True, further keystrokes in the name box take no new snapshot, so the values saved
    ''' before the super filter began are kept.
    ''' </summary>
    Private _isStockLocationNameSuperFilterActive As Boolean
    ''' <summary>
    ''' This field and those after it form one snapshot, with one field per filter control except
    ''' the name box. They are filled when the super filter starts and written back to the controls
    ''' when the name is emptied. ResetSuperFilterValues wipes them.
    ''' </summary>
    Private _FilterStockLocationStatusIDLockValue As Integer?
    Private _LocationIDLockValue As Integer?
    Private _StockLocationStockLocationIDLockValue As Integer?
    Private _HandlingUnitStockLocationNameLockValue As String
    ''' <summary>
    ''' The Internal, Foreign asset, Repatriation and Active snapshots are plain Boolean and are
    ''' filled through IsChecked.Value. They can hold only checked or unchecked, and after a reset
    ''' they hold False.
    ''' </summary>
    Private _IsInternalLockValue As Boolean
    Private _ConsignmentClientIDLockValue As Integer?
    Private _StockCageOwnerClientIDLockValue As Integer?
    Private _StockCageReturnReasonIDLockValue As Integer?
    Private _AssetTypeIDLockValue As Integer?
    Private _StockCageServiceContractIDLockValue As Integer?
    Private _IsStockCageForeignAssetLockValue As Boolean
    Private _IsStockCageRepatriationLockValue As Boolean
    Private _StockCageAssetModelIDLockValue As Integer?
    Private _StockCageModelGroupIDLockValue As Integer?
    Private _StockCageAssetStatusIDLockValue As Integer?
    Private _StockCageFailureCategoryIDLockValue As Integer?
    ''' <summary>
    ''' The date snapshots are Date? so an empty picker is saved as no value and restored as empty
    ''' rather than as a default date.
    ''' </summary>
    Private _AddedDateLockValue As Date?
    Private _LastNonAssetAuditStocktakeDateFromLockValue As Date?
    Private _LastNonAssetAuditStocktakeDateToLockValue As Date?
    Private _LastAssetAuditStocktakeDateFromLockValue As Date?
    Private _LastAssetAuditStocktakeDateToLockValue As Date?
    Private _IsActiveLockValue As Boolean

    ''' <summary>
    ''' Returns the state stored by the last RefreshState call, not a fresh evaluation. It does not
    ''' reflect control changes made after that call until RefreshState runs again.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Only stores the configuration. Controls are read and changed later, inside the handlers.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the editor as a dialog, prefilled from the current filter panel. A new stock location
    ''' therefore starts with the chosen location, clients, asset type, model, model group, statuses
    ''' and flags. The name, status, stock location, handling-unit, date and active filters are not
    ''' passed.
    ''' </summary>
    Public Sub ADDSTOCKLOCATION_STOCKCAGEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
      ' Add Stock Location 
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
      Dim addResult As RalnoRo.WinForms.Layout.Screens.ScreenResult
      ' Each editor parameter takes the matching filter control's value directly, so a filter left
      ' empty on the panel leaves that parameter empty in the editor.
      Dim params As RalnoRo.WinForms.Interfaces.ISpawnParameters = New StockLocation_StockCage.Editor.SpawnParameters() With
      {
        .AssetTypeID = _cfg.Fields.AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue, .IsInternal = _cfg.Fields.IsInternalFilterCheckBox.IsChecked, .IsStockCageForeignAsset = _cfg.Fields.IsStockCageForeignAssetFilterCheckBox.IsChecked, .IsStockCageRepatriation = _cfg.Fields.IsStockCageRepatriationFilterCheckBox.IsChecked, .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue, .StockCageAssetModelID = _cfg.Fields.StockCageAssetModelIDFilterComboBox.SelectedValue, .StockCageAssetStatusID = _cfg.Fields.StockCageAssetStatusIDFilterComboBox.SelectedValue, .StockCageFailureCategoryID = _cfg.Fields.StockCageFailureCategoryIDFilterComboBox.SelectedValue, .StockCageModelGroupID = _cfg.Fields.StockCageModelGroupIDFilterComboBox.SelectedValue, .StockCageOwnerClientID = _cfg.Fields.StockCageOwnerClientIDFilterComboBox.SelectedValue, .StockCageReturnReasonID = _cfg.Fields.StockCageReturnReasonIDFilterComboBox.SelectedValue, .StockCageServiceContractID = _cfg.Fields.StockCageServiceContractIDFilterComboBox.SelectedValue
        }
      ' The result is read straight after this call, so both the dialog outcome and the editor's
      ' fields are available on the next lines.
      addResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(StockLocation_StockCage.Editor.Configuration), params)

      ' The editor's fields are taken before the result is checked, but they are used only when
      ' the dialog was not cancelled.
      Dim addResultData As StockLocation_StockCage.Editor.Fields = addResult.Fields

      ' Any result other than Cancel counts as success here, so the StockLocationID check below
      ' decides whether anything opens.
      If addResult.Result <> DialogResult.Cancel Then
        ' When the editor hands back no StockLocationID, no details screen opens, even though the
        ' dialog was not cancelled.
        If addResultData.StockLocationID.HasValue Then
          ' open the details screen with the identity 
          MainForm.OpenScreen(GetType(StockLocation_StockCage.Details.Configuration), New StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = addResultData.StockLocationID})
        End If
      End If
      End With
    End Sub

    ''' <summary>
    ''' Builds the Excel report from every filter control and opens it. When OpenAsExcel returns
    ''' False, the helper's ErrorMessage is shown. A cache failure logs and shows the exception's
    ''' user message. Any other exception logs and shows its raw Message.
    ''' </summary>
    Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields
        Try
          ' Arguments follow the report constructor's order, one per filter control, with the name
          ' box second. Adding, removing or reordering a filter means changing this call and the
          ' report together. The two text boxes go through CStr and the check boxes through
          ' IsChecked.Value.
          Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.StockLocation_StockCage.Excel.Report(.FilterStockLocationStatusIDFilterComboBox.SelectedValue, CStr(.StockLocationNameFilterTextBox.Value), .LocationIDFilterComboBox.SelectedValue, .StockLocationStockLocationIDFilterComboBox.SelectedValue, CStr(.HandlingUnitStockLocationNameFilterTextBox.Value), .IsInternalFilterCheckBox.IsChecked.Value, .ConsignmentClientIDFilterComboBox.SelectedValue, .StockCageOwnerClientIDFilterComboBox.SelectedValue, .StockCageReturnReasonIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .StockCageServiceContractIDFilterComboBox.SelectedValue, .IsStockCageForeignAssetFilterCheckBox.IsChecked.Value, .IsStockCageRepatriationFilterCheckBox.IsChecked.Value, .StockCageAssetModelIDFilterComboBox.SelectedValue, .StockCageModelGroupIDFilterComboBox.SelectedValue, .StockCageAssetStatusIDFilterComboBox.SelectedValue, .StockCageFailureCategoryIDFilterComboBox.SelectedValue, .AddedDateFilterDatePicker.Value, .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value, .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value, .LastAssetAuditStocktakeDateFromFilterDatePicker.Value, .LastAssetAuditStocktakeDateToFilterDatePicker.Value, .IsActiveFilterCheckBox.IsChecked.Value))

          ' OpenAsExcel reports failure through its return value, so this check, not the Catch
          ' blocks, is what shows report errors.
          If Not reportHelper.OpenAsExcel Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
          End If
        Catch ex As Common.Structures.CacheItemException
          MainForm.LogCustomMethodException(ex)
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
          Exit Sub
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)
          Exit Sub
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Passes the click to the screen's custom methods and keeps the returned result on _cfg, where
    ''' other code can read it. A message in the result is shown to the user. An exception from the
    ''' custom method is only logged, and no message box appears.
    ''' </summary>
    Public Sub AssetStorage_AddButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      'Asset Storage Add 
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
        Try
          ' The result replaces whatever CustomMethodResult held before, so after this call it
          ' always describes the latest custom action.
          _cfg.CustomMethodResult = _cfg.CustomMethods.AssetStorage_AddButton_Click(sender, e)
          If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same pattern as the add button, for the end action. The result is kept on _cfg, a message is
    ''' shown if present, and exceptions are logged without a message box.
    ''' </summary>
    Public Sub AssetStorage_EndButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      'Asset Storage End 
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.AssetStorage_EndButton_Click(sender, e)
          If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Handles screen hotkeys in a fixed order and leaves at the first key that matches. Any
    ''' failure aborts the screen through SetAbortAndClose, and the Finally block reports it. Moving
    ''' a check changes which shortcut wins when keys overlap.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      Try
        With _cfg

          'Process Function Keys
          'F11 = Hotkey for Search/Filter button
          '---------------------------------------------------------------------------------------
          If e.KeyCode = Keys.F11 Then
            ' F11 returns here without further action in this handler, so it never reaches the F4
            ' and Alt checks below.
            Exit Sub
          End If

          'Process Alt Keys
          'Alt + C = Hotkey for Collapse Filter Button
          '--------------------------------------------------------------------------------------------
          If e.Alt And e.KeyCode = Keys.C Then
            ' In VB the comparison binds tighter than And, so this reads as Alt held together with
            ' the key being C. Alt+C returns here, like F11, before the persistent shortcuts.
            Exit Sub
          End If

          'Persistent Shortcut keys - these shortcuts are independent of the screen control configuration                
          '--------------------------------------------------------------------------------------------

          'Process Function Keys
          'F4 = Expand/Collapse Filter Button
          '------------------------------------------------------------------------------------------
          If e.KeyCode = Keys.F4 Then
            ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights
            ' the expand button. Any other width highlights the collapse button. Only the button
            ' is highlighted here; this handler does not resize the panel.
            If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              .Fields.FilterPanelExpandButton.Highlight()
            Else
              .Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          'Process Alt Keys
          'Alt + F = Hotkey for Filter Button
          '--------------------------------------------------------------------------------------------
          If e.Alt And e.KeyCode = Keys.F Then
            ' The shortcut runs only when the filter button's current permission type is Show. Any
            ' other type, such as Enable or Invisible, turns Alt+F into a no-op, which keeps the
            ' hotkey in step with what the user may click.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
              .Fields.FilterPanelFilterButton.Select()
              ' Passes Nothing for sender and args. FilterButton_Click reads neither, so the
              ' hotkey runs the same date validation and refresh as a mouse click.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          'Process Alt Keys
          'Alt + L = Hotkey for Clear Button
          '--------------------------------------------------------------------------------------------
          If e.Alt And e.KeyCode = Keys.L Then
            ' Same permission gate as Alt+F, applied to the clear button, so Alt+L does nothing
            ' unless that button's current permission type is Show.
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then

              .Fields.FilterPanelClearButton.Select()
              ' ClearFilterButton_Click also ignores its arguments, so passing Nothing runs the
              ' full reset exactly as a click would.
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

        End With
      Catch ex As Common.Structures.ScreenDataException
        ' A screen data failure passes its own message, parameter text and user message into the
        ' abort. The next Catch passes any other exception with no extra detail.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        ' Exit Sub leaves the Catch, but the Finally below still runs and sees the abort flag just
        ' set.
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        ' Finally runs after normal completion and after the Exit Sub in either Catch. A screen
        ' flagged for abort therefore reaches ScreenCriticalError from this handler.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Loads the grid when its tab is shown. The grid control is initialised once. Data is
    ''' refreshed only when the screen is not yet initialised, the grid is dirty, or Grid_DATA is no
    ''' longer valid, so returning to the tab with current data reloads nothing.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg

        ' Guarded so that later tab visits skip Initialise and only the refresh rule below
        ' applies.
        If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()

        ' OrElse stops at the first true condition. An uninitialised screen refreshes without the
        ' grid's dirty flag or Grid_DATA.IsValid being read.
        If Not .IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
          .DataBinder.Refresh_Grid()
          ' The grid's dependency permission is raised to Show only on the refresh path. A visit
          ' that skips the refresh leaves that permission as it was.
          .Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        End If
      End With
    End Sub

    ''' <summary>
    ''' Routes grid button clicks by the button's name string. A column button whose name changes
    ''' must change here as well, or its clicks fall through the Select Case with no action and no
    ''' error.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
      '----------------------------------------------------------------------------------------------
      '-- Handle actions as defined in BusinessLogic_Actions
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
        ' Only the two names below are handled. Any other button name ends the method without
        ' doing anything.
        Select Case buttonName
          Case "GRID_PRINTLABELBUTTON"
            ' Print Label 
            '----------------------------------------------------------------------------------------------
            'Asset Storage Print Labels 
            '----------------------------------------------------------------------------------------------
            Try
              ' The sender and the clicked row go to the custom method. Its result is stored on
              ' _cfg, and any message in it is shown.
              _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_PrintLabelButton_Click(sender, row)
              If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Catch ex As Exception
              MainForm.LogCustomMethodException(ex)
              ' On error the exception is logged and the sub ends without a message to the user.
              Exit Sub
            End Try

          Case "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
            ' Update Stock Location 
            '----------------------------------------------------------------------------------------------
            If row.Value(Fields.Grid_Columns.StockLocationID) IsNot Nothing Then
              RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(StockLocation_StockCage.Details.Configuration), New StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = CType(row.Value(Fields.Grid_Columns.StockLocationID), Integer?)})
            End If
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Treats a double click on a row as a click on the edit button, but only when that button
    ''' would itself act. It must be shown, or enabled while being neither a data action nor modal.
    ''' Otherwise the double click is ignored.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' The condition is Show, or else Enable together with both negative checks. OrElse and
        ' AndAlso stop at the first deciding part, so a shown button skips the data-action and
        ' modal checks.
        If Fields.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show OrElse
        (Fields.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable AndAlso
         Not Fields.Grid_Columns.EditStockLocation_StockCageButton.IsDataAction AndAlso
         Not Fields.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.IsModal) Then
          ' Goes through Grid_ButtonClick with the same name string, so the double-click path and
          ' the button path open the details screen in one place.
          Grid_ButtonClick(sender, "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Checks both audit date ranges, gathers every problem into one message, and stops before any
    ''' refresh when there is one. When both ranges pass, the cached grid data is dropped, the
    ''' filters are marked as applied, and the screen is refreshed.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields
        Dim warningMessages As New List(Of String)()

        ' Comparing two Date? values in VB gives Nothing when either side is empty, and If treats
        ' that as False, so a range with one end missing passes. For example, From 10/03 and To
        ' 01/03 warns, while From 10/03 with no To does not.
        If .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value > .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value Then
          warningMessages.Add("'Last Stocktake Date From' cannot be after 'Last Stocktake Date To'")
        End If

        If .LastAssetAuditStocktakeDateFromFilterDatePicker.Value > .LastAssetAuditStocktakeDateToFilterDatePicker.Value Then
          warningMessages.Add("'Last Asset Audit Date From' cannot be after 'Last Asset Audit Date To'")
        End If

        ' Both checks run before this test, so a user who gets both ranges wrong sees both lines
        ' at once rather than one per click.
        If warningMessages.Count > 0 Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, warningMessages))
          Exit Sub
        End If

        ' Clearing the cache item before Refresh means GetState reports no grid data until new
        ' data is stored, so export and the asset storage buttons stay hidden in the meantime.
        Grid_DATA.CacheItem = Nothing
        ' Every filter change handler sets this flag back to False. Setting it here, before
        ' Refresh, marks the current panel values as applied.
        _cfg.IsFilterButtonClicked = True

        ' The refresh runs last, after the validation has passed and both flags are set.
        _cfg.Refresh()
      End With
    End Sub
    ''' <summary>
    ''' Returns the panel to its spawn defaults. The grid cache is dropped, the spawn parameters are
    ''' replaced with a new empty set, and any super filter snapshot and its locks are discarded.
    ''' Each filter control then gets its default value, the filters are marked as not applied, and
    ''' the screen is refreshed.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      '-- Clear all filter controls back to default values and refresh all grids
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields

        'Clear Cache Item
        '----------------------------------------------------------------------
        Grid_DATA.CacheItem = Nothing

        'reset spawn parameters if there are Filter values to retain
        '-----------------------------------------------------------------------------------------------------
        _cfg.SpawnParameters = New SpawnParameters()

        'Set Super Filter Values to default
        '------------------------------------------------------------------------------------------------------
        ResetSuperFilterValues()

        'Set Filter values to Spawn defaults
        '-----------------------------------------------------------------------------------------------------
        .StockLocationNameFilterTextBox.Value = Nothing
        ' The name goes first, as emptying it restores the reset snapshot over the status filter.
        ' The status filter goes back to -1 rather than Nothing; every other combo, text box and
        ' date is emptied.
        .FilterStockLocationStatusIDFilterComboBox.SelectedValue = CType(-1, Integer?)
        ' Location is emptied before its dependent stock location combo and handling-unit name. If
        ' its change handler runs, it already empties those and clears the dependent list, and the
        ' next two lines set the same empty values again.
        .LocationIDFilterComboBox.SelectedValue = Nothing
        .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
        .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
        ' Unchecking Internal does not bring back the client and cage filters that checking it
        ' would clear. Those filters are emptied one by one on the lines below.
        .IsInternalFilterCheckBox.IsChecked = False
        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
        .StockCageOwnerClientIDFilterComboBox.SelectedValue = Nothing
        .StockCageReturnReasonIDFilterComboBox.SelectedValue = Nothing
        .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        .StockCageServiceContractIDFilterComboBox.SelectedValue = Nothing
        .IsStockCageForeignAssetFilterCheckBox.IsChecked = False
        .IsStockCageRepatriationFilterCheckBox.IsChecked = False
        .StockCageAssetModelIDFilterComboBox.SelectedValue = Nothing
        .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing
        .StockCageAssetStatusIDFilterComboBox.SelectedValue = Nothing
        .StockCageFailureCategoryIDFilterComboBox.SelectedValue = Nothing
        ' All five date pickers are emptied. A cleared pair cannot fail the From and To check in
        ' FilterButton_Click, because an empty side makes the comparison false.
        .AddedDateFilterDatePicker.Value = Nothing
        .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
        .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
        .LastAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
        .LastAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
        ' Defaults leave Internal, foreign asset and repatriation unchecked,
        ' and active checked.
        .IsActiveFilterCheckBox.IsChecked = True

        'Clear Datasets amd reset pn/pf state
        '----------------------------------------------------------------------
        _cfg.IsFilterButtonClicked = False

        'Refresh grids and visibility state
        '-------------------------------------------------------------------------
        _cfg.Refresh()

      End With
    End Sub
    ''' <summary>
    ''' Collapses the filter panel and tells MainForm whether content is showing. Focus then moves
    ''' on from the first control of the content panel, so the keyboard lands in the results area
    ''' instead of on a hidden filter.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

      ' Controls(0) is the first child of the content panel and is the start point handed to
      ' SelectNextControl.
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
    End Sub
    ''' <summary>
    ''' Opens the filter panel, the reverse of the collapse path.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      ' Puts focus on the first filter so the user can type straight away after expanding.
      _cfg.SelectFirstFilter()
    End Sub
    ''' <summary>
    ''' Status changes use the reaction shared by every filter change. The filters are revalidated
    ''' to show or hide the filter button and the cached grid data is dropped. On an initialised
    ''' screen the filters are marked as not applied and the content panel is hidden, so old rows
    ''' never sit under new criteria. RefreshState then recomputes which buttons may appear.
    ''' </summary>
    Public Sub FilterStockLocationStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          ' Filters_IsValid decides only the filter button's modal permission. An invalid panel
          ' hides the button, but the handler still drops the cache and refreshes state.
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          Grid_DATA.CacheItem = Nothing
          ' While the screen is not yet initialised only the cache is dropped. The applied flag
          ' and the content panel are left alone.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          ' RefreshState runs last, after the cache has been cleared, so GetState sees no grid
          ' data and the export and asset storage buttons are hidden.
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Runs the stock location name super filter. The first non-empty name saves every other filter
    ''' into the lock fields, blanks them, and sets their lock permission to Enable. Emptying the
    ''' name writes the saved values back and returns lock permission to Show. Example: Location 5
    ''' is chosen and the user types A, so 5 is saved and the location emptied. Typing AB changes
    ''' nothing more, and clearing the name selects 5 again.
    ''' </summary>
    Public Sub StockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      '-- Super Filters
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          '--- Toggle Syper Filter State ---------------------------------------------------------------------------
          If .StockLocationNameFilterTextBox.Value Is Nothing Then
            '--- Unlock Super Filters ------------------------------------------------------------------------------
            '--- Filter Super Filter is no longer active so restore all filter values ------------------------------
            _isStockLocationNameSuperFilterActive = False
            ' Restore order matters when setting a control raises its change handler. Location
            ' comes before its stock location combo and handling-unit name, which its handler
            ' empties, so the next lines put those back afterwards.
            .FilterStockLocationStatusIDFilterComboBox.SelectedValue = _FilterStockLocationStatusIDLockValue
            .LocationIDFilterComboBox.SelectedValue = _LocationIDLockValue
            .StockLocationStockLocationIDFilterComboBox.SelectedValue = _StockLocationStockLocationIDLockValue
            .HandlingUnitStockLocationNameFilterTextBox.Value = _HandlingUnitStockLocationNameLockValue
            ' Internal is restored before the client and cage filters. If a True snapshot makes
            ' its handler clear them, the lines that follow still set their saved values.
            .IsInternalFilterCheckBox.IsChecked = _IsInternalLockValue
            .ConsignmentClientIDFilterComboBox.SelectedValue = _ConsignmentClientIDLockValue
            .StockCageOwnerClientIDFilterComboBox.SelectedValue = _StockCageOwnerClientIDLockValue
            .StockCageReturnReasonIDFilterComboBox.SelectedValue = _StockCageReturnReasonIDLockValue
            ' Asset type comes after consignment and before service contract, asset model and
            ' model group. If the setters raise change handlers, the lists those selections depend
            ' on are reloaded before the saved values are put back.
            .AssetTypeIDFilterComboBox.SelectedValue = _AssetTypeIDLockValue
            .StockCageServiceContractIDFilterComboBox.SelectedValue = _StockCageServiceContractIDLockValue
            .IsStockCageForeignAssetFilterCheckBox.IsChecked = _IsStockCageForeignAssetLockValue
            .IsStockCageRepatriationFilterCheckBox.IsChecked = _IsStockCageRepatriationLockValue
            .StockCageAssetModelIDFilterComboBox.SelectedValue = _StockCageAssetModelIDLockValue
            .StockCageModelGroupIDFilterComboBox.SelectedValue = _StockCageModelGroupIDLockValue
            .StockCageAssetStatusIDFilterComboBox.SelectedValue = _StockCageAssetStatusIDLockValue
            .StockCageFailureCategoryIDFilterComboBox.SelectedValue = _StockCageFailureCategoryIDLockValue
            .AddedDateFilterDatePicker.Value = _AddedDateLockValue
            .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value = _LastNonAssetAuditStocktakeDateFromLockValue
            .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value = _LastNonAssetAuditStocktakeDateToLockValue
            .LastAssetAuditStocktakeDateFromFilterDatePicker.Value = _LastAssetAuditStocktakeDateFromLockValue
            .LastAssetAuditStocktakeDateToFilterDatePicker.Value = _LastAssetAuditStocktakeDateToLockValue
            .IsActiveFilterCheckBox.IsChecked = _IsActiveLockValue

            ' With the values back, each filter's lock permission returns to Show, the same value
            ' ResetSuperFilterValues sets.
            .FilterStockLocationStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .StockCageOwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .StockCageReturnReasonIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .AssetTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .StockCageServiceContractIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .IsStockCageForeignAssetFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .IsStockCageRepatriationFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .StockCageAssetModelIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .StockCageModelGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .StockCageAssetStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .StockCageFailureCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .AddedDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .LastNonAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .LastNonAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .LastAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .LastAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            .IsActiveFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

          Else
            '--- Lock Super Filters ---------------------------------------------------------------------------------
            If _isStockLocationNameSuperFilterActive = False Then

              '--- Filter Super Filter is now active so store current filter values -------------------------------
              _isStockLocationNameSuperFilterActive = True
              ' The snapshot is taken only when the super filter starts. Later edits to the name
              ' keep the first snapshot, so it reflects the panel as it was before any name was
              ' typed.
              _FilterStockLocationStatusIDLockValue = .FilterStockLocationStatusIDFilterComboBox.SelectedValue
              _LocationIDLockValue = .LocationIDFilterComboBox.SelectedValue
              _StockLocationStockLocationIDLockValue = .StockLocationStockLocationIDFilterComboBox.SelectedValue
              _HandlingUnitStockLocationNameLockValue = .HandlingUnitStockLocationNameFilterTextBox.Value
              _IsInternalLockValue = .IsInternalFilterCheckBox.IsChecked.Value
              _ConsignmentClientIDLockValue = .ConsignmentClientIDFilterComboBox.SelectedValue
              _StockCageOwnerClientIDLockValue = .StockCageOwnerClientIDFilterComboBox.SelectedValue
              _StockCageReturnReasonIDLockValue = .StockCageReturnReasonIDFilterComboBox.SelectedValue
              _AssetTypeIDLockValue = .AssetTypeIDFilterComboBox.SelectedValue
              _StockCageServiceContractIDLockValue = .StockCageServiceContractIDFilterComboBox.SelectedValue
              _IsStockCageForeignAssetLockValue = .IsStockCageForeignAssetFilterCheckBox.IsChecked.Value
              _IsStockCageRepatriationLockValue = .IsStockCageRepatriationFilterCheckBox.IsChecked.Value
              _StockCageAssetModelIDLockValue = .StockCageAssetModelIDFilterComboBox.SelectedValue
              _StockCageModelGroupIDLockValue = .StockCageModelGroupIDFilterComboBox.SelectedValue
              _StockCageAssetStatusIDLockValue = .StockCageAssetStatusIDFilterComboBox.SelectedValue
              _StockCageFailureCategoryIDLockValue = .StockCageFailureCategoryIDFilterComboBox.SelectedValue
              _AddedDateLockValue = .AddedDateFilterDatePicker.Value
              _LastNonAssetAuditStocktakeDateFromLockValue = .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value
              _LastNonAssetAuditStocktakeDateToLockValue = .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value
              _LastAssetAuditStocktakeDateFromLockValue = .LastAssetAuditStocktakeDateFromFilterDatePicker.Value
              _LastAssetAuditStocktakeDateToLockValue = .LastAssetAuditStocktakeDateToFilterDatePicker.Value
              _IsActiveLockValue = .IsActiveFilterCheckBox.IsChecked.Value

              ' Blanking sets the status to Nothing rather than the -1 a clear uses, and Active is
              ' unchecked as well. Every other filter is left empty or unchecked while the name is
              ' in use.
              .FilterStockLocationStatusIDFilterComboBox.SelectedValue = Nothing
              .LocationIDFilterComboBox.SelectedValue = Nothing

              .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
              .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
              .IsInternalFilterCheckBox.IsChecked = False
              .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
              .StockCageOwnerClientIDFilterComboBox.SelectedValue = Nothing
              .StockCageReturnReasonIDFilterComboBox.SelectedValue = Nothing
              .AssetTypeIDFilterComboBox.SelectedValue = Nothing
              .StockCageServiceContractIDFilterComboBox.SelectedValue = Nothing
              .IsStockCageForeignAssetFilterCheckBox.IsChecked = False
              .IsStockCageRepatriationFilterCheckBox.IsChecked = False
              .StockCageAssetModelIDFilterComboBox.SelectedValue = Nothing
              .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing
              .StockCageAssetStatusIDFilterComboBox.SelectedValue = Nothing
              .StockCageFailureCategoryIDFilterComboBox.SelectedValue = Nothing
              .AddedDateFilterDatePicker.Value = Nothing
              .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
              .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
              .LastAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
              .LastAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
              ' Active is unchecked here and restored from its snapshot on unlock. A clear sets it
              ' back to checked on its own.
              .IsActiveFilterCheckBox.IsChecked = False

              ' Lock permission switches to Enable for every other filter while a name is set.
              ' Unlocking and ResetSuperFilterValues both return it to Show.
              .FilterStockLocationStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

              .StockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .StockCageOwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .StockCageReturnReasonIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .AssetTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .StockCageServiceContractIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .IsStockCageForeignAssetFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .IsStockCageRepatriationFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .StockCageAssetModelIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .StockCageModelGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .StockCageAssetStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .StockCageFailureCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .AddedDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .LastNonAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .LastNonAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .LastAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .LastAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
              .IsActiveFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

            End If

          End If
          ' Runs on every name edit, including keystrokes that neither lock nor unlock. Each one
          ' drops the cached grid data, hides content, and marks the filters as not applied.
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Keeps the location and its dependants in step. The handling-unit name and the stock location
    ''' selection are emptied. With a location chosen, the stock location list for it is fetched and
    ''' loaded with events suppressed; with none, the list is cleared. The chosen location is also
    ''' written to FilterAutoPopulateHelper before the shared invalidate and refresh steps.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Zones the Location id selected
      ' Security filters
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If


          If Not .LocationIDFilterComboBox.SelectedValue.HasValue Then
            .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
          End If
          If Not .LocationIDFilterComboBox.SelectedValue Is Nothing Then
            .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
          End If
          ' The child selection is emptied before the reload, so a stock location that belongs to
          ' one location is never left selected under another.
          .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
          ' The list is fetched by passing False with the location's value to
          ' StockLocation_StockLocationList.Get.
          If .LocationIDFilterComboBox.SelectedValue.HasValue Then
            ' get the grid parameters filter cache item if required
            FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue)
            ' A failed fetch throws a ScreenDataException built from the cache item. The Catch
            ' below turns it into an abort of the screen, and the Initialize call is never
            ' reached.
            If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM)
            Else
              '--- In the finally block we need to ensure that the suppress events is reset ----
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

              ' load grid parameters  Filter into grid
              .StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data, Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)

              '--- Reset the suppress events flag -----------------------------------------------
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End If
            ' Set the dependency permission correctly. 
            ' This logic wasn't in the position handling for the conditional logic. 
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

          Else
            ' With no location the child list is emptied and its dependency permission drops to
            ' Enable, the value the reload path raises to Show.
            .StockLocationStockLocationIDFilterComboBox.Clear()
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

          End If
          ' Written on every change, including an empty one, so the helper never keeps a location
          ' this panel has stopped showing.
          Common.Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

          ' The shared steps run after the child list is settled, so RefreshState sees the final
          ' location value when it works out the handling-unit and asset storage rules.
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' This combo has no dependants here. Only the shared steps run: revalidate, drop the cache,
    ''' hide content, and refresh state.
    ''' </summary>
    Public Sub StockLocationStockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          ' Choosing a child stock location counts as a new filter, so the rows on screen are
          ' discarded until Filter is pressed again.
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Handling-unit name edits use only the shared steps. Whether this box may be used depends on
    ''' the location filter, which RefreshState applies through its state permission.
    ''' </summary>
    Public Sub HandlingUnitStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Checking Internal empties the eleven client and cage filters. Unchecking leaves them as they
    ''' are. The consignment, asset type, service contract, foreign asset, asset model, model group,
    ''' asset status and failure category handlers uncheck Internal when they receive a value, so
    ''' Internal and those filters exclude one another from either side.
    ''' </summary>
    Public Sub IsInternalFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If
          ' Each test reads IsChecked again instead of once up front. If an earlier clearing
          ' unchecks Internal, the remaining filters are left as they are.
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .StockCageOwnerClientIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .StockCageReturnReasonIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            ' Emptying asset type here also empties, through its own handler if that runs, the
            ' service contract, asset model and model group lists that depend on it.
            .AssetTypeIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .StockCageServiceContractIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .IsStockCageForeignAssetFilterCheckBox.IsChecked = False

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .IsStockCageRepatriationFilterCheckBox.IsChecked = False

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .StockCageAssetModelIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .StockCageAssetStatusIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsInternalFilterCheckBox.IsChecked = True Then

            .StockCageFailureCategoryIDFilterComboBox.SelectedValue = Nothing

          End If
          ' The shared steps follow the clearing, so the cache is dropped once the related filters
          ' have settled.
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' A chosen consignment client unchecks Internal. Service contract and model group selections
    ''' are emptied each time. Their lists are reloaded only when asset type and consignment client
    ''' are both set, and cleared otherwise. Example: asset type 3 with client 7 loads contracts and
    ''' model groups for 3 and 7, while client 7 alone clears both lists.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          ' Only a chosen client unchecks Internal. Emptying the client leaves Internal as it is.
          If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
            .IsInternalFilterCheckBox.IsChecked = False
          End If
          .StockCageServiceContractIDFilterComboBox.SelectedValue = Nothing
          ' And evaluates both HasValue checks here. Both are simple reads, so the result is the
          ' same as with AndAlso.
          If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And
             .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
            ' get the grid parameters filter cache item if required
            FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue)
            ' A failed contract fetch throws before the combo is reloaded, which leaves its
            ' previous items in place and hands the screen to the abort path.
            If Not FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM)
            Else
              '--- In the finally block we need to ensure that the suppress events is reset ----
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

              ' load grid parameters  Filter into grid
              .StockCageServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)

              '--- Reset the suppress events flag -----------------------------------------------
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End If
            ' Set the dependency permission correctly. 
            ' This logic wasn't in the position handling for the conditional logic. 
            .StockCageServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

          Else
            .StockCageServiceContractIDFilterComboBox.Clear()
            .StockCageServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

          End If
          ' The model group lookup also passes the current service contract selection. That
          ' selection was emptied at the start of this handler, so the groups are fetched with no
          ' contract unless one was set since.
          .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing
          If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And
             .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
            ' get the grid parameters filter cache item if required
            FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup.Get(Nothing, .StockCageServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue)
            ' Failure is handled the same way as for the contracts: a ScreenDataException built
            ' from the cache item aborts the screen.
            If Not FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM)
            Else
              '--- In the finally block we need to ensure that the suppress events is reset ----
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

              ' load grid parameters  Filter into grid
              .StockCageModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup.Fields.MODELGROUPNAME)

              '--- Reset the suppress events flag -----------------------------------------------
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End If
            ' Set the dependency permission correctly. 
            ' This logic wasn't in the position handling for the conditional logic. 
            .StockCageModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

          Else
            ' Without both keys, the model group list is cleared and its dependency permission
            ' drops to Enable.
            .StockCageModelGroupIDFilterComboBox.Clear()
            .StockCageModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Owner client has no dependants and does not touch Internal, so only the shared steps run.
    ''' Checking Internal or Foreign asset empties this filter.
    ''' </summary>
    Public Sub StockCageOwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Works like the owner client: no cascade starts here, but checking Internal or Foreign asset
    ''' clears this filter.
    ''' </summary>
    Public Sub StockCageReturnReasonIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Asset type drives three lists. Like consignment, it unchecks Internal and reloads contracts
    ''' and model groups only when a consignment client is also set. The asset model list depends on
    ''' asset type alone and is reloaded whenever a type is chosen. Example: type 3 with no client
    ''' loads models for type 3 and clears the contract and model group lists.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          ' Only a chosen type unchecks Internal. Emptying the type leaves Internal as it is.
          If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
            .IsInternalFilterCheckBox.IsChecked = False
          End If
          .StockCageServiceContractIDFilterComboBox.SelectedValue = Nothing
          If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And
             .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
            ' get the grid parameters filter cache item if required
            FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM)
            Else
              '--- In the finally block we need to ensure that the suppress events is reset ----
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

              ' load grid parameters  Filter into grid
              .StockCageServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)

              '--- Reset the suppress events flag -----------------------------------------------
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End If
            ' Set the dependency permission correctly. 
            ' This logic wasn't in the position handling for the conditional logic. 
            .StockCageServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

          Else
            .StockCageServiceContractIDFilterComboBox.Clear()
            .StockCageServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

          End If
          ' The model selection is emptied before the reload, so a model from another asset type
          ' does not stay selected.
          .StockCageAssetModelIDFilterComboBox.SelectedValue = Nothing
          ' The asset model list is keyed on asset type only, so the consignment client plays no
          ' part here.
          If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
            ' get the grid parameters filter cache item if required
            FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetModel_InclUnknown.Get(.AssetTypeIDFilterComboBox.SelectedValue, False)
            ' Models come from AssetModel_InclUnknown.Get with the asset type and a fixed False. A
            ' failed fetch aborts the screen like the other lookups.
            If Not FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM)
            Else
              '--- In the finally block we need to ensure that the suppress events is reset ----
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

              ' load grid parameters  Filter into grid
              .StockCageAssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageAssetModelID_CACHEITEM.Data, Common.DAL.Silos.AssetModel_InclUnknown.Fields.ASSETMODELID, Common.DAL.Silos.AssetModel_InclUnknown.Fields.ASSETMODELNAME)

              '--- Reset the suppress events flag -----------------------------------------------
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End If
            ' Set the dependency permission correctly. 
            ' This logic wasn't in the position handling for the conditional logic. 
            .StockCageAssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

          Else
            .StockCageAssetModelIDFilterComboBox.Clear()
            .StockCageAssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

          End If
          .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing
          ' Model groups use the same two keys as the contracts and also pass the current contract
          ' selection, which was emptied earlier in this handler.
          If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And
             .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
            ' get the grid parameters filter cache item if required
            FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup.Get(Nothing, .StockCageServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM)
            Else
              '--- In the finally block we need to ensure that the suppress events is reset ----
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

              ' load grid parameters  Filter into grid
              .StockCageModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup.Fields.MODELGROUPNAME)

              '--- Reset the suppress events flag -----------------------------------------------
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End If
            ' Set the dependency permission correctly. 
            ' This logic wasn't in the position handling for the conditional logic. 
            .StockCageModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

          Else
            .StockCageModelGroupIDFilterComboBox.Clear()
            .StockCageModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' A chosen contract unchecks Internal, Foreign asset and Repatriation. The model group is then
    ''' emptied and reloaded with the contract as an extra key when asset type and consignment
    ''' client are both set. Emptying the contract undoes none of those unchecks.
    ''' </summary>
    Public Sub StockCageServiceContractIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          ' The three flag checks each read HasValue separately. They act only when a contract is
          ' chosen.
          If .StockCageServiceContractIDFilterComboBox.SelectedValue.HasValue Then
            .IsInternalFilterCheckBox.IsChecked = False
          End If
          If .StockCageServiceContractIDFilterComboBox.SelectedValue.HasValue Then
            .IsStockCageForeignAssetFilterCheckBox.IsChecked = False
          End If
          If .StockCageServiceContractIDFilterComboBox.SelectedValue.HasValue Then
            .IsStockCageRepatriationFilterCheckBox.IsChecked = False
          End If
          ' Model group is emptied whether or not the contract has a value, because the available
          ' groups depend on the contract.
          .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing
          ' Without both asset type and consignment client, the model group list is cleared even
          ' when a contract is chosen.
          If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And
             .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
            ' get the grid parameters filter cache item if required
            FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup.Get(Nothing, .StockCageServiceContractIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM)
            Else
              '--- In the finally block we need to ensure that the suppress events is reset ----
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

              ' load grid parameters  Filter into grid
              .StockCageModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup.Fields.MODELGROUPNAME)

              '--- Reset the suppress events flag -----------------------------------------------
              RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End If
            ' Set the dependency permission correctly. 
            ' This logic wasn't in the position handling for the conditional logic. 
            .StockCageModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

          Else
            .StockCageModelGroupIDFilterComboBox.Clear()
            .StockCageModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable

          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Checking Foreign asset unchecks Internal and empties owner client, return reason and service
    ''' contract. It does not touch Repatriation. Unchecking Foreign asset brings none of the
    ''' cleared filters back.
    ''' </summary>
    Public Sub IsStockCageForeignAssetFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If
          ' Each test reads the box again. It acts only while Foreign asset is checked.
          If .IsStockCageForeignAssetFilterCheckBox.IsChecked = True Then

            .IsInternalFilterCheckBox.IsChecked = False

          End If
          If .IsStockCageForeignAssetFilterCheckBox.IsChecked = True Then

            .StockCageOwnerClientIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsStockCageForeignAssetFilterCheckBox.IsChecked = True Then

            .StockCageReturnReasonIDFilterComboBox.SelectedValue = Nothing

          End If
          If .IsStockCageForeignAssetFilterCheckBox.IsChecked = True Then

            ' Emptying the contract here can reach the contract handler, which acts only on a
            ' value, so Foreign asset is not unchecked in return.
            .StockCageServiceContractIDFilterComboBox.SelectedValue = Nothing

          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Checking Repatriation unchecks Foreign asset. Checking Foreign asset does not uncheck
    ''' Repatriation, so only this direction is enforced. Unchecking Repatriation changes no other
    ''' filter.
    ''' </summary>
    Public Sub IsStockCageRepatriationFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If
          ' Acts only on the checked state. The rest of the handler is the shared steps.
          If .IsStockCageRepatriationFilterCheckBox.IsChecked = True Then

            .IsStockCageForeignAssetFilterCheckBox.IsChecked = False

          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' A chosen asset model unchecks Internal and empties model group, and the model group handler
    ''' empties asset model in turn. The HasValue guards stop the pair from clearing each other back
    ''' and forth: emptying one leaves the other's handler with no value and nothing to do.
    ''' </summary>
    Public Sub StockCageAssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          If .StockCageAssetModelIDFilterComboBox.SelectedValue.HasValue Then
            .IsInternalFilterCheckBox.IsChecked = False
          End If
          ' Asset model and model group are treated as alternatives, so choosing a model drops any
          ' group selection.
          If .StockCageAssetModelIDFilterComboBox.SelectedValue.HasValue Then
            .StockCageModelGroupIDFilterComboBox.SelectedValue = Nothing
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Mirror of the asset model handler. A chosen group unchecks Internal and empties the asset
    ''' model, and an empty group changes nothing else.
    ''' </summary>
    Public Sub StockCageModelGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          If .StockCageModelGroupIDFilterComboBox.SelectedValue.HasValue Then
            .IsInternalFilterCheckBox.IsChecked = False
          End If
          ' Clearing the asset model here reaches its handler with no value, so the group just
          ' chosen is left in place.
          If .StockCageModelGroupIDFilterComboBox.SelectedValue.HasValue Then
            .StockCageAssetModelIDFilterComboBox.SelectedValue = Nothing
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' A chosen asset status only unchecks Internal before the shared steps. Emptying it changes no
    ''' other filter.
    ''' </summary>
    Public Sub StockCageAssetStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If
          If .StockCageAssetStatusIDFilterComboBox.SelectedValue.HasValue Then

            .IsInternalFilterCheckBox.IsChecked = False

          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Same as asset status: a chosen failure category unchecks Internal, and nothing else
    ''' cascades.
    ''' </summary>
    Public Sub StockCageFailureCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If
          If .StockCageFailureCategoryIDFilterComboBox.SelectedValue.HasValue Then

            .IsInternalFilterCheckBox.IsChecked = False

          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Date pickers use only the shared steps when their value changes. Range checks against
    ''' MinValue and MaxValue wait until the picker loses focus.
    ''' </summary>
    Public Sub AddedDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' The From and To order of this pair is not checked while typing. FilterButton_Click compares
    ''' them when Filter is pressed.
    ''' </summary>
    Public Sub LastNonAssetAuditStocktakeDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Shared steps only. The To date's order against From is checked in FilterButton_Click, not
    ''' here.
    ''' </summary>
    Public Sub LastNonAssetAuditStocktakeDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Shared steps only. The asset audit range is compared as a pair when Filter is pressed.
    ''' </summary>
    Public Sub LastAssetAuditStocktakeDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Shared steps only. An out-of-range date is caught by this picker's Leave handler.
    ''' </summary>
    Public Sub LastAssetAuditStocktakeDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Active has no dependants. The super filter lock unchecks it, and a clear checks it again.
    ''' </summary>
    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      ' Filters - GridParameter
      ' Set the grid spawn parameter value if this is acceptable
      '----------------------------------------------------------------------------------------------
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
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
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Runs when focus leaves the picker. A date before MinValue or after MaxValue is reported in
    ''' dd/MM/yyyy, and the picker is emptied. Example: with a MinValue of 01/01/2000, entering
    ''' 15/06/1999 shows the before message and clears the date.
    ''' </summary>
    Public Sub AddedDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      'Filters - Validation
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
        If .AddedDateFilterDatePicker.Value.HasValue Then
          If .AddedDateFilterDatePicker.Value < .AddedDateFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Created Date' cannot be before {0:dd/MM/yyyy}", .AddedDateFilterDatePicker.MinValue))
            .AddedDateFilterDatePicker.Value = Nothing
          End If
        End If
        ' HasValue is tested again because the first check may have emptied the date. An emptied
        ' picker skips the upper bound, so only one message appears.
        If .AddedDateFilterDatePicker.Value.HasValue Then
          If .AddedDateFilterDatePicker.Value > .AddedDateFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Created Date' cannot be after {0:dd/MM/yyyy}", .AddedDateFilterDatePicker.MaxValue))
            .AddedDateFilterDatePicker.Value = Nothing
          End If
        End If
      End With

    End Sub
    ''' <summary>
    ''' The non-asset audit range is labelled 'Last Stocktake Date' in its messages. The bounds
    ''' logic matches the created date check, including clearing the picker on failure.
    ''' </summary>
    Public Sub LastNonAssetAuditStocktakeDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      'Filters - Validation
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
        If .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value.HasValue Then
          If .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value < .LastNonAssetAuditStocktakeDateFromFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Stocktake Date From' cannot be before {0:dd/MM/yyyy}", .LastNonAssetAuditStocktakeDateFromFilterDatePicker.MinValue))
            .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
          End If
        End If
        If .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value.HasValue Then
          If .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value > .LastNonAssetAuditStocktakeDateFromFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Stocktake Date From' cannot be after {0:dd/MM/yyyy}", .LastNonAssetAuditStocktakeDateFromFilterDatePicker.MaxValue))
            .LastNonAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
          End If
        End If
      End With

    End Sub
    ''' <summary>
    ''' Same checks for the non-asset audit To date. A date that is emptied here no longer takes
    ''' part in the range comparison when Filter is pressed.
    ''' </summary>
    Public Sub LastNonAssetAuditStocktakeDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      'Filters - Validation
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
        If .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value.HasValue Then
          If .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value < .LastNonAssetAuditStocktakeDateToFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Stocktake Date To' cannot be before {0:dd/MM/yyyy}", .LastNonAssetAuditStocktakeDateToFilterDatePicker.MinValue))
            .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
          End If
        End If
        If .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value.HasValue Then
          If .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value > .LastNonAssetAuditStocktakeDateToFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Stocktake Date To' cannot be after {0:dd/MM/yyyy}", .LastNonAssetAuditStocktakeDateToFilterDatePicker.MaxValue))
            .LastNonAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
          End If
        End If
      End With

    End Sub
    ''' <summary>
    ''' Same checks for the asset audit From date, with its own MinValue and MaxValue and its own
    ''' message label.
    ''' </summary>
    Public Sub LastAssetAuditStocktakeDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      'Filters - Validation
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
        If .LastAssetAuditStocktakeDateFromFilterDatePicker.Value.HasValue Then
          If .LastAssetAuditStocktakeDateFromFilterDatePicker.Value < .LastAssetAuditStocktakeDateFromFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Asset Audit Date From' cannot be before {0:dd/MM/yyyy}", .LastAssetAuditStocktakeDateFromFilterDatePicker.MinValue))
            .LastAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
          End If
        End If
        If .LastAssetAuditStocktakeDateFromFilterDatePicker.Value.HasValue Then
          If .LastAssetAuditStocktakeDateFromFilterDatePicker.Value > .LastAssetAuditStocktakeDateFromFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Asset Audit Date From' cannot be after {0:dd/MM/yyyy}", .LastAssetAuditStocktakeDateFromFilterDatePicker.MaxValue))
            .LastAssetAuditStocktakeDateFromFilterDatePicker.Value = Nothing
          End If
        End If
      End With

    End Sub
    ''' <summary>
    ''' Same checks for the asset audit To date. Emptying it also stops the From and To comparison
    ''' from warning.
    ''' </summary>
    Public Sub LastAssetAuditStocktakeDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      '----------------------------------------------------------------------------------------------
      'Filters - Validation
      '----------------------------------------------------------------------------------------------
      With _cfg.Fields
        If .LastAssetAuditStocktakeDateToFilterDatePicker.Value.HasValue Then
          If .LastAssetAuditStocktakeDateToFilterDatePicker.Value < .LastAssetAuditStocktakeDateToFilterDatePicker.MinValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Asset Audit Date To' cannot be before {0:dd/MM/yyyy}", .LastAssetAuditStocktakeDateToFilterDatePicker.MinValue))
            .LastAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
          End If
        End If
        If .LastAssetAuditStocktakeDateToFilterDatePicker.Value.HasValue Then
          If .LastAssetAuditStocktakeDateToFilterDatePicker.Value > .LastAssetAuditStocktakeDateToFilterDatePicker.MaxValue Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Asset Audit Date To' cannot be after {0:dd/MM/yyyy}", .LastAssetAuditStocktakeDateToFilterDatePicker.MaxValue))
            .LastAssetAuditStocktakeDateToFilterDatePicker.Value = Nothing
          End If
        End If
      End With

    End Sub


    ''' <summary>
    ''' Ends any super filter without restoring it. The flag drops, every snapshot field is set to
    ''' Nothing, and each filter's lock permission returns to Show. Control values are not touched,
    ''' so the caller must set them; ClearFilterButton_Click does so straight after calling this.
    ''' </summary>
    Friend Sub ResetSuperFilterValues()
      With _cfg.Fields
        _isStockLocationNameSuperFilterActive = False
        _FilterStockLocationStatusIDLockValue = Nothing
        _LocationIDLockValue = Nothing
        _StockLocationStockLocationIDLockValue = Nothing
        _HandlingUnitStockLocationNameLockValue = Nothing
        ' Nothing assigned to a Boolean field becomes False. A later restore from this snapshot
        ' therefore unchecks Internal, both asset flags and Active rather than leaving them as
        ' they were.
        _IsInternalLockValue = Nothing
        _ConsignmentClientIDLockValue = Nothing
        _StockCageOwnerClientIDLockValue = Nothing
        _StockCageReturnReasonIDLockValue = Nothing
        _AssetTypeIDLockValue = Nothing
        _StockCageServiceContractIDLockValue = Nothing
        _IsStockCageForeignAssetLockValue = Nothing
        _IsStockCageRepatriationLockValue = Nothing
        _StockCageAssetModelIDLockValue = Nothing
        _StockCageModelGroupIDLockValue = Nothing
        _StockCageAssetStatusIDLockValue = Nothing
        _StockCageFailureCategoryIDLockValue = Nothing
        _AddedDateLockValue = Nothing
        _LastNonAssetAuditStocktakeDateFromLockValue = Nothing
        _LastNonAssetAuditStocktakeDateToLockValue = Nothing
        _LastAssetAuditStocktakeDateFromLockValue = Nothing
        _LastAssetAuditStocktakeDateToLockValue = Nothing
        _IsActiveLockValue = Nothing

        ' Every lock goes back to Show here, whether or not a super filter was active, so the call
        ' can be repeated without harm.
        .FilterStockLocationStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .StockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .StockCageOwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .StockCageReturnReasonIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .AssetTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .StockCageServiceContractIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .IsStockCageForeignAssetFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .IsStockCageRepatriationFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .StockCageAssetModelIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .StockCageModelGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .StockCageAssetStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .StockCageFailureCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .AddedDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .LastNonAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .LastNonAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .LastAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .LastAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        .IsActiveFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
      End With
    End Sub

    ''' <summary>
    ''' Captures the two facts the permission rules need. Grid data counts as absent when the cache
    ''' item is Nothing or its data is empty. The location filter counts as absent when the combo
    ''' has no value. Because every filter change sets the cache item to Nothing, the grid counts as
    ''' empty from any change until new data is cached.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        ' OrElse skips the IsEmpty call when there is no cache item, so Data is never read from
        ' Nothing.
        Return New State(Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data), Not .LocationIDFilterComboBox.SelectedValue.HasValue)
      End With
    End Function
    ''' <summary>
    ''' Recomputes the state, resets each managed control's state permission, sets new ones from the
    ''' rules, then applies them. Example: a chosen location with no data hides export, add and end.
    ''' Data with no location leaves export unrestricted by state, hides add and end, and sets the
    ''' handling-unit box to Enable.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          '--- Evaluate the screen state factors and Return a State Factor Object ---
          _currentState = GetState()
          '--- UnFreeze the state controls prior to setting Permissions -------------
          .GridTab.ControlPermissions.ResetState()
          .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ResetState()
          .ExportReportButton.ControlPermissions.ResetState()
          .AssetStorage_AddButton.ControlPermissions.ResetState()
          .AssetStorage_EndButton.ControlPermissions.ResetState()
          '--- Set the State permissions for Controls in their current state --------
          If CurrentState.HasNoLocationIDFilter Then
            ' With no location the handling-unit box gets Enable. With one, its state permission
            ' stays as ResetState left it.
            .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
          End If
          If CurrentState.HasNoGridData Then
            .ExportReportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If
          If CurrentState.HasNoGridData Then
            ' Add and end are hidden by either no grid data or no location. Both need loaded rows
            ' and a chosen location before state lets them show.
            .AssetStorage_AddButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          If CurrentState.HasNoLocationIDFilter Then
            .AssetStorage_AddButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If
          If CurrentState.HasNoGridData Then
            .AssetStorage_EndButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If

          If CurrentState.HasNoLocationIDFilter Then
            .AssetStorage_EndButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          End If
          '--- Apply the Permission for each control. ----------------------------------------
          .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
          .ExportReportButton.ControlPermissions.ApplyPermissionType()
          .AssetStorage_AddButton.ControlPermissions.ApplyPermissionType()
          .AssetStorage_EndButton.ControlPermissions.ApplyPermissionType()
          ' GridTab is reset and applied without a state rule of its own, so its other permission
          ' layers alone decide it.
          .GridTab.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Common.Structures.ScreenDataException
        ' RefreshState catches its own failures and uses the same abort path as the handlers, so
        ' callers do not need their own guard around it.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        ' Runs on every exit from RefreshState and passes a screen flagged for abort to
        ' ScreenCriticalError.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

  End Class

End Namespace
