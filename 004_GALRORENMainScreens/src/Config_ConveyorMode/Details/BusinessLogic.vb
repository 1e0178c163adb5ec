' Drives a tabbed conveyor-mode configuration screen: it handles control, grid, key and button
' events, derives a State from the shared _cfg.Fields, and turns that state into read-only or
' hidden permissions on tabs, controls and grid columns. Choosing a conveyor mode loads five mode
' flags, and their handlers clear dependent inputs and call RefreshState. Each edit sets
' DataBinder.IsDirty and calls a *_RefreshControlPermissions method, which locks other windows,
' menus and tabs while changes are pending and shows or hides the save and cancel buttons. Save,
' cancel and refresh actions pass persistence to _cfg.DataBinder or the data layer, then reload
' through _cfg.Refresh.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Tools
Imports GALROREN.Common.DAL
Imports DAL = GALROREN.Common.DAL
Imports GALROREN.Common.Constants
Imports SM = GALROREN.Common.Helpers.StateMachine
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Config_ConveyorMode.Details

  ''' <summary>
  ''' Holds no screen data of its own. Every handler reads and writes through _cfg.Fields, and the
  ''' only cached value is the state computed by the latest RefreshState call.
  ''' </summary>
  Public Class BusinessLogic

#Region "Local Variables"

    ''' <summary>
    ''' The screen configuration passed to the constructor. It supplies Fields, DataBinder,
    ''' CustomMethods, Screen and Refresh, and the abort-and-close error handlers report to it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Assigned only inside RefreshState. It keeps its default value until RefreshState first runs.
    ''' </summary>
    Private _currentState As State

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the state stored by the last RefreshState call without recomputing it.
    ''' RefreshState_ConveyorLaneGrid builds its own state through GetState and never updates this
    ''' value.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region "Constructor Logic"

    ''' <summary>
    ''' Only stores the configuration. Fields, grids and state are not touched until the first event
    ''' or refresh arrives.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region "Check State() Logic"

    ''' <summary>
    ''' Builds a fresh State from the current field values on every call and has no side effects.
    ''' RefreshState and RefreshState_ConveyorLaneGrid are the callers that turn the result into
    ''' permissions.
    ''' </summary>
    Protected Function GetState() As State
      Dim f As Fields = _cfg.Fields

      ' The first two arguments are always opposites. For a new record with ConfigID Nothing the
      ' first is True and the second is False, and a loaded record flips both. Each mode flag goes
      ' through ExactMatch against False, while IsTHN is matched against both False and True.
      Dim s As New State(Not f.ConfigID.HasValue,
                         f.ConfigID.HasValue,
                         ExactMatch(f.IsCheckIn, False),
                         ExactMatch(f.IsDispatchPalletReSort, False),
                         ExactMatch(f.IsDispatchPick, False),
                         ExactMatch(f.IsPostCheckInReSort, False),
                         ExactMatch(f.IsStocktakeResort, False),
                         ExactMatch(f.IsTHN, False),
                         ExactMatch(f.IsTHN, True))

      Return s
    End Function

    ''' <summary>
    ''' Every tab switch runs a full _cfg.Refresh, so whatever that refresh reloads runs again for
    ''' the newly selected tab.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the stocktake list screen with default spawn parameters. No value from the current
    ''' record is passed.
    ''' </summary>
    Sub VIEWSTOCKTAKEBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        APP.MainForm.OpenScreen(GetType(Screens.Stocktake.List.Configuration),
                                New Screens.Stocktake.List.SpawnParameters)
      End With
    End Sub

    ''' <summary>
    ''' Opens the checked-in movement details screen with default spawn parameters and passes
    ''' nothing from this record.
    ''' </summary>
    Sub MAIN_VIEWMOVEMENT_CHECKEDINBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        APP.MainForm.OpenScreen(GetType(Screens.Movement_CheckedIn.Details.Configuration),
                                New Screens.Movement_CheckedIn.Details.SpawnParameters)
      End With
    End Sub

    ''' <summary>
    ''' Opens the stocktake asset screen for the stocktake re-sort pair of fields, limited to the
    ''' current user and recent items. StocktakeReSortStocktakeID is filled by the stocktake re-sort
    ''' combo handler, and RefreshState hides this button when the state is not a stocktake re-sort.
    ''' </summary>
    Sub MAIN_EDITSTOCKTAKEASSETBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        APP.MainForm.OpenScreen(GetType(Screens.StocktakeAsset.Details.Configuration),
                                New Screens.StocktakeAsset.Details.SpawnParameters With {
                                                       .IsCurrentUser = True,
                                                       .IsRecent = True,
                                                       .StocktakeID = _cfg.Fields.StocktakeReSortStocktakeID,
                                                       .StocktakeStockLocationName = _cfg.Fields.StocktakeReSortStockCageStockLocationName
                                                       })
      End With
    End Sub

    ''' <summary>
    ''' Passes the dispatch order combo's selected value as given, so it is Nothing when no order is
    ''' chosen. RefreshState hides this button unless the mode is a dispatch pick.
    ''' </summary>
    Sub MAIN_EDITDISPATCHORDER_PROCESSINGBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        APP.MainForm.OpenScreen(GetType(Screens.DispatchOrder_Processing.Details.Configuration),
                                New Screens.DispatchOrder_Processing.Details.SpawnParameters With {
                                                       .DispatchOrderID = _cfg.Fields.DispatchPickDispatchOrderIDComboBox.SelectedValue,
                                                       .StockCageStockLocationName = _cfg.Fields.DispatchPickStockCageStockLocationName
                                                       })
      End With
    End Sub

    ''' <summary>
    ''' Same target screen as the stocktake re-sort button, but fed from the post check-in fields.
    ''' Both of those fields are set when a post check-in stock cage is chosen in
    ''' PostCheckInStocktakeStockLocationIDComboBox_SelectedValueChanged.
    ''' </summary>
    Sub MAIN_EDITSTOCKTAKEASSET_POSTCHECKINBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        APP.MainForm.OpenScreen(GetType(Screens.StocktakeAsset.Details.Configuration),
                                New Screens.StocktakeAsset.Details.SpawnParameters With {
                                                       .IsCurrentUser = True,
                                                       .IsRecent = True,
                                                       .StocktakeID = _cfg.Fields.PostCheckInReSortStocktakeID,
                                                       .StocktakeStockLocationName = _cfg.Fields.PostCheckInStockCageStockLocationName
                                                       })
      End With
    End Sub

    ''' <summary>
    ''' Feeds the stocktake asset screen from the dispatch pallet re-sort fields.
    ''' DispatchPalletReSortStocktakeStockLocationIDComboBox_SelectedValueChanged fills both of
    ''' them.
    ''' </summary>
    Sub MAIN_EDITSTOCKTAKEASSET_DISPATCHPALLETRESORTBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        APP.MainForm.OpenScreen(GetType(Screens.StocktakeAsset.Details.Configuration),
                                New Screens.StocktakeAsset.Details.SpawnParameters With {
                                                       .IsCurrentUser = True,
                                                       .IsRecent = True,
                                                       .StocktakeID = _cfg.Fields.DispatchPalletReSortStocktakeID,
                                                       .StocktakeStockLocationName = _cfg.Fields.DispatchPalletReSortDispatchPalletName
                                                       })
      End With
    End Sub

    ''' <summary>
    ''' Delegates to ConveyorOutput_Refresh, which asks for confirmation, runs the refresh procedure
    ''' and reloads the screen. Its Boolean result is ignored here.
    ''' </summary>
    Sub ConveyorOutput_ConveyorOutput_RefreshButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.BusinessLogic.ConveyorOutput_Refresh()
      End With
    End Sub

#Region "Form Level Key Preview"
    ''' <summary>
    ''' Form-level shortcuts. Each key branch returns after handling, so one keystroke triggers at
    ''' most one action. The save and cancel shortcuts compare the selected tab against the literal
    ''' names "Main", "ConveyorOutput" and "ConveyorLaneOwnerClient". On the ConveyorLane tab, which
    ''' has no save or cancel buttons, F11, F12, Alt+S and Alt+C therefore do nothing.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try

        With _cfg
          ' Select next control with tab (focus)
          If e.KeyCode = Keys.F7 Then
            ' The focus walk starts from the screen's ActiveControl. The second argument chooses
            ' the direction, so F7 and F8 differ only in that flag.
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            Return
          End If

          ' Select previous control with shift tab (focus)
          If e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            Return
          End If

          ' Select the first possible save button (focus)
          If e.KeyCode = Keys.F12 Then
            ' Only moves focus to the visible tab's save button. The button is not clicked, so no
            ' save runs.
            If _cfg.Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
            If _cfg.Fields.Tabs.SelectedTab = "ConveyorOutput" Then _cfg.Fields.ConveyorOutputSaveButton.Select()
            If _cfg.Fields.Tabs.SelectedTab = "ConveyorLaneOwnerClient" Then _cfg.Fields.ConveyorLaneOwnerClientSaveButton.Select()
            Return
          End If

          ' Click the first possible save button (Alt S)
          If e.Alt And e.KeyCode = Keys.S Then
            ' A save shortcut only acts when the tab's save button is currently Enabled. The
            ' *_RefreshControlPermissions methods hide that button unless there are pending, valid
            ' edits, so Alt+S on an unchanged or invalid screen is a no-op. The handler is called
            ' with Nothing for sender and e, and MainSaveButton_Click forwards these to
            ' Main_PostSave.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
            If _cfg.Fields.ConveyorOutputSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "ConveyorOutput" Then
              _cfg.Fields.ConveyorOutputSaveButton.Select()
              .BusinessLogic.ConveyorOutputSaveButton_Click(Nothing, Nothing)
            End If
            If _cfg.Fields.ConveyorLaneOwnerClientSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "ConveyorLaneOwnerClient" Then
              _cfg.Fields.ConveyorLaneOwnerClientSaveButton.Select()
              .BusinessLogic.ConveyorLaneOwnerClientSaveButton_Click(Nothing, Nothing)
            End If
            Return
          End If

          ' Select the first possible cancel button (focus)
          If e.KeyCode = Keys.F11 Then
            ' Focus-only counterpart of Alt+C. It selects the cancel button of the visible tab
            ' without invoking it.
            If _cfg.Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
            If _cfg.Fields.Tabs.SelectedTab = "ConveyorOutput" Then _cfg.Fields.ConveyorOutputCancelButton.Select()
            If _cfg.Fields.Tabs.SelectedTab = "ConveyorLaneOwnerClient" Then _cfg.Fields.ConveyorLaneOwnerClientCancelButton.Select()
            Return
          End If

          ' Click the first possible cancel button (Alt C)
          If e.Alt And e.KeyCode = Keys.C Then
            ' All three tabs' cancel paths call the same CancelButton_Click. It either closes an
            ' unsaved new screen or reloads everything, whichever tab is showing.
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            If _cfg.Fields.ConveyorOutputCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "ConveyorOutput" Then
              _cfg.Fields.ConveyorOutputCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            If _cfg.Fields.ConveyorLaneOwnerClientCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "ConveyorLaneOwnerClient" Then
              _cfg.Fields.ConveyorLaneOwnerClientCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Return
          End If
        End With

      Catch ex As ScreenDataException
        ' A ScreenDataException also carries parameter text and a user-facing message, so it takes
        ' the richer overload. Any other exception passes only the exception.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' The Finally block also runs after the Return statements in the key branches. Any abort
        ' flag raised by a save or cancel invoked from a shortcut is therefore reported here.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Prepares the lanes grid on demand. The grid is initialised the first time it is needed, and
    ''' its column state is reapplied on every call. Data is reloaded only when the screen is not
    ''' yet initialised, the grid has unsaved edits, or its cached data is no longer valid.
    ''' </summary>
    Sub RefreshGrids_ConveyorLaneTab(sender As Object, e As EventArgs)
      With _cfg.Fields
        'Get State 
        If Not .ConveyorLaneGrid.IsInitialised Then .ConveyorLaneGrid.Initialise()
        ' Runs before the reload check, so the IsTHN column hiding is refreshed even when the
        ' existing grid data is kept.
        _cfg.BusinessLogic.RefreshState_ConveyorLaneGrid()
        If (Not _cfg.IsInitialised OrElse .ConveyorLaneGrid.IsDirty OrElse Not ConveyorLaneGrid_DATA.IsValid()) Then
          _cfg.DataBinder.Refresh_ConveyorLaneGrid()

          ' The grid's dependency permission is set to Enabled only after a reload. A call that
          ' keeps cached data leaves it as it was.
          .ConveyorLaneGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        End If
      End With
    End Sub

    ''' <summary>
    ''' Reloads the output grid from the two filter combos. It does nothing while a tab filter
    ''' refresh is running or while a filter change handler is still inside its Increment/Decrement
    ''' bracket. When the filters are not valid, it empties and hides the grid instead of loading
    ''' it.
    ''' </summary>
    Sub RefreshGrids_ConveyorOutputTab(sender As Object, e As EventArgs)
      With _cfg.Fields
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
        ' This check collapses cascaded filter events into one reload. For example, the mode
        ' filter handler raises the tally to 1, and clearing or selecting the stock cage filter
        ' may run that handler, which raises it to 2, lowers it to 1 and calls this method. The
        ' call exits here because events remain. After the mode handler drops the tally to 0, its
        ' own call performs the single reload.
        If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

        If _cfg.DataBinder.ConveyorOutputTabFilters_IsValid Then

          'Get State 
          If Not .ConveyorOutputGrid.IsInitialised Then .ConveyorOutputGrid.Initialise()

          If (Not _cfg.IsInitialised OrElse .ConveyorOutputGrid.IsDirty OrElse Not ConveyorOutputGrid_DATA.IsValid()) Then
            ' The filter handlers set ConveyorOutputGrid_DATA.CacheItem to Nothing before calling
            ' this method. That should make the IsValid check above fail and force a reload with
            ' the new filter values.
            _cfg.DataBinder.Refresh_ConveyorOutputGrid()

            .ConveyorOutputGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
          End If

        Else
          ' Hidden grids count as valid in ConveyorOutputGrid_IsValid, so invalid filters never
          ' block saving or leaving the grid.
          .ConveyorOutputGrid.Clear()

          .ConveyorOutputGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
        End If

      End With
    End Sub

    ''' <summary>
    ''' Follows the same lazy initialise-then-reload pattern as the lanes tab. It has no filter
    ''' guard and no column state step.
    ''' </summary>
    Sub RefreshGrids_ConveyorLaneOwnerClientTab(sender As Object, e As EventArgs)
      With _cfg.Fields
        'Get State 
        If Not .ConveyorLaneOwnerClientGrid.IsInitialised Then .ConveyorLaneOwnerClientGrid.Initialise()


        If (Not _cfg.IsInitialised OrElse .ConveyorLaneOwnerClientGrid.IsDirty OrElse Not ConveyorLaneOwnerClientGrid_DATA.IsValid()) Then
          _cfg.DataBinder.Refresh_ConveyorLaneOwnerClientGrid()

          .ConveyorLaneOwnerClientGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
      End With
    End Sub

    ''' <summary>
    ''' Recomputes state directly through GetState and leaves _currentState untouched. It then
    ''' resets the grid's state permissions and those of four lane flag columns, hides those columns
    ''' for a THN mode, and applies the result to the columns. Failures go through the same
    ''' abort-and-close path as the event handlers.
    ''' </summary>
    Public Sub RefreshState_ConveyorLaneGrid()
      Try
        With _cfg.Fields
          ' This uses a freshly computed state, so the columns follow the current IsTHN value even
          ' when RefreshState has not yet run for the latest change.
          Dim s As State = Me.GetState

          'Grid level state permissions
          With .ConveyorLaneGrid
            .ControlPermissions.ResetState()
          End With

          'Check if the grid column(s) exist in the current grid. If they exist, reset their state
          Fields.ConveyorLaneGrid_Columns.IsForeignAssetOrUnknown.ControlPermissions.ResetState()
          Fields.ConveyorLaneGrid_Columns.IsQuarantineOrStorage.ControlPermissions.ResetState()
          Fields.ConveyorLaneGrid_Columns.IsDisposal.ControlPermissions.ResetState()
          Fields.ConveyorLaneGrid_Columns.IsTriageRefubishment.ControlPermissions.ResetState()

          ' Each column is reset earlier in this method, so hiding is decided by the current IsTHN
          ' value alone. With IsTHN False none of these lines runs, and the columns keep their
          ' reset state.
          If s.IsTHN Then Fields.ConveyorLaneGrid_Columns.IsForeignAssetOrUnknown.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If s.IsTHN Then Fields.ConveyorLaneGrid_Columns.IsQuarantineOrStorage.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If s.IsTHN Then Fields.ConveyorLaneGrid_Columns.IsDisposal.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If s.IsTHN Then Fields.ConveyorLaneGrid_Columns.IsTriageRefubishment.ControlPermissions.StatePermissionType = PermissionType.Hidden

          'Apply the new state to the individual grid column(s)
          Fields.ConveyorLaneGrid_Columns.IsForeignAssetOrUnknown.ControlPermissions.ApplyPermissionType()
          Fields.ConveyorLaneGrid_Columns.IsQuarantineOrStorage.ControlPermissions.ApplyPermissionType()
          Fields.ConveyorLaneGrid_Columns.IsDisposal.ControlPermissions.ApplyPermissionType()
          Fields.ConveyorLaneGrid_Columns.IsTriageRefubishment.ControlPermissions.ApplyPermissionType()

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
    ''' Recomputes the changed row's validity marker before refreshing permissions.
    ''' ConveyorOutputGrid_IsValid scans that COLUMN_ISVALID column across all rows to decide
    ''' whether the save button may be shown.
    ''' </summary>
    Sub ConveyorOutputGrid_GridChanged(sender As Object, row As GridRow)
      If row IsNot Nothing Then
        ' ConveyorOutputGrid_RowIsValid only checks that the row exists, so any non-null row is
        ' stored as valid here.
        row.Value(Fields.ConveyorOutputGrid_Columns.COLUMN_ISVALID) = ConveyorOutputGrid_RowIsValid(row)
      End If

      ' Passes the grid name and the Change interaction. The permission method then decides, from
      ' the dirty flags, whether to lock the rest of the main form and show the save button.
      ConveyorOutput_RefreshControlPermissions(UserInteractionType.Change, _cfg.Fields.ConveyorOutputGrid.Name)
    End Sub

    ''' <summary>
    ''' Recomputes the changed row's validity marker, then refreshes permissions. Here validity
    ''' requires both an owner client and a conveyor lane, unless the row is flagged for deletion.
    ''' </summary>
    Sub ConveyorLaneOwnerClientGrid_GridChanged(sender As Object, row As GridRow)
      If row IsNot Nothing Then
        ' When row is Nothing, for example after the delete handler removes the current row, no
        ' marker is written. Permissions are still refreshed below.
        row.Value(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISVALID) = ConveyorLaneOwnerClientGrid_RowIsValid(row)
      End If

      ConveyorLaneOwnerClient_RefreshControlPermissions(UserInteractionType.Change, _cfg.Fields.ConveyorLaneOwnerClientGrid.Name)
    End Sub

    ''' <summary>
    ''' Supplies the owner client dropdown only for rows that have no ConveyorLaneOwnerClientID yet,
    ''' meaning rows not yet saved. The list is fetched from the owner-list cache each time such a
    ''' cell editor opens. Saved rows keep whatever combo data the editor already had.
    ''' </summary>
    Sub ConveyorLaneOwnerClientGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.Fields
        If column.ColumnName = Fields.ConveyorLaneOwnerClientGrid_Columns.OwnerClientID.ColumnName AndAlso
          row.Value(Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneOwnerClientID) Is Nothing Then

          Dim clientKeyValueResult As CacheItem = APSV.DataLayer.Client_OwnerList.Get(True, True)
          ' This method has no Try block. A failed fetch throws out of the event to whichever code
          ' raised CellEditorInitialised.
          If Not clientKeyValueResult.Success Then Throw New ScreenDataException(clientKeyValueResult)

          .ConveyorLaneOwnerClientGrid.RebindCombo(clientKeyValueResult.Data)
        End If
      End With
    End Sub

#Region "Grid Button Handlers"
    ''' <summary>
    ''' Handles only the edit button and ignores any other button name. Rows without a
    ''' ConveyorLaneID are skipped before the editor opens.
    ''' </summary>
    Sub ConveyorLaneGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "CONVEYORLANEGRID_EDITCONVEYORLANEBUTTON"
            'Invoke your actions here.
            If row.Value(Fields.ConveyorLaneGrid_Columns.ConveyorLaneID) Is Nothing Then Exit Sub
            ' Opens the lane editor as a dialog for the row's lane ID and waits for its result.
            ' The screen is reloaded when the dialog was not cancelled, or when a cancelled dialog
            ' still reports row-version validation.
            Dim result As ScreenResult = APP.MainForm.OpenDialog(GetType(Screens.ConveyorLane.Editor.Configuration),
                                               New Screens.ConveyorLane.Editor.SpawnParameters With {
                                                       .ConveyorLaneID = row.Value(Fields.ConveyorLaneGrid_Columns.ConveyorLaneID)
                                                       })
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Deletes through the grid's current row, not the row argument. An unsaved added row is
    ''' removed outright, while a saved row has its COLUMN_ISDELETED flag toggled, so a second click
    ''' restores it. For example, a saved row goes False to True on the first click and back to
    ''' False on the second. The actual delete happens when DataBinder saves the grid.
    ''' </summary>
    Sub ConveyorLaneOwnerClientGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "CONVEYORLANEOWNERCLIENTGRID_DELETEBUTTON"
            'Invoke your actions here.
            If Not .ConveyorLaneOwnerClientGrid.CurrentRow(False).IsAdded AndAlso (.ConveyorLaneOwnerClientGrid.CurrentRow(False).Value(Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneOwnerClientID) Is Nothing) Then
              ' Reached for a row that is neither newly added nor carries a database ID. There is
              ' nothing to remove from the database for it, so the click is rejected.
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
              Exit Sub
            End If

            ' has been saved to DB (will have an ID), so never delete the grid row, just flag it as delete 
            ' so it will actually be deleted from DB on save
            If (.ConveyorLaneOwnerClientGrid.CurrentRow(False).Value(Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneOwnerClientID) Is Nothing) OrElse
                (.ConveyorLaneOwnerClientGrid.CurrentRow(False).Value(Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneOwnerClientID) Is DBNull.Value) Then

              ' A row with no ID, whether Nothing or DBNull, exists only in the grid. Dropping it
              ' is enough.
              .ConveyorLaneOwnerClientGrid.DeleteCurrentRow()

            Else
              ' The flag is flipped rather than set, so the same button both deletes and
              ' undeletes. ConveyorLaneOwnerClientGrid_RowIsValid treats flagged rows as valid
              ' whatever their other columns hold.
              .ConveyorLaneOwnerClientGrid.CurrentRow(False).Value(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISDELETED) = Not .ConveyorLaneOwnerClientGrid.CurrentRow(False).Value(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISDELETED)

            End If

            ' Reset dirty flag (deleting row counts as a change(dirty) action)
            .ConveyorLaneOwnerClientGrid.RepaintCurrentRow()
            ' A delete or undelete counts as an edit. Forcing IsDirty makes the permission refresh
            ' below lock the form and offer the save button.
            .ConveyorLaneOwnerClientGrid.IsDirty = True
            ' After DeleteCurrentRow the current row may be a different row or Nothing.
            ' GridChanged recomputes validity only for a non-null row, but always refreshes
            ' permissions.
            ConveyorLaneOwnerClientGrid_GridChanged(.ConveyorLaneOwnerClientGrid, .ConveyorLaneOwnerClientGrid.CurrentRow(False))

        End Select
      End With
    End Sub

#End Region

#Region "Control - Converted from IFM and Amended"

#Region "Row Click Handlers"
    ''' <summary>
    ''' Acts only on clicks in the error-button column of rows whose error flag is set. The stored
    ''' error text is shown, and a fallback message appears when that text is empty.
    ''' </summary>
    Friend Sub ConveyorOutputGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.Fields
        ' Check if the user clicked the errorbutton column, the row has an error flag and an error message
        If column.Equals(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORFLAG) Then
          ' Check if the errormessage has initialised correctly
          If row.Value(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            ' Show error message label
            MessageBoxHelper.ShowOK(row.Value(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORTEXT))
          Else
            ' Error message not initialised
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Same error-button behaviour as the output grid. The text and flag come from the owner client
    ''' grid's error columns.
    ''' </summary>
    Friend Sub ConveyorLaneOwnerClientGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.Fields
        ' Check if the user clicked the errorbutton column, the row has an error flag and an error message
        If column.Equals(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORFLAG) Then
          ' Check if the errormessage has initialised correctly
          If row.Value(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            ' Show error message label
            MessageBoxHelper.ShowOK(row.Value(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORTEXT))
          Else
            ' Error message not initialised
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If

        End If
      End With
    End Sub


#Region "Row Double Click"

    ''' <summary>
    ''' Double-click behaves like the edit button. AndAlso binds tighter than OrElse, so the test is
    ''' Enabled OrElse (ReadOnly AndAlso not a data action AndAlso not modal). For example, a
    ''' ReadOnly button that is a data action does not open the editor, while an Enabled button
    ''' always does.
    ''' </summary>
    Friend Sub ConveyorLaneGrid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        If Fields.ConveyorLaneGrid_Columns.EditConveyorLaneButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse Fields.ConveyorLaneGrid_Columns.EditConveyorLaneButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.ConveyorLaneGrid_Columns.EditConveyorLaneButton.IsDataAction AndAlso Not Fields.ConveyorLaneGrid_Columns.EditConveyorLaneButton.ControlPermissions.IsModal Then
          ConveyorLaneGrid_ButtonClick(sender, "CONVEYORLANEGRID_EDITCONVEYORLANEBUTTON", row)
        End If
      End With
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Cascades the mode filter into the stock cage filter and then reloads the output grid once.
    ''' The tally bracket suppresses grid reloads from the stock cage handler while the cascade
    ''' runs.
    ''' </summary>
    Sub ConveyorOutput_ConveyorModeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          ' Clears the old stock cage choice before anything else. A cage chosen under the
          ' previous mode never survives into the new mode's list.
          .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = Nothing

          ' With no mode selected, the cage filter is emptied and made read-only. The filter
          ' validity check in RefreshGrids_ConveyorOutputTab then decides whether the grid is
          ' hidden.
          If .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue.HasValue Then

            'Get filtered data for this combobox.
            TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM = APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.Get(.ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue)
            ' A failed cache fetch becomes a ScreenDataException, which the Catch below turns into
            ' an abort-and-close with the fetch's user message.
            If Not TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM)

            ' Event suppression wraps only the repopulation. The SelectFirstItem call below runs
            ' after suppression is lifted, so it can still raise the stock cage handler.
            WFSV.IsSuppressEvents = True
            .ConveyorOutput_StockCageStockLocationIDFilterComboBox.Initialize(TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM.Data,
                                                                          Silos.ConveyorOutput_StockCageStockLocationName.Fields.STOCKCAGESTOCKLOCATIONID,
                                                                          Silos.ConveyorOutput_StockCageStockLocationName.Fields.FULLSTOCKCAGESTOCKLOCATIONNAME)
            WFSV.IsSuppressEvents = False

            ' Picks the first cage for the new mode so the grid has a complete filter pair without
            ' another user action. The handler this may raise sees a non-zero tally and skips its
            ' grid refresh.
            .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectFirstItem()
            .ConveyorOutput_StockCageStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
          Else
            .ConveyorOutput_StockCageStockLocationIDFilterComboBox.Clear()
            .ConveyorOutput_StockCageStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If

          'Reset grid so no stale results displayed
          ConveyorOutputGrid_DATA.CacheItem = Nothing

          ' This Decrement must come before the refresh call below. Otherwise HasEvents would
          ' still be true and RefreshGrids_ConveyorOutputTab would exit without reloading.
          _cfg.TabFilterEventTally.Decrement()

          'Refresh the output grid
          _cfg.BusinessLogic.RefreshGrids_ConveyorOutputTab(sender, e)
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
    ''' Drops the cached grid data and reloads the grid for the new cage. When raised from inside
    ''' the mode filter handler, the tally is still above zero, so the reload is left to that
    ''' handler.
    ''' </summary>
    Sub ConveyorOutput_StockCageStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()

          'Reset grid so no stale results displayed
          ConveyorOutputGrid_DATA.CacheItem = Nothing

          ' Bringing the tally back to its previous value lets a direct user change to this filter
          ' reload the grid. A nested call still finds events pending and leaves the reload to its
          ' caller.
          _cfg.TabFilterEventTally.Decrement()

          'Refresh the output grid
          _cfg.BusinessLogic.RefreshGrids_ConveyorOutputTab(sender, e)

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
    ''' Rebuilds the main tab after a conveyor mode change. Three dependent location combos are
    ''' cleared and refilled for the mode, and five mode flags are read from the mode's row. Each
    ''' flag's handler is then called to update labels, clear inputs and rerun RefreshState, and
    ''' finally the record is marked dirty. With no mode selected, every flag becomes False and
    ''' every dependent combo is read-only.
    ''' </summary>
    Sub ConveyorModeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          ' All three dependent combos are loaded from the same stock location lookup for the
          ' selected mode. The two stocktake-based combos use STOCKTAKESTOCKLOCATIONID as their
          ' value, while the dispatch pick combo uses STOCKCAGESTOCKLOCATIONID.
          .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue = Nothing
          If .ConveyorModeIDComboBox.SelectedValue.HasValue Then
            .DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            'Get filtered data for this combobox.
            SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.Get(.ConveyorModeIDComboBox.SelectedValue)
            If Not SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM)

            ' Suppresses events during repopulation so that loading the new list does not run this
            ' screen's change handlers partway through the rebuild.
            WFSV.IsSuppressEvents = True
            .DispatchPalletReSortStocktakeStockLocationIDComboBox.Initialize(SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM.Data,
                                                                             Silos.ConveyorOutput_StockCageStockLocationName.Fields.STOCKTAKESTOCKLOCATIONID,
                                                                             Silos.ConveyorOutput_StockCageStockLocationName.Fields.FULLSTOCKCAGESTOCKLOCATIONNAME)
            WFSV.IsSuppressEvents = False

          Else
            .DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If

          ' This combo's selected cage drives the dispatch order list, so clearing it here also
          ' invalidates any previously chosen order.
          .DispatchPickStockCageStockLocationIDComboBox.SelectedValue = Nothing
          If .ConveyorModeIDComboBox.SelectedValue.HasValue Then
            .DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            'Get filtered data for this combobox.
            SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.Get(.ConveyorModeIDComboBox.SelectedValue)
            If Not SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM)

            WFSV.IsSuppressEvents = True
            .DispatchPickStockCageStockLocationIDComboBox.Initialize(SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM.Data,
                                                                     Silos.ConveyorOutput_StockCageStockLocationName.Fields.STOCKCAGESTOCKLOCATIONID,
                                                                     Silos.ConveyorOutput_StockCageStockLocationName.Fields.FULLSTOCKCAGESTOCKLOCATIONNAME)
            WFSV.IsSuppressEvents = False

          Else
            .DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If

          .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue = Nothing
          If .ConveyorModeIDComboBox.SelectedValue.HasValue Then
            .StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            'Get filtered data for this combobox.
            SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.Get(.ConveyorModeIDComboBox.SelectedValue)
            If Not SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM)

            WFSV.IsSuppressEvents = True
            .StocktakeReSortStocktakeStockLocationIDComboBox.Initialize(SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM.Data,
                                                                        Silos.ConveyorOutput_StockCageStockLocationName.Fields.STOCKTAKESTOCKLOCATIONID,
                                                                        Silos.ConveyorOutput_StockCageStockLocationName.Fields.FULLSTOCKCAGESTOCKLOCATIONNAME)
            WFSV.IsSuppressEvents = False
          Else
            .StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If

          If .ConveyorModeIDComboBox.SelectedValue.HasValue Then
            ' Each flag is read with a separate lookup of the mode row, and the same pattern
            ' repeats for all five flags. An unselected mode yields False rather than leaving the
            ' old value.
            .IsCheckIn = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.ConveyorMode.Fields.ISCHECKIN)
          Else
            .IsCheckIn = False
          End If
          ' The flag handler is called directly right after the field is set. Its caption,
          ' clearing and RefreshState steps therefore see the new value before the next flag is
          ' processed.
          IsCheckIn_TextChanged(sender, e)

          If .ConveyorModeIDComboBox.SelectedValue.HasValue Then
            .IsDispatchPalletReSort = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.ConveyorMode.Fields.ISDISPATCHPALLETRESORT)
          Else
            .IsDispatchPalletReSort = False
          End If
          ' Combos are repopulated above before the flags are applied, so a mode whose flag is
          ' False ends with that combo cleared. For example, a mode with ISDISPATCHPICK False gets
          ' dispatch pick combos filled and enabled here, then IsDispatchPick_TextChanged clears
          ' them and RefreshState sets them read-only.
          IsDispatchPalletReSort_TextChanged(sender, e)

          If .ConveyorModeIDComboBox.SelectedValue.HasValue Then
            .IsDispatchPick = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.ConveyorMode.Fields.ISDISPATCHPICK)
          Else
            .IsDispatchPick = False
          End If
          IsDispatchPick_TextChanged(sender, e)

          If .ConveyorModeIDComboBox.SelectedValue.HasValue Then
            .IsPostCheckInReSort = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.ConveyorMode.Fields.ISPOSTCHECKINRESORT)
          Else
            .IsPostCheckInReSort = False
          End If
          IsPostCheckInReSort_TextChanged(sender, e)

          If .ConveyorModeIDComboBox.SelectedValue.HasValue Then
            .IsStocktakeResort = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.ConveyorMode.Fields.ISSTOCKTAKERESORT)
          Else
            .IsStocktakeResort = False
          End If
          IsStocktakeResort_TextChanged(sender, e)

          ' Marks the record dirty only after every flag and dependent combo is settled. The
          ' permission refresh then validates the final combination with Main_IsValid.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)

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
    ''' Any edit to the delivery pallet text marks the record dirty and rechecks validity.
    ''' Main_IsValid requires this text whenever IsCheckIn is True.
    ''' </summary>
    Sub DeliveryPalletStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)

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
    ''' Derives the post check-in stocktake ID and stock location name from the chosen stocktake
    ''' stock location. The ID handler is then called to show the matching stocktake reference.
    ''' Clearing the combo clears both fields.
    ''' </summary>
    Sub PostCheckInStocktakeStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          If .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue.HasValue Then
            ' The ID and the location name come from two separate lookups of the same stocktake
            ' stock location.
            .PostCheckInReSortStocktakeID = APSV.DataLayer.StocktakeStockLocation.Get(.PostCheckInStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.StocktakeStockLocation.Fields.STOCKTAKEID)
          Else
            .PostCheckInReSortStocktakeID = Nothing
          End If
          ' Called directly so the reference text box follows the new ID at once.
          PostCheckInReSortStocktakeID_TextChanged(sender, e)

          If .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue.HasValue Then
            .PostCheckInStockCageStockLocationName = APSV.DataLayer.StocktakeStockLocation.Get(.PostCheckInStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of String)(Silos.StocktakeStockLocation.Fields.STOCKLOCATIONNAME)
          Else
            .PostCheckInStockCageStockLocationName = Nothing
          End If

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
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
    ''' A trailing " *" on the caption marks the delivery pallet as required, matching the check in
    ''' Main_IsValid. When check-in is off, the text is cleared so no stale pallet name is saved,
    ''' and RefreshState then makes the text box read-only.
    ''' </summary>
    Sub IsCheckIn_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .IsCheckIn = True Then .DeliveryPalletStockLocationNameTextBox_Label.Caption = "Check In Delivery Pallet: *" Else .DeliveryPalletStockLocationNameTextBox_Label.Caption = "Check In Delivery Pallet: "

          If .IsCheckIn <> True Then .DeliveryPalletStockLocationNameTextBox.Value = Nothing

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
    ''' Updates the caption and clears the re-sort pallet choice when the flag is off. Unlike the
    ''' other four flag handlers, it does not call RefreshState. Read-only state for its combo is
    ''' applied by the next RefreshState, which in the mode change handler is the one run by
    ''' IsDispatchPick_TextChanged.
    ''' </summary>
    Sub IsDispatchPalletReSort_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .IsDispatchPalletReSort = True Then .DispatchPalletReSortStocktakeStockLocationIDComboBox_Label.Caption = "Re-Sort Dispatch Pallet: *" Else .DispatchPalletReSortStocktakeStockLocationIDComboBox_Label.Caption = "Re-Sort Dispatch Pallet: "

          If .IsDispatchPalletReSort <> True Then .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue = Nothing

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
    ''' Dispatch pick has two required inputs, the stock cage and the dispatch order. Both captions
    ''' and both clears follow the one flag, mirroring the two DispatchPick checks in Main_IsValid.
    ''' </summary>
    Sub IsDispatchPick_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .IsDispatchPick = True Then .DispatchPickStockCageStockLocationIDComboBox_Label.Caption = "Dispatch Pick Stock Cage: *" Else .DispatchPickStockCageStockLocationIDComboBox_Label.Caption = "Dispatch Pick Stock Cage: "
          If .IsDispatchPick = True Then .DispatchPickDispatchOrderIDComboBox_Label.Caption = "Dispatch Order: *" Else .DispatchPickDispatchOrderIDComboBox_Label.Caption = "Dispatch Order: "

          If .IsDispatchPick <> True Then .DispatchPickDispatchOrderIDComboBox.SelectedValue = Nothing
          ' Clearing the cage may raise its change handler, which also clears the order combo and
          ' reloads the order list.
          If .IsDispatchPick <> True Then .DispatchPickStockCageStockLocationIDComboBox.SelectedValue = Nothing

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
    ''' Marks the post check-in cage as required when the flag is set and clears it when not. It
    ''' then reruns RefreshState so the combo and its edit button become read-only or hidden.
    ''' </summary>
    Sub IsPostCheckInReSort_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .IsPostCheckInReSort = True Then .PostCheckInStocktakeStockLocationIDComboBox_Label.Caption = "Post Check In Stock Cage: *" Else .PostCheckInStocktakeStockLocationIDComboBox_Label.Caption = "Post Check In Stock Cage: "

          If .IsPostCheckInReSort <> True Then .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue = Nothing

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
    ''' Clears both the chosen cage and the derived stocktake ID when the flag is off. The stocktake
    ''' re-sort button therefore cannot open a screen for a stocktake left over from a previous
    ''' mode.
    ''' </summary>
    Sub IsStocktakeResort_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .IsStocktakeResort = True Then .StocktakeReSortStocktakeStockLocationIDComboBox_Label.Caption = "Stocktake Re-Sort Stock Cage: *" Else .StocktakeReSortStocktakeStockLocationIDComboBox_Label.Caption = "Stocktake Re-Sort Stock Cage: "

          If .IsStocktakeResort <> True Then .StocktakeReSortStocktakeID = Nothing
          If .IsStocktakeResort <> True Then .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue = Nothing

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
    ''' Shows the stocktake reference for the derived post check-in stocktake ID, or blanks it when
    ''' there is no ID. The reference is looked up fresh from the stocktake row on each call.
    ''' </summary>
    Sub PostCheckInReSortStocktakeID_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .PostCheckInReSortStocktakeID.HasValue Then
            .PostCheckInReSortStocktakeRefTextBox.Value = APSV.DataLayer.StockTake.Get(.PostCheckInReSortStocktakeID).GetSingleValue(Of String)(Silos.StockTake.Fields.STOCKTAKEREF)

          Else
            .PostCheckInReSortStocktakeRefTextBox.Value = Nothing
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


    ''' <summary>
    ''' Derives the pallet stock location name and the stocktake ID from the chosen stocktake stock
    ''' location. The reference box is then refreshed through
    ''' DispatchPalletReSortStocktakeID_TextChanged, and the record is marked dirty.
    ''' </summary>
    Sub DispatchPalletReSortStocktakeStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          If .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue.HasValue Then
            .DispatchPalletReSortDispatchPalletName = APSV.DataLayer.StocktakeStockLocation.Get(.DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of String)(Silos.StocktakeStockLocation.Fields.STOCKLOCATIONNAME)
          Else
            .DispatchPalletReSortDispatchPalletName = Nothing
          End If

          If .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue.HasValue Then
            .DispatchPalletReSortStocktakeID = APSV.DataLayer.StocktakeStockLocation.Get(.DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.StocktakeStockLocation.Fields.STOCKTAKEID)
          Else
            .DispatchPalletReSortStocktakeID = Nothing
          End If
          ' Must run after the ID is assigned above, because the handler reads
          ' DispatchPalletReSortStocktakeID to look up the reference.
          DispatchPalletReSortStocktakeID_TextChanged(sender, e)

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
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
    ''' Reloads the dispatch order list for the chosen stock cage and clears any old order first.
    ''' The record is then marked dirty, and the screen's custom method gets a final chance to
    ''' react. An empty cage leaves the order combo read-only.
    ''' </summary>
    Sub DispatchPickStockCageStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          .DispatchPickDispatchOrderIDComboBox.SelectedValue = Nothing
          If .DispatchPickStockCageStockLocationIDComboBox.SelectedValue.HasValue Then
            .DispatchPickDispatchOrderIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            'Get filtered data for this combobox.
            SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.Get(.DispatchPickStockCageStockLocationIDComboBox.SelectedValue)
            If Not SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM)

            WFSV.IsSuppressEvents = True
            ' Orders are keyed by DISPATCHORDERID and shown by DISPATCHORDERNO. The main tab's
            ' dispatch order button passes this combo's selected value on to the processing
            ' screen.
            .DispatchPickDispatchOrderIDComboBox.Initialize(SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM.Data,
                                                            Silos.ConveyorOutput_ByStockCageStockLocationID.Fields.DISPATCHORDERID,
                                                            Silos.ConveyorOutput_ByStockCageStockLocationID.Fields.DISPATCHORDERNO)
            WFSV.IsSuppressEvents = False
          Else
            .DispatchPickDispatchOrderIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If


          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)

          ' The custom hook runs after the permission refresh. It can abort the screen by
          ' returning a ScreenDataException result, which is rethrown into the Catch below, or it
          ' can show a message.
          _cfg.CustomMethodResult = _cfg.CustomMethods.DispatchPickStockCageStockLocationIDComboBox_SelectedValueChanged(sender, e)
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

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
    ''' Derives the stocktake ID from the chosen stocktake stock location and refreshes its
    ''' reference box. It marks the record dirty, then runs the screen's custom hook, whose
    ''' ScreenDataException result aborts the screen.
    ''' </summary>
    Sub StocktakeReSortStocktakeStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          If .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue.HasValue Then
            .StocktakeReSortStocktakeID = APSV.DataLayer.StocktakeStockLocation.Get(.StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.StocktakeStockLocation.Fields.STOCKTAKEID)
          Else
            .StocktakeReSortStocktakeID = Nothing
          End If
          StocktakeReSortStocktakeID_TextChanged(sender, e)

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)

          _cfg.CustomMethodResult = _cfg.CustomMethods.StocktakeReSortStocktakeStockLocationIDComboBox_SelectedValueChanged(sender, e)
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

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
    ''' Looks up the stocktake reference for the dispatch pallet re-sort stocktake ID, or blanks the
    ''' box when there is no ID.
    ''' </summary>
    Sub DispatchPalletReSortStocktakeID_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .DispatchPalletReSortStocktakeID.HasValue Then
            .DispatchPalletReSortStocktakeRefTextBox.Value = APSV.DataLayer.StockTake.Get(.DispatchPalletReSortStocktakeID).GetSingleValue(Of String)(Silos.StockTake.Fields.STOCKTAKEREF)

          Else
            .DispatchPalletReSortStocktakeRefTextBox.Value = Nothing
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
    ''' <summary>
    ''' Looks up the stocktake reference for the stocktake re-sort stocktake ID. It is called after
    ''' the ID is set in the combo handler, and the box is blanked when there is no ID.
    ''' </summary>
    Sub StocktakeReSortStocktakeID_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .StocktakeReSortStocktakeID.HasValue Then
            .StocktakeReSortStocktakeRefTextBox.Value = APSV.DataLayer.StockTake.Get(.StocktakeReSortStocktakeID).GetSingleValue(Of String)(Silos.StockTake.Fields.STOCKTAKEREF)

          Else
            .StocktakeReSortStocktakeRefTextBox.Value = Nothing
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

    ''' <summary>
    ''' Choosing an order only needs a dirty flag and a validity recheck. Main_IsValid requires an
    ''' order whenever IsDispatchPick is True.
    ''' </summary>
    Sub DispatchPickDispatchOrderIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)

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

#Region "State() Logic"

    ''' <summary>
    ''' Recomputes and stores the screen state, then follows one pattern for every affected control:
    ''' reset its state permission, set ReadOnly or Hidden where the state demands it, then apply.
    ''' Any new state rule must sit between the reset and apply blocks, or it will be wiped or never
    ''' shown. The method is skipped entirely while a tab filter refresh is in progress.
    ''' </summary>
    Sub RefreshState()
      Try
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

        With _cfg.Fields

          ' Set the new state of the form/configuration
          _currentState = Me.GetState()

          ' APPLY SCREENTAB STATE + PERMISSIONS     
          .MainTab.ControlPermissions.ResetState()
          .ConveyorLaneTab.ControlPermissions.ResetState()
          .ConveyorOutputTab.ControlPermissions.ResetState()
          .ConveyorLaneOwnerClientTab.ControlPermissions.ResetState()

          'Grid level state permissions
          If .Tabs.SelectedTab = .ConveyorLaneTab.Name Then .ConveyorLaneTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .ConveyorOutputTab.Name Then .ConveyorOutputTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .ConveyorOutputTab.Name Then .ConveyorOutputSaveButton.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .ConveyorLaneOwnerClientTab.Name Then .ConveyorLaneOwnerClientTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .ConveyorLaneOwnerClientTab.Name Then .ConveyorLaneOwnerClientSaveButton.ControlPermissions.ResetState()

          ' APPLY CONTROL STATE + PERMISSIONS  
          .DeliveryPalletStockLocationNameTextBox.ControlPermissions.ResetState()
          .PostCheckInStocktakeStockLocationIDComboBox.ControlPermissions.ResetState()
          .DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.ResetState()
          .DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.ResetState()
          .StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.ResetState()
          .DispatchPickDispatchOrderIDComboBox.ControlPermissions.ResetState()

          .Main_ViewMovement_CheckedInButton.ControlPermissions.ResetState()
          .Main_EditStocktakeAssetButton.ControlPermissions.ResetState()
          .Main_EditDispatchOrder_ProcessingButton.ControlPermissions.ResetState()
          .Main_EditStocktakeAsset_PostCheckInButton.ControlPermissions.ResetState()
          .Main_EditStocktakeAsset_DispatchPalletReSortButton.ControlPermissions.ResetState()

          ' Each mode input becomes read-only when its mode flag is off. In the same case, the
          ' flag handlers have already cleared its value.
          If _currentState.IsNotCheckIn Then .DeliveryPalletStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

          If _currentState.IsNotDispatchPalletReSort Then .DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

          If _currentState.IsNotDispatchPick Then .DispatchPickDispatchOrderIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.IsNotDispatchPick Then .DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

          If _currentState.IsNotPostCheckInReSort Then .PostCheckInStocktakeStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly


          If _currentState.IsNotStocktakeResort Then .StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly


          'Handle greyed out tab behaviour when state = add
          If _currentState.Add Then
            .ConveyorLaneTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
            If .Tabs.SelectedTab = .ConveyorLaneTab.Name Then .Tabs.SelectDefaultTab()
          End If
          'Handle greyed out tab behaviour when state = add
          If _currentState.Add Then
            .ConveyorOutputTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
            If .Tabs.SelectedTab = .ConveyorOutputTab.Name Then .Tabs.SelectDefaultTab()
            If .Tabs.SelectedTab = .ConveyorOutputTab.Name Then .ConveyorOutputSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          End If
          If _currentState.Add Then
            .ConveyorLaneOwnerClientTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
            If .Tabs.SelectedTab = .ConveyorLaneOwnerClientTab.Name Then .Tabs.SelectDefaultTab()
            If .Tabs.SelectedTab = .ConveyorLaneOwnerClientTab.Name Then .ConveyorLaneOwnerClientSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          End If
          ' The owner client tab is also hidden whenever the mode is not THN, even for a saved
          ' record.
          If _currentState.IsNotTHN Then
            .ConveyorLaneOwnerClientTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
            If .Tabs.SelectedTab = .ConveyorLaneOwnerClientTab.Name Then .Tabs.SelectDefaultTab()
            If .Tabs.SelectedTab = .ConveyorLaneOwnerClientTab.Name Then .ConveyorLaneOwnerClientSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

          End If

          ' Each edit shortcut button is hidden unless its mode is active. For example, a
          ' check-in-only mode shows only the checked-in movement button.
          If _currentState.IsNotCheckIn Then .Main_ViewMovement_CheckedInButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotStocktakeResort Then .Main_EditStocktakeAssetButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotDispatchPick Then .Main_EditDispatchOrder_ProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotPostCheckInReSort Then .Main_EditStocktakeAsset_PostCheckInButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotDispatchPalletReSort Then .Main_EditStocktakeAsset_DispatchPalletReSortButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

          'APPLY CONTROL PERMISSIONS
          .DeliveryPalletStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
          .PostCheckInStocktakeStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()

          .DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
          .DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
          .StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
          .DispatchPickDispatchOrderIDComboBox.ControlPermissions.ApplyPermissionType()

          .Main_ViewMovement_CheckedInButton.ControlPermissions.ApplyPermissionType()
          .Main_EditStocktakeAssetButton.ControlPermissions.ApplyPermissionType()
          .Main_EditDispatchOrder_ProcessingButton.ControlPermissions.ApplyPermissionType()
          .Main_EditStocktakeAsset_PostCheckInButton.ControlPermissions.ApplyPermissionType()
          .Main_EditStocktakeAsset_DispatchPalletReSortButton.ControlPermissions.ApplyPermissionType()

          'APPLY TAB PERMISSIONS
          .MainTab.ControlPermissions.ApplyPermissionType()
          .ConveyorLaneTab.ControlPermissions.ApplyPermissionType()
          .ConveyorOutputTab.ControlPermissions.ApplyPermissionType()
          .ConveyorLaneOwnerClientTab.ControlPermissions.ApplyPermissionType()

          'APPLY GRID PERMISSIONS
          If .Tabs.SelectedTab = .ConveyorLaneTab.Name Then .ConveyorLaneTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .ConveyorOutputTab.Name Then .ConveyorOutputTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .ConveyorOutputTab.Name Then .ConveyorOutputSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .ConveyorLaneOwnerClientTab.Name Then .ConveyorLaneOwnerClientTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .ConveyorLaneOwnerClientTab.Name Then .ConveyorLaneOwnerClientSaveButton.ControlPermissions.ApplyPermissionType()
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

#Region "Refresh Control Permissions Logic"

    ''' <summary>
    ''' Static isModal belongs to this method alone and persists between calls on the same instance.
    ''' The main form lock, other windows, menus, other tabs and navigation buttons are therefore
    ''' only changed when the dirty flag flips. Save and cancel buttons are recomputed on every
    ''' call. The userInteractionType and gridName arguments do not affect the outcome.
    ''' </summary>
    Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      Static isModal As Boolean

      With _cfg.Fields

        ' Get the current form states and user permissions
        Dim isModalPermissionType As PermissionType
        Dim isModalPermissionTypeSecurityOverride As PermissionType

        ' Despite its name, this value comes only from DataBinder.IsDirty. Validity is tracked
        ' separately and only affects the save button.
        Dim isDirtyOrHasError As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True
        If Not Main_IsValid() Then
          isValid = False
        End If

        ' Set the Form's modal permission type
        If isDirtyOrHasError <> isModal Then

          ' Store the form information
          isModal = isDirtyOrHasError
          ' The Static copy and the main form flag are updated together. The next call compares
          ' against the new value and does not repeat the lock.
          APP.MainForm.IsModal = isDirtyOrHasError

          ' Set the type of permission for non active windows
          If isDirtyOrHasError Then
            ' Set the type of permission for modal controls
            isModalPermissionType = PermissionType.ReadOnly

            'Set the type of permission for modal security overrides
            isModalPermissionTypeSecurityOverride = PermissionType.Hidden
          Else
            ' Set the type of permission for modal controls
            isModalPermissionType = PermissionType.Enabled

            'Set the type of permission for modal security overrides
            isModalPermissionTypeSecurityOverride = PermissionType.Enabled
          End If

          'This will set the permission type for the object Top and Left Menu object - on each screen
          APP.MainForm.SetNonActiveWindows(isModalPermissionType)
          APP.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = isModalPermissionType
          APP.MainForm.TopMenu.ControlPermissions.ModalPermissionType = isModalPermissionType

          'This will set the permission type for the screen tab
          SetScreenTabModalPermissionType("Main", isModalPermissionType)

          ' APPLY MODAL CONTROL PERMISSIONS
          .ViewStocktakeButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride

          .Main_ViewMovement_CheckedInButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride
          .Main_EditStocktakeAssetButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride
          .Main_EditDispatchOrder_ProcessingButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride
          .Main_EditStocktakeAsset_PostCheckInButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride
          .Main_EditStocktakeAsset_DispatchPalletReSortButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride

        End If

        ' APPLY CONTROL PERMISSIONS
        If isDirtyOrHasError AndAlso isValid Then
          ' Save is offered only for pending edits that also pass Main_IsValid. For example, a
          ' dispatch pick mode with a cage but no order keeps the save button hidden.
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        ' Cancel is also shown for a new record with nothing typed yet. There, CancelButton_Click
        ' closes the screen.
        If isDirtyOrHasError OrElse Not .ConfigID.HasValue Then
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same transition logic as Main_RefreshControlPermissions, with its own Static isModal.
    ''' Unsaved grid edits count as dirty here as well, and the grid's validity governs the save
    ''' button. While dirty, both filter combos are locked so the grid cannot be re-queried over
    ''' pending edits. The grid's permissions are reapplied on every call.
    ''' </summary>
    Sub ConveyorOutput_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      Static isModal As Boolean

      With _cfg.Fields
        ' Get the current form states and user permissions
        Dim isModalPermissionType As PermissionType
        Dim isModalPermissionTypeSecurityOverride As PermissionType

        Dim isDirtyOrHasError As Boolean = _cfg.DataBinder.IsDirty
        ' Grid edits mark the grid dirty without DataBinder.IsDirty, so either source is enough to
        ' lock the screen.
        If _cfg.Fields.ConveyorOutputGrid.IsDirty Then isDirtyOrHasError = True
        Dim isValid As Boolean = True
        If Not ConveyorOutputGrid_IsValid() Then
          isValid = False
        End If

        ' Set the Form's modal permission type
        If isDirtyOrHasError <> isModal Then

          ' Store the form information
          isModal = isDirtyOrHasError
          APP.MainForm.IsModal = isDirtyOrHasError

          ' Set the type of permission for non active windows
          If isDirtyOrHasError Then
            ' Set the type of permission for modal controls
            isModalPermissionType = PermissionType.ReadOnly

            'Set the type of permission for modal security overrides
            isModalPermissionTypeSecurityOverride = PermissionType.Hidden
          Else
            ' Set the type of permission for modal controls
            isModalPermissionType = PermissionType.Enabled

            'Set the type of permission for modal security overrides
            isModalPermissionTypeSecurityOverride = PermissionType.Enabled
          End If

          'This will set the permission type for the object Top and Left Menu object - on each screen
          APP.MainForm.SetNonActiveWindows(isModalPermissionType)
          APP.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = isModalPermissionType
          APP.MainForm.TopMenu.ControlPermissions.ModalPermissionType = isModalPermissionType

          'This will set the permission type for the screen tab
          SetScreenTabModalPermissionType("ConveyorOutput", isModalPermissionType)

          ' APPLY MODAL CONTROL PERMISSIONS
          .ConveyorOutput_ConveyorModeIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalPermissionType
          .ConveyorOutput_StockCageStockLocationIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalPermissionType
          .ViewStocktakeButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride

          ' Hidden during pending edits, because ConveyorOutput_Refresh reloads the whole screen
          ' through _cfg.Refresh.
          .ConveyorOutput_ConveyorOutput_RefreshButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride
        End If

        ' APPLY CONTROL PERMISSIONS
        If isDirtyOrHasError AndAlso isValid Then
          .ConveyorOutputSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .ConveyorOutputSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        If isDirtyOrHasError OrElse Not .ConfigID.HasValue Then
          .ConveyorOutputCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .ConveyorOutputCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        .ConveyorOutputGrid.ApplyPermissionType()

      End With
    End Sub
    ''' <summary>
    ''' Same pattern as the output tab, applied to the owner client grid. Save needs every row to
    ''' pass ConveyorLaneOwnerClientGrid_RowIsValid, and the grid's permissions are reapplied on
    ''' every call.
    ''' </summary>
    Sub ConveyorLaneOwnerClient_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      Static isModal As Boolean

      With _cfg.Fields
        ' Get the current form states and user permissions
        Dim isModalPermissionType As PermissionType
        Dim isModalPermissionTypeSecurityOverride As PermissionType

        Dim isDirtyOrHasError As Boolean = _cfg.DataBinder.IsDirty
        If _cfg.Fields.ConveyorLaneOwnerClientGrid.IsDirty Then isDirtyOrHasError = True
        Dim isValid As Boolean = True
        If Not ConveyorLaneOwnerClientGrid_IsValid() Then
          isValid = False
        End If

        ' Set the Form's modal permission type
        If isDirtyOrHasError <> isModal Then

          ' Store the form information
          isModal = isDirtyOrHasError
          APP.MainForm.IsModal = isDirtyOrHasError

          ' Set the type of permission for non active windows
          If isDirtyOrHasError Then
            ' Set the type of permission for modal controls
            isModalPermissionType = PermissionType.ReadOnly

            'Set the type of permission for modal security overrides
            isModalPermissionTypeSecurityOverride = PermissionType.Hidden
          Else
            ' Set the type of permission for modal controls
            isModalPermissionType = PermissionType.Enabled

            'Set the type of permission for modal security overrides
            isModalPermissionTypeSecurityOverride = PermissionType.Enabled
          End If

          'This will set the permission type for the object Top and Left Menu object - on each screen
          APP.MainForm.SetNonActiveWindows(isModalPermissionType)
          APP.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = isModalPermissionType
          APP.MainForm.TopMenu.ControlPermissions.ModalPermissionType = isModalPermissionType

          'This will set the permission type for the screen tab
          SetScreenTabModalPermissionType("ConveyorLaneOwnerClient", isModalPermissionType)

          ' APPLY MODAL CONTROL PERMISSIONS
          .ViewStocktakeButton.ControlPermissions.ModalPermissionType = isModalPermissionTypeSecurityOverride

        End If

        ' APPLY CONTROL PERMISSIONS
        If isDirtyOrHasError AndAlso isValid Then
          .ConveyorLaneOwnerClientSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .ConveyorLaneOwnerClientSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        If isDirtyOrHasError OrElse Not .ConfigID.HasValue Then
          .ConveyorLaneOwnerClientCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .ConveyorLaneOwnerClientCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        .ConveyorLaneOwnerClientGrid.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Sets the modal permission on every tab except the named one, which keeps the tab being
    ''' edited usable. The names are compared as exact literals. For example, "ConveyorOutput"
    ''' updates Main, ConveyorLane and ConveyorLaneOwnerClient, while an unmatched name updates all
    ''' four.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
      With _cfg.Fields
        If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "ConveyorLane" Then .ConveyorLaneTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "ConveyorOutput" Then .ConveyorOutputTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "ConveyorLaneOwnerClient" Then .ConveyorLaneOwnerClientTab.ControlPermissions.ModalPermissionType = permissionType
      End With
    End Sub

#End Region

#Region "IsValid Logic"

    ''' <summary>
    ''' Each active mode requires its companion input, and inactive modes require nothing. Dispatch
    ''' pick is the only mode with two requirements, the stock cage and the order. Validity drives
    ''' only the main save button and never blocks typing.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If .IsCheckIn = True AndAlso .DeliveryPalletStockLocationNameTextBox.Value Is Nothing Then Return False
        If .IsPostCheckInReSort = True AndAlso Not .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue.HasValue Then Return False
        If .IsDispatchPalletReSort = True AndAlso Not .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue.HasValue Then Return False
        If .IsDispatchPick = True AndAlso Not .DispatchPickStockCageStockLocationIDComboBox.SelectedValue.HasValue Then Return False
        If .IsStocktakeResort = True AndAlso Not .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue.HasValue Then Return False
        If .IsDispatchPick = True AndAlso Not .DispatchPickDispatchOrderIDComboBox.SelectedValue.HasValue Then Return False

      End With

      Return True
    End Function
    ''' <summary>
    ''' A hidden grid or one without data always counts as valid. Otherwise the grid fails if any
    ''' row's stored COLUMN_ISVALID is False. When no row fails and the grid is dirty, the current
    ''' row is checked live, so an edit whose marker has not been written yet is still caught.
    ''' </summary>
    Public Function ConveyorOutputGrid_IsValid() As Boolean
      With _cfg.Fields
        With .ConveyorOutputGrid

          'If the grid is hidden/disabled, it does not need to be validated.
          If (.ControlPermissions.CurrentPermissionType = PermissionType.Hidden) OrElse (.Data Is Nothing) Then
            Return True
          End If

          ' Reads the markers written by ConveyorOutputGrid_GridChanged. Rows changed without
          ' raising that event keep their previous marker.
          Dim hasInvalidRow As Boolean = (From row As DataRow In .Data Where Not row.Field(Of Boolean?)(Fields.ConveyorOutputGrid_Columns.COLUMN_ISVALID.ColumnName)).Any

          ' If there aren't any invalid rows with error flag true, check if the current row is valid (all its validationcontrols are valid)

          If Not hasInvalidRow AndAlso
             .IsDirty Then
            Return ConveyorOutputGrid_RowIsValid(.CurrentRow(True))
          Else
            Return Not hasInvalidRow
          End If
        End With
      End With
    End Function

    ''' <summary>
    ''' Only a missing row is invalid, so any edited output row passes.
    ''' </summary>
    Public Function ConveyorOutputGrid_RowIsValid(row As GridRow) As Boolean
      With _cfg.Fields
        If row Is Nothing Then
          Return False
        Else
          Return True
        End If
      End With
    End Function

    ''' <summary>
    ''' Same scan-then-current-row logic as the output grid. Its row test is
    ''' ConveyorLaneOwnerClientGrid_RowIsValid, which requires an owner client and a lane.
    ''' </summary>
    Public Function ConveyorLaneOwnerClientGrid_IsValid() As Boolean
      With _cfg.Fields
        With .ConveyorLaneOwnerClientGrid

          'If the grid is hidden/disabled, it does not need to be validated.
          If (.ControlPermissions.CurrentPermissionType = PermissionType.Hidden) OrElse (.Data Is Nothing) Then
            Return True
          End If

          Dim hasInvalidRow As Boolean = (From row As DataRow In .Data Where Not row.Field(Of Boolean?)(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISVALID.ColumnName)).Any

          ' If there aren't any invalid rows with error flag true, check if the current row is valid (all its validationcontrols are valid)

          If Not hasInvalidRow AndAlso
             .IsDirty Then
            Return ConveyorLaneOwnerClientGrid_RowIsValid(.CurrentRow(True))
          Else
            Return Not hasInvalidRow
          End If
        End With
      End With
    End Function

    ''' <summary>
    ''' Rows flagged for deletion pass regardless of their other columns, so blank rows can be
    ''' deleted and saved. For example, a new row with an owner client but no lane fails, and its
    ''' marker keeps the save button hidden.
    ''' </summary>
    Public Function ConveyorLaneOwnerClientGrid_RowIsValid(row As GridRow) As Boolean
      With _cfg.Fields
        If row Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISDELETED) Then
          Return True
        ElseIf row.ValidationValue(Fields.ConveyorLaneOwnerClientGrid_Columns.OwnerClientID) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneID) Is Nothing Then
          Return False
        Else

          Return True
        End If
      End With
    End Function

#End Region

#Region "Save Logic"

    ''' <summary>
    ''' Checks are short-circuited in order: the button must be Enabled, then
    ''' DataBinder.Main_PreSave must pass, and only then is the confirmation prompt in PreSave
    ''' shown. The post-save hook runs after every save attempt and receives its outcome. An
    ''' exception in that hook is logged and skips the reload, and a failed save also leaves the
    ''' screen without reloading.
    ''' </summary>
    Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim isSaveSuccess As Boolean = True
      Dim isRefreshSuccess As Boolean = True

      With _cfg.Fields
        'Save

        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() AndAlso _cfg.BusinessLogic.PreSave() Then

          ' Save it
          isSaveSuccess = _cfg.DataBinder.Main_Save()

          'Launch Post Save Event
          Try
            ' Called even when Main_Save returned False, so the hook can react to failures as well
            ' as successes.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isSaveSuccess)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            Exit Sub
          End Try

          'Refresh
          If isSaveSuccess And isRefreshSuccess Then _cfg.Refresh()

        End If
      End With
    End Sub

    ''' <summary>
    ''' isSaveSuccess is never changed, so the outcome depends only on ConveyorOutputGrid_Save.
    ''' Success reloads the whole screen. Failure reloads just this grid and shows the built error
    ''' message if rows failed. For example, with ErrorCount 3 the message starts "3 record(s) could
    ''' not be saved".
    ''' </summary>
    Sub ConveyorOutputSaveButton_Click(sender As Object, e As EventArgs)
      Dim isSaveSuccess As Boolean = True
      Dim isRefreshSuccess As Boolean = True

      With _cfg.Fields
        'Save
        If .ConveyorOutputSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          If isSaveSuccess Then
            ' Save it
            If isRefreshSuccess Then isRefreshSuccess = _cfg.DataBinder.ConveyorOutputGrid_Save()

            If .ConveyorOutputGrid.HasError Then
              .ConveyorOutputGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ConveyorOutputGrid.ErrorCount)
            Else
              .ConveyorOutputGrid.SaveErrorMessage = Nothing
            End If
          End If

          'Refresh
          If isSaveSuccess And isRefreshSuccess Then
            _cfg.Refresh()
          ElseIf isSaveSuccess Then
            ' Reloads only this grid after a failed save, so other tabs keep their current
            ' contents.
            _cfg.DataBinder.Refresh_ConveyorOutputGrid()
            If .ConveyorOutputGrid.HasError Then MessageBoxHelper.ShowOK(.ConveyorOutputGrid.SaveErrorMessage)
          End If

        End If
      End With
    End Sub

    ''' <summary>
    ''' Follows the output grid save flow for the owner client grid, including flagged deletions. A
    ''' successful save reloads the whole screen, while a failure reloads this grid and reports the
    ''' count of rows that could not be saved.
    ''' </summary>
    Sub ConveyorLaneOwnerClientSaveButton_Click(sender As Object, e As EventArgs)
      Dim isSaveSuccess As Boolean = True
      Dim isRefreshSuccess As Boolean = True

      With _cfg.Fields
        'Save
        If .ConveyorLaneOwnerClientSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          If isSaveSuccess Then
            ' Save it
            If isRefreshSuccess Then isRefreshSuccess = _cfg.DataBinder.ConveyorLaneOwnerClientGrid_Save()

            If .ConveyorLaneOwnerClientGrid.HasError Then
              .ConveyorLaneOwnerClientGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ConveyorLaneOwnerClientGrid.ErrorCount)
            Else
              .ConveyorLaneOwnerClientGrid.SaveErrorMessage = Nothing
            End If
          End If

          'Refresh
          If isSaveSuccess And isRefreshSuccess Then
            _cfg.Refresh()
          ElseIf isSaveSuccess Then
            _cfg.DataBinder.Refresh_ConveyorLaneOwnerClientGrid()
            If .ConveyorLaneOwnerClientGrid.HasError Then MessageBoxHelper.ShowOK(.ConveyorLaneOwnerClientGrid.SaveErrorMessage)
          End If

        End If
      End With
    End Sub

#End Region

#Region "Cancel Logic"

    ''' <summary>
    ''' For a new record, the dirty flag is cleared before the permission refresh. That refresh then
    ''' sees the transition back to clean and unlocks other windows and menus before the screen
    ''' closes. For a saved record, the grid error counts are reset and the screen is reloaded,
    ''' which discards pending edits on every tab.
    ''' </summary>
    Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        If Not .ConfigID.HasValue Then
          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(UserInteractionType.Undo)
          MainForm.CloseScreen(_cfg)
        Else

          .ConveyorOutputGrid.ResetCounts()
          .ConveyorLaneOwnerClientGrid.ResetCounts()
          _cfg.Refresh()
        End If
      End With
    End Sub

    ''' <summary>
    ''' When focus leaves an invalid grid, a current row that is the grid's new-row placeholder is
    ''' dropped. Half-typed new rows therefore do not keep the grid invalid, while invalid existing
    ''' rows stay for the user to fix.
    ''' </summary>
    Friend Sub ConveyorOutputGrid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If Not ConveyorOutputGrid_IsValid() Then
          If .ConveyorOutputGrid.CurrentRow(False) IsNot Nothing AndAlso .ConveyorOutputGrid.CurrentRow(False).IsNewRow Then
            .ConveyorOutputGrid.DeleteCurrentRow()
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Drops a new placeholder row left incomplete, for example with no owner client or lane, when
    ''' focus leaves the owner client grid. Other invalid rows are kept.
    ''' </summary>
    Friend Sub ConveyorLaneOwnerClientGrid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If Not ConveyorLaneOwnerClientGrid_IsValid() Then
          If .ConveyorLaneOwnerClientGrid.CurrentRow(False) IsNot Nothing AndAlso .ConveyorLaneOwnerClientGrid.CurrentRow(False).IsNewRow Then
            .ConveyorLaneOwnerClientGrid.DeleteCurrentRow()
          End If
        End If
      End With
    End Sub

#End Region

#Region "Tab Logic"

    ''' <summary>
    ''' Saved records show live counts from the screen's cache item, for example a CONVEYORLANECOUNT
    ''' of 4 gives "Conveyor Lanes (4)". New records show plain captions. The ConveyorOutput tab
    ''' caption is never changed here.
    ''' </summary>
    Friend Sub ApplyTabCount()
      With _cfg.Fields
        Dim configID As Integer? = .ConfigID
        If configID.HasValue Then
          .Tabs.SetCaption("ConveyorLane", "Conveyor Lanes (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Config_ConveyorMode.Fields.CONVEYORLANECOUNT) & ")")
          .Tabs.SetCaption("ConveyorLaneOwnerClient", "Owner Lanes (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Config_ConveyorMode.Fields.CONVEYORLANEOWNERCLIENTCOUNT) & ")")
        Else
          .Tabs.SetCaption("ConveyorLane", "Conveyor Lanes")
          .Tabs.SetCaption("ConveyorLaneOwnerClient", "Owner Lanes")
        End If
      End With
    End Sub
#End Region

#Region "Actions Logic"
    ''' <summary>
    ''' Runs the conveyor output refresh procedure only after a Yes answer. The screen is reloaded
    ''' whether or not the procedure succeeded, and the result is returned to the caller. A failed
    ''' result is logged unless it is a validation failure, and its user message is always shown.
    ''' </summary>
    Friend Function ConveyorOutput_Refresh() As Boolean

      With _cfg.Fields

        ' Is user prompted with a form?
        Dim prompt As String = "Are you sure you want to Refresh Stock Cage Lane Parameters? This will take around 30 seconds."
        Dim dr As DialogResult
        If Not String.IsNullOrEmpty(prompt) Then dr = MessageBoxHelper.ShowYesNo(prompt)
        ' If the prompt were empty, dr would keep its default value, which is not No, so the
        ' refresh would run without asking.
        If dr = Windows.Forms.DialogResult.No Then Return False

        Dim isSuccess As Boolean = True
        Dim ProcResultRevert As ProcResult = APSV.DataLayer.ConveyorOutput_Refresh.Execute

        If Not ProcResultRevert.Success Then
          isSuccess = False
          ' Validation failures are only shown to the user, while other failures are also logged
          ' before the message appears.
          If ProcResultRevert.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResultRevert)
          MessageBoxHelper.ShowOK(ProcResultRevert.UserErrorMessage)
        End If

        ' Refresh
        _cfg.Refresh()

        Return isSuccess

      End With
    End Function

    ''' <summary>
    ''' Called by MainSaveButton_Click only after DataBinder.Main_PreSave passes. It returns False
    ''' only when the user answers No, which cancels the save without changing the dirty state.
    ''' </summary>
    Friend Function PreSave() As Boolean
      With _cfg.Fields

        ' Is user prompted with a form?
        Dim prompt As String = "Are you sure you want to change the current Conveyor Settings? Please make sure the Conveyor is clear."
        Dim dr As DialogResult
        If Not String.IsNullOrEmpty(prompt) Then dr = MessageBoxHelper.ShowYesNo(prompt)
        If dr = Windows.Forms.DialogResult.No Then Return False

        Return True


      End With
    End Function

#End Region

  End Class


End Namespace
