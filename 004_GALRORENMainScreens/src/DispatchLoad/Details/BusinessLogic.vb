' Runs a dispatch load detail screen with four tabs: Main, StockLocation_DispatchPallet,
' SalesOrderLine and DispatchLoadOrder. It reacts to edits, filter changes, grid buttons and key
' presses, and calls data-layer procedures to dispatch the load, cancel it, or release a pallet
' from it. Everything passes through the Configuration in _cfg, which provides Fields, DataBinder,
' the BusinessLogic it exposes, and Refresh. Edit handlers mark the DataBinder dirty and recompute
' the save, cancel and modal locks. Filter handlers clear a grid's cache inside a
' TabFilterEventTally increment and decrement, then reload the grid and rebuild every control's
' permission from a State snapshot. Most handlers send exceptions to SetAbortAndClose and escalate
' through ScreenCriticalError once IsAbortAndClose is set.
Imports System.ComponentModel
Imports RalnoRo
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Rights
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reporting.Common
Imports GALROREN.Common.Reports
Imports GALROREN.Common.Structures
Imports Telerik.WinControls.Data

Namespace DispatchLoad.Details
  ''' <summary>
  ''' Keeps only the configuration reference, two last-seen dirty flags and the latest State
  ''' snapshot. All screen data is read from or written to _cfg on each call, so members can run in
  ''' any order once the configuration's fields exist.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Set once by the constructor. Every member reads its fields, data binder and refresh through
    ''' this reference, so it must not be Nothing.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Any tab switch reloads the whole screen through the configuration. The sender and event
    ''' arguments are not used.
    ''' </summary>
    Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
      _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' RefreshState hides this button while the load is new or not all open, so it normally runs
    ''' with a DispatchLoadID that is set.
    ''' </summary>
    Public Sub EDITSTOCKLOCATION_ASSIGNDISPATCHLOADBUTTON_Click(sender As Object, e As EventArgs)

      Dim screenFields As Fields = _cfg.Fields
      ' The spawned screen gets only the load ID. Any change it makes shows here after this
      ' screen's next Refresh.
      WinForms.Base.App.MainForm.OpenScreen(GetType(StockLocation_AssignDispatchLoad.Details.Configuration),
          New StockLocation_AssignDispatchLoad.Details.SpawnParameters With {.DispatchLoadID = _cfg.Fields.DispatchLoadID})

    End Sub

    ''' <summary>
    ''' Confirmation, the three dispatch procedures and the final refresh all happen inside
    ''' ProcessDispatchLoad_Dispatch. RefreshState hides this button for a new load, a load that is
    ''' not all open, or one with no pallets.
    ''' </summary>
    Public Sub DispatchButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      _cfg.BusinessLogic.ProcessDispatchLoad_Dispatch()


    End Sub

    ''' <summary>
    ''' RefreshState hides this button when the load is new, has any pallets, or is not all open.
    ''' Only an existing, all-open, empty load can reach the cancel procedure.
    ''' </summary>
    Public Sub CancelLoadButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      _cfg.BusinessLogic.ProcessDispatchLoad_Cancel()


    End Sub

    ''' <summary>
    ''' RefreshState hides this export when the pallet grid cache is Nothing or empty, so the report
    ''' normally has rows to write.
    ''' </summary>
    Public Sub StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields
        Try
          ' The export title includes the load number. A CacheItemException shows its user
          ' message. Other exceptions are logged, and their message is shown to the user.
          Dim reportHelper As New ReportHelper(New GALROREN.Common.Reports.DispatchLoad_StockLocationDispatchPallet.Excel.Report(String.Format("Dispatch Load - {0} - Pallets", _cfg.Fields.DispatchLoadNoTextTextBox.Value), .DispatchLoadID))

          ' A False result is a failure the helper reports without throwing, so its ErrorMessage
          ' is shown. Nothing is logged in this case.
          If Not reportHelper.OpenAsExcel() Then
            WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
          End If

        Catch ex As GALROREN.Common.Structures.CacheItemException
          MainForm.LogCustomMethodException(ex)
          WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)

        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Follows the same flow as the pallet export but builds the asset report. For load number 1234
    ''' the title becomes "Dispatch Load - 1234 - Assets". RefreshState hides the button when the
    ''' sales order line cache has no data.
    ''' </summary>
    Public Sub SalesOrderLine_ExportDispatchLoad_AssetButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields
        Try
          Dim reportHelper As New ReportHelper(New GALROREN.Common.Reports.DispatchLoad_Asset.Excel.Report(String.Format("Dispatch Load - {0} - Assets", _cfg.Fields.DispatchLoadNoTextTextBox.Value), .DispatchLoadID))

          ' A False result shows the helper's own error text and logs nothing. Thrown exceptions
          ' go to the handlers below, which log first.
          If Not reportHelper.OpenAsExcel() Then
            WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
          End If

        Catch ex As GALROREN.Common.Structures.CacheItemException
          ' A CacheItemException is logged like any other, but the user sees its UserErrorMessage
          ' rather than the raw exception message.
          MainForm.LogCustomMethodException(ex)
          WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)

        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Maps function keys and Alt combinations to focus moves and save or cancel actions on the
    ''' selected tab. Only the Main and DispatchLoadOrder tabs are checked, so on the other two tabs
    ''' F11, F12, Alt+S and Alt+C do nothing. The ElseIf chain runs at most one branch per key
    ''' event.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

      Try

        With _cfg

          If e.KeyCode = Keys.F7 Then

            ' F7 and F8 both start from the screen's active control and differ only in the Boolean
            ' passed to SelectNextControl.
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          ElseIf e.KeyCode = Keys.F8 Then

            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F12 Then

            ' F12 only moves focus to the save button of the selected tab and does not save. Alt+S
            ' below is the key that saves.
            If .Fields.Tabs.SelectedTab = "Main" Then
              CType(_cfg.Fields.MainSaveButton, Control).Select()
            End If
            If .Fields.Tabs.SelectedTab = "DispatchLoadOrder" Then
              CType(_cfg.Fields.DispatchLoadOrderSaveButton, Control).Select()
            End If
          ElseIf e.Alt And e.KeyCode = Keys.S Then

            ' Alt+S saves only when the save button's current permission is Allowed and its tab is
            ' selected. Main_RefreshControlPermissions leaves the button Allowed only while the
            ' screen is dirty and Main_IsValid passes. The button is selected first so focus sits
            ' on it when the click handler runs.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed AndAlso .Fields.Tabs.SelectedTab = "Main" Then
              CType(.Fields.MainSaveButton, Control).Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

            End If
            ' Same rule for the transport cost grid. Its save button is Allowed only while the
            ' binder or grid is dirty and every grid row is valid.
            If .Fields.DispatchLoadOrderSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed AndAlso .Fields.Tabs.SelectedTab = "DispatchLoadOrder" Then
              CType(.Fields.DispatchLoadOrderSaveButton, Control).Select()
              .BusinessLogic.DispatchLoadOrderSaveButton_Click(Nothing, Nothing)

            End If
          ElseIf e.KeyCode = Keys.F11 Then

            ' F11 only moves focus to the tab's cancel button. Alt+C below is the key that
            ' cancels.
            If .Fields.Tabs.SelectedTab = "Main" Then
              CType(_cfg.Fields.MainCancelButton, Control).Select()
            End If
            If .Fields.Tabs.SelectedTab = "DispatchLoadOrder" Then
              CType(_cfg.Fields.DispatchLoadOrderCancelButton, Control).Select()
            End If
          ElseIf e.Alt And e.KeyCode = Keys.C Then

            ' Both tabs end in CancelButton_Click. It closes the screen for a load that has no ID
            ' and refreshes it for a saved one.
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed AndAlso .Fields.Tabs.SelectedTab = "Main" Then
              CType(.Fields.MainCancelButton, Control).Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)

            End If
            If .Fields.DispatchLoadOrderCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed AndAlso .Fields.Tabs.SelectedTab = "DispatchLoadOrder" Then
              CType(.Fields.DispatchLoadOrderCancelButton, Control).Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)

            End If

          End If

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        ' A ScreenDataException passes its parameter text and user message on, so the abort shows
        ' what the data layer reported.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        ' The Finally block escalates whenever an abort has been flagged, including one that an
        ' earlier call set and this one did not clear.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Skips all work while a screen-wide tab filter refresh is running or while a filter handler
    ''' has the event tally raised. One filter change therefore causes one reload, not one per
    ''' cascading event. Invalid filters clear the grid and hide it.
    ''' </summary>
    Public Sub RefreshGrids_StockLocation_DispatchPalletTab(ByVal sender As Object, ByVal e As EventArgs)

      If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then
        If _cfg.DataBinder.StockLocation_DispatchPalletTabFilters_IsValid() Then
          ' The grid is initialised lazily the first time its tab needs it, so screens that never
          ' open this tab skip the setup.
          If Not _cfg.Fields.StockLocation_DispatchPalletGrid.IsInitialised Then
            _cfg.Fields.StockLocation_DispatchPalletGrid.Initialise()
          End If
          ' Runs before any reload, so the clear button follows the current all-open state even
          ' when the grid data is kept.
          _cfg.BusinessLogic.RefreshState_StockLocation_DispatchPalletGrid()
          ' On an initialised screen with a clean grid, only an invalid cache starts a reload. The
          ' filter handlers set the grid's CacheItem to Nothing before calling here for that
          ' reason.
          If Not _cfg.IsInitialised OrElse _
             _cfg.Fields.StockLocation_DispatchPalletGrid.IsDirty OrElse _
             Not StockLocation_DispatchPalletGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_StockLocation_DispatchPalletGrid()
            ' A successful reload lifts any Hidden dependency permission that an earlier invalid
            ' filter set below.
            _cfg.Fields.StockLocation_DispatchPalletGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Allowed
          End If
        Else
          ' Clearing the rows and hiding the grid keeps stale rows from showing under filters that
          ' are no longer valid.
          _cfg.Fields.StockLocation_DispatchPalletGrid.Clear()
          _cfg.Fields.StockLocation_DispatchPalletGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Hidden
        End If
      End If

    End Sub

    ''' <summary>
    ''' Same guard and reload rules as the pallet tab, but with no separate grid-state refresh for
    ''' button permissions.
    ''' </summary>
    Public Sub RefreshGrids_SalesOrderLineTab(ByVal sender As Object, ByVal e As EventArgs)

      If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then
        If _cfg.DataBinder.SalesOrderLineTabFilters_IsValid() Then
          If Not _cfg.Fields.SalesOrderLineGrid.IsInitialised Then
            _cfg.Fields.SalesOrderLineGrid.Initialise()
          End If
          If Not _cfg.IsInitialised OrElse _
             _cfg.Fields.SalesOrderLineGrid.IsDirty OrElse _
             Not SalesOrderLineGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_SalesOrderLineGrid()
            _cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Allowed
          End If
        Else
          _cfg.Fields.SalesOrderLineGrid.Clear()
          _cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Hidden
        End If
      End If

    End Sub

    ''' <summary>
    ''' This tab has no filters, so there is no tally guard. The grid reloads when the screen is not
    ''' initialised, the grid is dirty, or its cached data is not valid.
    ''' </summary>
    Public Sub RefreshGrids_DispatchLoadOrderTab(ByVal sender As Object, ByVal e As EventArgs)

      If Not _cfg.Fields.DispatchLoadOrderGrid.IsInitialised Then
        _cfg.Fields.DispatchLoadOrderGrid.Initialise()
      End If
      If Not _cfg.IsInitialised OrElse _
         _cfg.Fields.DispatchLoadOrderGrid.IsDirty OrElse _
         Not DispatchLoadOrderGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_DispatchLoadOrderGrid()
        _cfg.Fields.DispatchLoadOrderGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Allowed
      End If

    End Sub

    ''' <summary>
    ''' Takes a fresh State rather than _currentState, so it matches the fields as they are now even
    ''' if RefreshState has not run yet. The grid's permission is reset here but only the clear
    ''' button's permission is applied.
    ''' </summary>
    Public Sub RefreshState_StockLocation_DispatchPalletGrid()

      Try

        With _cfg.Fields

          Dim gridState As State = GetState()

          'reset permissions
          .StockLocation_DispatchPalletGrid.ControlPermissions.ResetState()
          ' Column definitions are reached through the Fields type rather than the With instance.
          Fields.StockLocation_DispatchPalletGrid_Columns.ClearButton.ControlPermissions.ResetState()

          ' Releasing a pallet from a load that is not all open is blocked by hiding the row's
          ' clear button.
          If gridState.IsNotAllOpen Then
            Fields.StockLocation_DispatchPalletGrid_Columns.ClearButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          Fields.StockLocation_DispatchPalletGrid_Columns.ClearButton.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Stores the row's computed validity in COLUMN_ISVALID, because DispatchLoadOrderGrid_IsValid
    ''' checks that column across all rows. A Nothing row still refreshes the save and cancel state.
    ''' </summary>
    Public Sub DispatchLoadOrderGrid_GridChanged(ByVal sender As Object, ByVal row As WinForms.Controls.Grids.GridRow)

      If row IsNot Nothing Then
        row.Value(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISVALID) = DispatchLoadOrderGrid_RowIsValid(row)
      End If

      ' Each grid change re-runs the transport cost tab's dirty and modal logic, so the save
      ' button shows as soon as a row is edited into a valid state.
      DispatchLoadOrder_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.DispatchLoadOrderGrid.Name)

    End Sub

    ''' <summary>
    ''' Fills in the load ID on a row that has neither its own ID nor a load ID when a cell editor
    ''' opens, so a new transport cost row belongs to this load. Existing rows are left unchanged.
    ''' The row must not be Nothing.
    ''' </summary>
    Public Sub DispatchLoadOrderGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If row.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID) Is Nothing AndAlso _
           row.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadID) Is Nothing Then
          row.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadID) = .DispatchLoadID

        End If

      End With

    End Sub

    Public Sub StockLocation_DispatchPalletGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        ' Button names are matched as exact upper-case strings, so renaming a grid button means
        ' updating the matching case here.
        Select Case buttonName
          Case "STOCKLOCATION_DISPATCHPALLETGRID_CLEARBUTTON"
            ' Releases the pallet through a data-layer procedure and then refreshes the whole
            ' screen, whether or not the procedure succeeded.
            _cfg.BusinessLogic.UndoStockLocation_DispatchPalletDispatchLoadID(row)

          Case "STOCKLOCATION_DISPATCHPALLETGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"
            If row.Value(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID) IsNot Nothing Then
              WinForms.Base.App.MainForm.OpenScreen(GetType(StockLocation_DispatchPallet.Details.Configuration),
                   New StockLocation_DispatchPallet.Details.SpawnParameters With {.StockLocationID = row.Value(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID)})
            End If

          ' The check uses the pallet's stock location ID, and the dispatch order screen then
          ' opens with the row's DispatchOrderID.
          Case "STOCKLOCATION_DISPATCHPALLETGRID_EDITDISPATCHORDERBUTTON"
            If row.Value(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID) IsNot Nothing Then
              WinForms.Base.App.MainForm.OpenScreen(GetType(DispatchOrder.Details.Configuration),
                   New DispatchOrder.Details.SpawnParameters With {.DispatchOrderID = row.Value(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchOrderID)})
            End If

        End Select

      End With

    End Sub

    Public Sub SalesOrderLineGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        Select Case buttonName

          ' Both asset-grid buttons require a SalesOrderLineID. The asset button passes the row's
          ' AssetID and the order button passes its DispatchOrderID.
          Case "SALESORDERLINEGRID_EDITASSETBUTTON"
            If row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing Then
              WinForms.Base.App.MainForm.OpenScreen(GetType(Asset.Details.Configuration),
                 New Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.SalesOrderLineGrid_Columns.AssetID)})
            End If

          Case "SALESORDERLINEGRID_EDITDISPATCHORDERBUTTON"
            If row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing Then
              WinForms.Base.App.MainForm.OpenScreen(GetType(DispatchOrder.Details.Configuration),
                 New DispatchOrder.Details.SpawnParameters With {.DispatchOrderID = row.Value(Fields.SalesOrderLineGrid_Columns.DispatchOrderID)})
            End If

        End Select

      End With

    End Sub

    Public Sub DispatchLoadOrderGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        Select Case buttonName
          Case "DISPATCHLOADORDERGRID_EDITDISPATCHORDERBUTTON"
            If row.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID) IsNot Nothing Then
              WinForms.Base.App.MainForm.OpenScreen(GetType(DispatchOrder.Details.Configuration),
                   New DispatchOrder.Details.SpawnParameters With {.DispatchOrderID = row.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchOrderID)})
            End If

          ' Deletes a never-saved row outright and toggles a delete flag on a saved one, so a
          ' second click on a saved row restores it. In both cases the grid is marked dirty and
          ' validity is recomputed.
          Case "DISPATCHLOADORDERGRID_DELETEBUTTON"
            ' A row that was not added on this screen but still has no ID cannot be handled either
            ' way, so the user is told and nothing changes.
            If Not .DispatchLoadOrderGrid.CurrentRow.IsAdded AndAlso .DispatchLoadOrderGrid.CurrentRow.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID) Is Nothing Then
              WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
              Exit Sub
            End If
            ' A missing ID, whether Nothing or DBNull, means the row only exists in the grid, so
            ' removing it is enough.
            If .DispatchLoadOrderGrid.CurrentRow.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID) Is Nothing OrElse _
                  .DispatchLoadOrderGrid.CurrentRow.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID) Is DBNull.Value Then
              .DispatchLoadOrderGrid.DeleteCurrentRow()
            Else
              ' Saved rows stay visible with COLUMN_ISDELETED toggled.
              ' DispatchLoadOrderGrid_RowIsValid treats flagged rows as valid, so a row pending
              ' deletion never blocks the save.
              .DispatchLoadOrderGrid.CurrentRow.Value(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISDELETED) = Not .DispatchLoadOrderGrid.CurrentRow.Value(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISDELETED)
            End If
            ' Repainting shows the toggled delete flag at once. Setting IsDirty brings up the save
            ' and cancel buttons through the GridChanged call below.
            .DispatchLoadOrderGrid.RepaintCurrentRow()
            .DispatchLoadOrderGrid.IsDirty = True

            DispatchLoadOrderGrid_GridChanged(.DispatchLoadOrderGrid, .DispatchLoadOrderGrid.CurrentRow)

        End Select

      End With

    End Sub

    ''' <summary>
    ''' Shows a row's error text only when the error-button column is clicked on a row whose error
    ''' flag is set. Clicks on other columns, or on rows without the flag, do nothing.
    ''' </summary>
    Friend Sub DispatchLoadOrderGrid_RowClick(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow)

      With _cfg.Fields

        If column.Equals(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORFLAG)) Then
          ' An empty error text still gets a generic message, so a click on the icon always gives
          ' some feedback.
          If row.Value(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")

          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Double-clicking opens the pallet screen under the same rule as the grid's first dropdown
    ''' item. AndAlso binds tighter than OrElse, so the item must be Allowed, or ReadOnly while
    ''' being neither a data action nor modal. For example, a ReadOnly item with IsDataAction True
    ''' blocks the double-click.
    ''' </summary>
    Friend Sub StockLocation_DispatchPalletGrid_RowDoubleClick(ByVal sender As Object, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If Fields.StockLocation_DispatchPalletGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed OrElse
               Fields.StockLocation_DispatchPalletGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.ReadOnly AndAlso
               Not Fields.StockLocation_DispatchPalletGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.StockLocation_DispatchPalletGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal Then

          StockLocation_DispatchPalletGrid_ButtonClick(sender, "STOCKLOCATION_DISPATCHPALLETGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", row)

        End If

      End With

    End Sub

    ''' <summary>
    ''' Same permission rule as the pallet grid. A double-click opens the asset screen, because that
    ''' is the button name passed on.
    ''' </summary>
    Friend Sub SalesOrderLineGrid_RowDoubleClick(ByVal sender As Object, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If Fields.SalesOrderLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed OrElse
             Fields.SalesOrderLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.ReadOnly AndAlso
             Not Fields.SalesOrderLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.SalesOrderLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal Then

          SalesOrderLineGrid_ButtonClick(sender, "SALESORDERLINEGRID_EDITASSETBUTTON", row)

        End If

      End With

    End Sub

    ''' <summary>
    ''' This grid uses its EditDispatchOrderButton column for the rule.
    ''' Main_RefreshControlPermissions and DispatchLoadOrder_RefreshControlPermissions set that
    ''' column to ReadOnly while the grid is dirty, which blocks double-click opening, since
    ''' ReadOnly also needs the item to be neither modal nor a data action.
    ''' </summary>
    Friend Sub DispatchLoadOrderGrid_RowDoubleClick(ByVal sender As Object, ByVal row As WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If Fields.DispatchLoadOrderGrid_Columns.EditDispatchOrderButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed OrElse
             Fields.DispatchLoadOrderGrid_Columns.EditDispatchOrderButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.ReadOnly AndAlso
             Not Fields.DispatchLoadOrderGrid_Columns.EditDispatchOrderButton.IsDataAction AndAlso Not Fields.DispatchLoadOrderGrid_Columns.EditDispatchOrderButton.ControlPermissions.IsModal Then

          DispatchLoadOrderGrid_ButtonClick(sender, "DISPATCHLOADORDERGRID_EDITDISPATCHORDERBUTTON", row)

        End If

      End With

    End Sub

    ''' <summary>
    ''' Clearing the pallet grid cache inside the tally makes the next grid refresh reload from the
    ''' new filter value. RefreshState then re-evaluates the export button, which depends on whether
    ''' that cache has data.
    ''' </summary>
    Public Sub StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.TabFilterEventTally.Increment()

          StockLocation_DispatchPalletGrid_DATA.CacheItem = Nothing

          ' The decrement comes before the refresh call because
          ' RefreshGrids_StockLocation_DispatchPalletTab returns early while
          ' TabFilterEventTally.HasEvents is true.
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_StockLocation_DispatchPalletTab(sender, e)

          RefreshState()

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Cascades the asset type filter into the asset model filter. The model list is reloaded for
    ''' the chosen type, or the model filter is cleared and made read-only when no type is chosen.
    ''' The grid then reloads once with both filters updated.
    ''' </summary>
    Public Sub SalesOrderLine_AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.TabFilterEventTally.Increment()

          ' If clearing the model raises the model combo's change handler, that handler runs while
          ' this tally is still raised, so its own grid refresh is skipped and only the refresh
          ' below reloads the grid.
          .SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue = Nothing
          If .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
            TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue, False)
            ' A failed lookup throws, so the model filter is never loaded from failed data. The
            ' catch below then aborts and closes the screen.
            If Not TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM)

            ' Events are suppressed while the model combo is filled, so loading its items does not
            ' run its change handler and reload the grid.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            .SalesOrderLine_AssetModelIDFilterComboBox.Initialize(TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            .SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Allowed
          Else
            ' With no type chosen, the model filter is emptied and made read-only.
            .SalesOrderLine_AssetModelIDFilterComboBox.Clear()
            .SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          ' The grid cache is dropped after both filters are settled, so the reload below uses the
          ' final type and model values.
          SalesOrderLineGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)

          RefreshState()

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A model change only invalidates the grid cache and reloads the grid. It adds nothing to the
    ''' filter cascade.
    ''' </summary>
    Public Sub SalesOrderLine_AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.TabFilterEventTally.Increment()

          SalesOrderLineGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)

          RefreshState()

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' A client filter change invalidates the sales order line cache and reloads that grid, then
    ''' recomputes state, which controls whether the asset export is shown.
    ''' </summary>
    Public Sub SalesOrderLine_DispatchToClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.TabFilterEventTally.Increment()

          SalesOrderLineGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)

          RefreshState()

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Each Main-tab edit handler marks the binder dirty and recomputes the save, cancel and modal
    ''' locks. The first edit on a clean screen also locks other windows and menus.
    ''' </summary>
    Public Sub DispatchDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    Public Sub DriverNameTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    Public Sub HaulierBookingRefTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Unlike the other edit handlers this one also runs RefreshState, because the chargeable flag
    ''' decides whether the transport cost tab is shown. Unchecking it hides that tab and moves off
    ''' it if it was selected.
    ''' </summary>
    Public Sub IsChargeableCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

          RefreshState()

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Resets the haulier whenever the load type changes and reloads the hauliers that fit the new
    ''' type. Main_IsValid needs both values, so the save button stays hidden until a haulier is
    ''' chosen again.
    ''' </summary>
    Public Sub LoadTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          .HaulierIDComboBox.SelectedValue = Nothing
          If .LoadTypeIDComboBox.SelectedValue IsNot Nothing Then
            .HaulierIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Allowed
            ' The first argument is True only while the load has no ID, meaning it has not been
            ' saved yet.
            SCREENDATA.HaulierIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Haulier_ByDispatchLoadTypeID.Get(Not .DispatchLoadID.HasValue, .LoadTypeIDComboBox.SelectedValue)
            If Not SCREENDATA.HaulierIDComboBox_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.HaulierIDComboBox_CACHEITEM)

            ' Events are suppressed while the haulier combo is refilled, so loading its items does
            ' not run HaulierIDComboBox_SelectedValueChanged.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            .HaulierIDComboBox.Initialize(SCREENDATA.HaulierIDComboBox_CACHEITEM.Data, Haulier_ByDispatchLoadTypeID.Fields.HAULIERID, Haulier_ByDispatchLoadTypeID.Fields.HAULIERNAME)
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Else
            ' With no load type, the haulier combo is read-only and holds the Nothing value set
            ' above.
            .HaulierIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          ' The binder is marked dirty even when the load type is cleared, so clearing a value
          ' still counts as an unsaved edit.
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    Public Sub VehicleRegTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    Public Sub HaulierIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' The dirty value last applied to the modal locks, kept so the lock work runs only when the
    ''' dirty state changes. It starts False to match a clean screen.
    ''' </summary>
    Private _lastMainSaveControl As Boolean = False
    ''' <summary>
    ''' The save and cancel buttons are set on every call, but windows, menus, tabs and screen
    ''' buttons are set only when the dirty state changes. For example, the first edit moves from
    ''' False to True and locks them, later edits leave them alone, and a cancel that clears the
    ''' binder unlocks them.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

      With _cfg.Fields

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim stateIsValid As Boolean = True
        Dim newMainSaveControlValue As WinForms.Security.PermissionType

        ' Validity affects only the save button. The modal locks depend on the dirty state alone.
        If Not Main_IsValid() Then
          stateIsValid = False
        End If

        If isDirty <> _lastMainSaveControl Then

          _lastMainSaveControl = isDirty
          ' While dirty the main form is modal, so other windows become read-only, the screen
          ' buttons are hidden, and every tab except Main is locked.
          WinForms.Base.App.MainForm.IsModal = isDirty

          Dim otherFormPermissionType As WinForms.Security.PermissionType
          Dim buttonPermissionType As WinForms.Security.PermissionType

          If isDirty Then
            otherFormPermissionType = WinForms.Security.PermissionType.ReadOnly
            buttonPermissionType = WinForms.Security.PermissionType.Hidden
          Else
            otherFormPermissionType = WinForms.Security.PermissionType.Allowed
            buttonPermissionType = WinForms.Security.PermissionType.Allowed
          End If

          'lock down non active windows (big windows less spawned windows)
          WinForms.Base.App.MainForm.SetNonActiveWindows(otherFormPermissionType)

          'lock down top and left menus
          WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = otherFormPermissionType
          ' Both menus get the same ModalPermissionType as the other windows.
          WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = otherFormPermissionType

          'lock tabs
          SetScreenTabModalPermissionType("Main", otherFormPermissionType)

          ' only set modal permission type for screen buttons if this is a screen button type control
          .EditStockLocation_AssignDispatchLoadButton.ControlPermissions.ModalPermissionType = buttonPermissionType
          ' Dispatching or cancelling the load needs saved data, so these buttons are hidden while
          ' edits are pending.
          .DispatchButton.ControlPermissions.ModalPermissionType = buttonPermissionType
          .CancelLoadButton.ControlPermissions.ModalPermissionType = buttonPermissionType

        End If

        'set save control
        If isDirty AndAlso stateIsValid Then
          ' Save shows only when there is something to save and it passes Main_IsValid. For
          ' example, a dirty screen with no haulier keeps the button Hidden.
          newMainSaveControlValue = WinForms.Security.PermissionType.Allowed
        Else
          newMainSaveControlValue = WinForms.Security.PermissionType.Hidden
        End If
        .MainSaveButton.ControlPermissions.ModalPermissionType = newMainSaveControlValue

        'cancel
        If isDirty OrElse (Not .DispatchLoadID.HasValue) Then
          ' Cancel stays available on a new load even when it is clean, so a new screen can always
          ' be closed.
          .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allowed
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
        End If

      End With

    End Sub


    ''' <summary>
    ''' The transport cost tab's own last-applied dirty value. It shares MainForm.IsModal with the
    ''' Main tab's logic but tracks its changes separately.
    ''' </summary>
    Private _lastControl As Boolean = False
    ''' <summary>
    ''' Works like Main_RefreshControlPermissions, but also counts the grid's own dirty flag, checks
    ''' grid validity instead of Main_IsValid, locks the grid's edit-order button while dirty, and
    ''' applies the grid's permissions at the end.
    ''' </summary>
    Public Sub DispatchLoadOrder_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

      With _cfg.Fields

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim stateIsValid As Boolean = True
        Dim controlValue As WinForms.Security.PermissionType

        ' Grid edits set the grid's IsDirty without touching the binder, so either flag counts as
        ' pending changes.
        If _cfg.Fields.DispatchLoadOrderGrid.IsDirty Then
          isDirty = True
        End If

        If Not DispatchLoadOrderGrid_IsValid() Then
          stateIsValid = False
        End If


        If isDirty <> _lastControl Then

          _lastControl = isDirty
          WinForms.Base.App.MainForm.IsModal = isDirty

          Dim otherFormPermissionType As WinForms.Security.PermissionType
          Dim buttonPermissionType As WinForms.Security.PermissionType

          If isDirty Then
            otherFormPermissionType = WinForms.Security.PermissionType.ReadOnly
            buttonPermissionType = WinForms.Security.PermissionType.Hidden
          Else
            otherFormPermissionType = WinForms.Security.PermissionType.Allowed
            buttonPermissionType = WinForms.Security.PermissionType.Allowed
          End If

          'lock down non active windows (big windows less spawned windows)
          WinForms.Base.App.MainForm.SetNonActiveWindows(otherFormPermissionType)

          'lock down top and left menus
          WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = otherFormPermissionType
          WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = otherFormPermissionType

          'lock tabs
          SetScreenTabModalPermissionType("DispatchLoadOrder", otherFormPermissionType)

          ' only set modal permission type for screen buttons if this is a screen button type control
          .EditStockLocation_AssignDispatchLoadButton.ControlPermissions.ModalPermissionType = buttonPermissionType
          .DispatchButton.ControlPermissions.ModalPermissionType = buttonPermissionType
          .CancelLoadButton.ControlPermissions.ModalPermissionType = buttonPermissionType

          'grid
          Fields.DispatchLoadOrderGrid_Columns.EditDispatchOrderButton.ControlPermissions.ModalPermissionType = otherFormPermissionType

        End If

        'save
        If isDirty AndAlso stateIsValid Then
          controlValue = WinForms.Security.PermissionType.Allowed
        Else
          controlValue = WinForms.Security.PermissionType.Hidden
        End If
        .DispatchLoadOrderSaveButton.ControlPermissions.ModalPermissionType = controlValue

        'cancel
        If isDirty OrElse (Not .DispatchLoadID.HasValue) Then
          .DispatchLoadOrderCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Allowed
        Else
          .DispatchLoadOrderCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
        End If

        ' Applies the grid's permissions after the save, cancel and edit-order changes above.
        .DispatchLoadOrderGrid.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Sets the modal permission on every tab except the one named, so the tab being edited stays
    ''' usable. A name that matches none of the four tabs sets all of them.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As WinForms.Security.PermissionType)

      With _cfg.Fields

        If excludeScreenTab <> "Main" Then
          .MainTab.ControlPermissions.ModalPermissionType = permissionType
        End If
        If excludeScreenTab <> "StockLocation_DispatchPallet" Then
          .StockLocation_DispatchPalletTab.ControlPermissions.ModalPermissionType = permissionType
        End If
        If excludeScreenTab <> "SalesOrderLine" Then
          .SalesOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
        End If
        If excludeScreenTab <> "DispatchLoadOrder" Then
          .DispatchLoadOrderTab.ControlPermissions.ModalPermissionType = permissionType
        End If

      End With

    End Sub

    ''' <summary>
    ''' Only the load type and haulier are required. The dates, text fields and chargeable flag may
    ''' be left empty.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        If Not .LoadTypeIDComboBox.SelectedValue.HasValue Then
          Return False
        End If
        If Not .HaulierIDComboBox.SelectedValue.HasValue Then
          Return False
        End If
      End With

      Return True

    End Function

    ''' <summary>
    ''' Treats a hidden grid or a grid with no data as valid, so it never blocks saving. Otherwise
    ''' any row whose COLUMN_ISVALID is False makes the grid invalid.
    ''' </summary>
    Public Function DispatchLoadOrderGrid_IsValid() As Boolean

      With _cfg.Fields

        If .DispatchLoadOrderGrid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Hidden OrElse .DispatchLoadOrderGrid.Data Is Nothing Then
          Return True
        End If

        ' COLUMN_ISVALID is written only in DispatchLoadOrderGrid_GridChanged, so a row still
        ' being edited may carry an old value. For that reason the current row is checked directly
        ' while the grid is dirty.
        If Not .DispatchLoadOrderGrid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISVALID.ColumnName)) Then

          'grid is valid without unsaved row(s)
          If .DispatchLoadOrderGrid.IsDirty Then
            'recheck current row for validity
            Return DispatchLoadOrderGrid_RowIsValid(.DispatchLoadOrderGrid.CurrentRow(True))
          End If
          Return True

        End If
      End With

      ' One invalid row is enough, which keeps the transport cost save button Hidden.
      Return False

    End Function

    ''' <summary>
    ''' A row marked for deletion is valid whatever its contents. Any other row needs a dispatch
    ''' order and a non-negative transport cost: a cost of 0 passes, while -5 or no cost fails. A
    ''' Nothing row fails.
    ''' </summary>
    Public Function DispatchLoadOrderGrid_RowIsValid(ByVal row As WinForms.Controls.Grids.GridRow) As Boolean

      With _cfg.Fields

        If row Is Nothing Then
          Return False
        End If
        If CBool(row.ValidationValue(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISDELETED)) Then
          Return True
        End If
        If row.ValidationValue(Fields.DispatchLoadOrderGrid_Columns.DispatchOrderID) Is Nothing Then
          Return False
        End If
        If row.ValidationValue(Fields.DispatchLoadOrderGrid_Columns.TransportCost) Is Nothing Then
          Return False
        End If
        If row.ValidationValue(Fields.DispatchLoadOrderGrid_Columns.TransportCost) < 0 Then
          Return False
        End If

      End With

      Return True

    End Function

    ''' <summary>
    ''' Takes a snapshot of the load's flags from the current fields and grid caches. A grid whose
    ''' CacheItem is Nothing counts the same as one whose data is empty. Both RefreshState and the
    ''' pallet grid state refresh rebuild it on each call.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Not .DispatchLoadID.HasValue,
                         GeneralHelpers.GreaterThan(.DispatchPalletCount, 0),
                           .DispatchLoadID.HasValue,
                           SalesOrderLineGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(SalesOrderLineGrid_DATA.CacheItem.Data),
                           StockLocation_DispatchPalletGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(StockLocation_DispatchPalletGrid_DATA.CacheItem.Data),
                           GeneralHelpers.ExactMatch(.IsAllOpen, False),
                           GeneralHelpers.ExactMatch(.IsChargeableCheckBox.IsChecked, False),
                           GeneralHelpers.ExactMatch(.DispatchPalletCount, 0))
      End With
    End Function

    ''' <summary>
    ''' The snapshot taken by the last RefreshState. It stays Nothing until RefreshState first runs
    ''' past its early exit.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Rebuilds each control's state permission in three passes: reset all, set restrictions from
    ''' the State flags, then apply all. Rules only ever set Hidden or ReadOnly, and when several
    ''' match the same control the later assignment wins.
    ''' </summary>
    Public Sub RefreshState()
      Try

        ' While a screen-wide tab filter refresh is running, state is left as it is.
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

        With _cfg.Fields
          _currentState = GetState()

          'reset permissions
          .MainTab.ControlPermissions.ResetState()
          .StockLocation_DispatchPalletTab.ControlPermissions.ResetState()
          .SalesOrderLineTab.ControlPermissions.ResetState()
          .DispatchLoadOrderTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainTab.ControlPermissions.ResetState()
          End If
          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainSaveButton.ControlPermissions.ResetState()
          End If
          If .Tabs.SelectedTab = .StockLocation_DispatchPalletTab.Name Then
            .StockLocation_DispatchPalletTab.ControlPermissions.ResetState()
          End If
          If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then
            .SalesOrderLineTab.ControlPermissions.ResetState()
          End If
          If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
            .DispatchLoadOrderTab.ControlPermissions.ResetState()
          End If
          If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
            .DispatchLoadOrderSaveButton.ControlPermissions.ResetState()
          End If

          ' Every control reset here must also be applied in the final pass.
          .DispatchDateDatePicker.ControlPermissions.ResetState()
          .DriverNameTextBox.ControlPermissions.ResetState()
          .HaulierBookingRefTextBox.ControlPermissions.ResetState()
          .IsChargeableCheckBox.ControlPermissions.ResetState()
          .LoadTypeIDComboBox.ControlPermissions.ResetState()
          .NotesTextBox.ControlPermissions.ResetState()
          .VehicleRegTextBox.ControlPermissions.ResetState()
          .HaulierIDComboBox.ControlPermissions.ResetState()
          .StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.ControlPermissions.ResetState()
          .EditStockLocation_AssignDispatchLoadButton.ControlPermissions.ResetState()
          .DispatchButton.ControlPermissions.ResetState()
          .CancelLoadButton.ControlPermissions.ResetState()
          .StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton.ControlPermissions.ResetState()
          .SalesOrderLine_ExportDispatchLoad_AssetButton.ControlPermissions.ResetState()


          ' A load that is not all open makes each Main-tab editor read-only, so its details
          ' cannot change once part of it has moved on.
          If _currentState.IsNotAllOpen Then
            .DispatchDateDatePicker.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          If _currentState.IsNotAllOpen Then
            .DriverNameTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          If _currentState.IsNotAllOpen Then
            .HaulierBookingRefTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          If _currentState.IsNotAllOpen Then
            .HaulierIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          If _currentState.IsNotAllOpen Then
            .IsChargeableCheckBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          ' Once pallets are assigned the load type is fixed, whether or not the load is all open.
          If _currentState.DispatchPalletCount_GreaterThanZero Then
            .LoadTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          If _currentState.IsNotAllOpen Then
            .LoadTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          If _currentState.IsNotAllOpen Then
            .NotesTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          If _currentState.IsNotAllOpen Then
            .VehicleRegTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          ' A new load has no ID to filter the child tabs by, so they are hidden. If one of them
          ' was selected, the default tab is selected instead.
          If _currentState.Add Then
            .StockLocation_DispatchPalletTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .StockLocation_DispatchPalletTab.Name Then
              .Tabs.SelectDefaultTab()
            End If
          End If

          If _currentState.Add Then
            .SalesOrderLineTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then
              .Tabs.SelectDefaultTab()
            End If
          End If

          If _currentState.Add Then
            .DispatchLoadOrderTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
              .Tabs.SelectDefaultTab()
            End If
            ' Checked again after SelectDefaultTab, so the save button is hidden only if the tab
            ' is still selected.
            If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
              .DispatchLoadOrderSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
            End If
          End If

          ' Besides making the Main tab read-only, its save button is set to read-only when that
          ' tab is selected.
          If _currentState.IsNotAllOpen Then
            .MainTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
            If .Tabs.SelectedTab = .MainTab.Name Then
              .MainSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
            End If
          End If

          If _currentState.IsNotAllOpen Then
            .StockLocation_DispatchPalletTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
          End If

          ' Transport costs are hidden for loads that are not chargeable and, in the next rule,
          ' for loads with no pallets. Either rule moves focus off the tab if it was selected.
          If _currentState.IsNotChargeable Then
            .DispatchLoadOrderTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
              .Tabs.SelectDefaultTab()
            End If
            If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
              .DispatchLoadOrderSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
            End If
          End If

          If _currentState.ZeroDispatchPalletCount Then
            .DispatchLoadOrderTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
              .Tabs.SelectDefaultTab()
            End If
            If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
              .DispatchLoadOrderSaveButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
            End If
          End If

          ' The assign button is hidden for a new load and for one that is not all open.
          If _currentState.Add Then
            .EditStockLocation_AssignDispatchLoadButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.IsNotAllOpen Then
            .EditStockLocation_AssignDispatchLoadButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          ' Dispatch is available only for an existing, all-open load with at least one pallet.
          ' The three rules for this button each set Hidden.
          If _currentState.Add Then
            .DispatchButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.IsNotAllOpen Then
            .DispatchButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.ZeroDispatchPalletCount Then
            .DispatchButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          ' Cancel load is available only for an existing, all-open load that has no pallets.
          If _currentState.Add Then
            .CancelLoadButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.DispatchPalletCount_GreaterThanZero Then
            .CancelLoadButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.IsNotAllOpen Then
            .CancelLoadButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          ' Each export button follows its own grid's cache, so a filter that returns no rows
          ' hides the matching export.
          If _currentState.HasNoStockLocation_DispatchPalletGridData Then
            .StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If

          If _currentState.HasNoSalesOrderLineGridData Then
            .SalesOrderLine_ExportDispatchLoad_AssetButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
          End If


          ' Final pass: nothing assigned above shows on a control until ApplyPermissionType runs
          ' for it.
          .DispatchDateDatePicker.ControlPermissions.ApplyPermissionType()
          .DriverNameTextBox.ControlPermissions.ApplyPermissionType()
          .HaulierBookingRefTextBox.ControlPermissions.ApplyPermissionType()
          .IsChargeableCheckBox.ControlPermissions.ApplyPermissionType()
          .LoadTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .NotesTextBox.ControlPermissions.ApplyPermissionType()
          .VehicleRegTextBox.ControlPermissions.ApplyPermissionType()
          .HaulierIDComboBox.ControlPermissions.ApplyPermissionType()
          .StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
          .EditStockLocation_AssignDispatchLoadButton.ControlPermissions.ApplyPermissionType()
          .DispatchButton.ControlPermissions.ApplyPermissionType()
          .CancelLoadButton.ControlPermissions.ApplyPermissionType()
          .StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_ExportDispatchLoad_AssetButton.ControlPermissions.ApplyPermissionType()

          ' Tabs are applied after the controls, and the save buttons only when their tab is
          ' selected, matching the resets at the top.
          .MainTab.ControlPermissions.ApplyPermissionType()
          .StockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
          .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
          .DispatchLoadOrderTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainTab.ControlPermissions.ApplyPermissionType()
          End If
          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
          End If
          If .Tabs.SelectedTab = .StockLocation_DispatchPalletTab.Name Then
            .StockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
          End If
          If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then
            .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
          End If
          If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
            .DispatchLoadOrderTab.ControlPermissions.ApplyPermissionType()
          End If
          If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then
            .DispatchLoadOrderSaveButton.ControlPermissions.ApplyPermissionType()
          End If

        End With

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Saves the Main tab only when its button is Allowed. PreSave must pass before Save runs, and
    ''' the whole screen refreshes only after a successful save.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      Dim allGood As Boolean = True

      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed Then

        ' When PreSave returns False nothing is saved and the screen is not refreshed.
        If _cfg.DataBinder.Main_PreSave() Then
          If _cfg.DataBinder.Main_Save() And allGood Then
            _cfg.Refresh()

          End If
        End If
      End If

    End Sub

    ''' <summary>
    ''' Saves the transport cost grid. On success the screen refreshes. On failure the grid is
    ''' reloaded and the error count message is shown. For example, two failed rows give "2
    ''' record(s) could not be saved...".
    ''' </summary>
    Public Sub DispatchLoadOrderSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      Dim allGood As Boolean = True
      Dim dataSaved As Boolean = True

      With _cfg.Fields

        If .DispatchLoadOrderSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Allowed Then

          If allGood Then
            If dataSaved Then dataSaved = _cfg.DataBinder.DispatchLoadOrderGrid_Save()

            ' The message is built from the grid's error count right after the save and is cleared
            ' when there are no errors.
            If .DispatchLoadOrderGrid.HasError Then
              .DispatchLoadOrderGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. " &
                                                         "Please click the red error icon(s) to view details then " &
                                                         "amend and save, or cancel your changes.",
                                                         .DispatchLoadOrderGrid.ErrorCount)
            Else
              .DispatchLoadOrderGrid.SaveErrorMessage = Nothing
            End If

          End If

          ' A full Refresh runs only when the grid save reports success.
          If allGood And dataSaved Then
            _cfg.Refresh()

          ElseIf allGood Then
            ' After a failed save only this grid is reloaded. The message shows only if the grid
            ' still reports errors afterwards.
            _cfg.DataBinder.Refresh_DispatchLoadOrderGrid()

            If .DispatchLoadOrderGrid.HasError Then _
              WinForms.Helpers.MessageBoxHelper.ShowOK(.DispatchLoadOrderGrid.SaveErrorMessage)

          End If

        End If

      End With

    End Sub

    ''' <summary>
    ''' Cancelling a new load clears the dirty flag first. That lets Main_RefreshControlPermissions
    ''' unlock the other windows and menus before the screen closes. A saved load instead resets the
    ''' grid counts and refreshes.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        If .DispatchLoadID Is Nothing Then
          _cfg.DataBinder.IsDirty = False
          ' The dirty change from True to False is what triggers the unlock branch in
          ' Main_RefreshControlPermissions.
          Main_RefreshControlPermissions(UserInteractionType.Cancel)

          WinForms.Base.MainForm.CloseScreen(_cfg)

        Else
          ' Grid counts are reset before the refresh so the reload starts from zero.
          .DispatchLoadOrderGrid.ResetCounts()
          _cfg.Refresh()

        End If

      End With

    End Sub

    ''' <summary>
    ''' Leaving the grid with an invalid new row removes that row, so a half-entered line does not
    ''' keep the grid invalid and block its save. Valid or saved rows are left in place.
    ''' </summary>
    Friend Sub DispatchLoadOrderGrid_Leave(sender As Object, e As EventArgs)

      With _cfg.Fields

        If Not DispatchLoadOrderGrid_IsValid() AndAlso .DispatchLoadOrderGrid.CurrentRow IsNot Nothing AndAlso _
             .DispatchLoadOrderGrid.CurrentRow.IsNewRow Then
          .DispatchLoadOrderGrid.DeleteCurrentRow()

        End If

      End With

    End Sub

    ''' <summary>
    ''' Colours the status box from the load's traffic light. Without one it uses the default fore
    ''' colour and background index 12. Permissions are applied afterwards so the new colours show.
    ''' </summary>
    Friend Sub ApplyTrafficLight()

      With _cfg.Fields

        .DispatchLoadStatusNameTextBox.ForeColor = Nothing
        .DispatchLoadStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

        ' When a traffic light ID is present, it sets both the text colour and the read-only
        ' background.
        If .TrafficLightID IsNot Nothing Then
          .DispatchLoadStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(CInt(.TrafficLightID))
          .DispatchLoadStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(CInt(.TrafficLightID))

        End If

        .DispatchLoadStatusNameTextBox.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' For a saved load, each child tab caption shows the count read from the screen's cached load
    ''' record. For example, three pallets give "Dispatch Pallets (3)". A new load shows the
    ''' captions without counts.
    ''' </summary>
    Friend Sub ApplyTabCount()

      With _cfg.Fields

        If .DispatchLoadID IsNot Nothing Then
          .Tabs.SetCaption("StockLocation_DispatchPallet", "Dispatch Pallets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchLoad.Fields.DISPATCHPALLETCOUNT, True) & ")")
          .Tabs.SetCaption("SalesOrderLine", "Assets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchLoad.Fields.ASSETCOUNT, True) & ")")
          .Tabs.SetCaption("DispatchLoadOrder", "Transport Costs (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchLoad.Fields.DISPATCHLOADORDERCOUNT, True) & ")")
        Else
          .Tabs.SetCaption("StockLocation_DispatchPallet", "Dispatch Pallets")
          .Tabs.SetCaption("SalesOrderLine", "Assets")
          .Tabs.SetCaption("DispatchLoadOrder", "Transport Costs")

        End If

      End With

    End Sub

    ''' <summary>
    ''' Runs the cancel procedure for this load. On failure it logs non-validation errors and shows
    ''' the user message. The screen always refreshes, and the return value is the procedure's
    ''' success.
    ''' </summary>
    Friend Function ProcessDispatchLoad_Cancel() As Boolean
      With _cfg.Fields

        Dim allGood As Boolean = True

        Dim DispatchLoadCancelResult As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_Cancel.Execute(.DispatchLoadID)
        If Not DispatchLoadCancelResult.Success Then
          allGood = False
          ' Validation failures are shown but not logged.
          If DispatchLoadCancelResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(DispatchLoadCancelResult)
          End If
          WinForms.Helpers.MessageBoxHelper.ShowOK(DispatchLoadCancelResult.UserErrorMessage)
        End If

        _cfg.Refresh()

        Return allGood

      End With
    End Function

    ''' <summary>
    ''' Asks for confirmation, then runs three steps in order: dispatch the load, recalculate order
    ''' totals, then complete the orders. A failure in either of the first two shows its message,
    ''' refreshes and returns False at once. A failure in the third shows a message only if it has
    ''' one, then ends with the same final refresh.
    ''' </summary>
    Friend Function ProcessDispatchLoad_Dispatch() As Boolean

      With _cfg.Fields

        ' The prompt includes the pallet count and warns when no dispatch date is set. For
        ' example, with 4 pallets and no date it asks to dispatch 4 Dispatch Pallet(s) and adds
        ' the today's-date note.
        Dim confirmMessage As String = $"Are you sure you want to dispatch {.DispatchPalletCount} Dispatch Pallet(s)?{vbCrLf}{vbCrLf}{If(Not .DispatchDateDatePicker.Value.HasValue, "No Dispatch Date is set for the Dispatch Load. Dispatch Date will be set to today's date.", "")}"

        If Not String.IsNullOrEmpty(confirmMessage) Then
          ' Answering No returns False before any procedure runs or the screen refreshes.
          If WinForms.Helpers.MessageBoxHelper.ShowYesNo(confirmMessage) = DialogResult.No Then Return False
        End If

        Dim allGood As Boolean = True

        Dim DispatchLoadDispatchResult As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_Dispatch.Execute(.DispatchLoadID)
        If Not DispatchLoadDispatchResult.Success Then
          allGood = False
          If DispatchLoadDispatchResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(DispatchLoadDispatchResult)
          End If
          WinForms.Helpers.MessageBoxHelper.ShowOK(DispatchLoadDispatchResult.UserErrorMessage)
          _cfg.Refresh()
          Return False
        End If

        ' Runs only after the dispatch succeeded, and is called without this load's ID as an
        ' argument.
        Dim CompleteDispatchOrderResult As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_CalcTotals.Execute(Nothing, True, Nothing)
        If Not CompleteDispatchOrderResult.Success Then
          allGood = False
          If CompleteDispatchOrderResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(CompleteDispatchOrderResult)
          End If
          WinForms.Helpers.MessageBoxHelper.ShowOK(CompleteDispatchOrderResult.UserErrorMessage)
          _cfg.Refresh()
          Return False
        End If

        ' The last step returns an ICustomMethodResult instead of a ProcResult. It shows
        ' UserMessage only when HasMessage is set and is not logged here.
        Dim updateDispatchOrderResult As ICustomMethodResult = _cfg.CustomMethods.CompleteDispatchOrders(Nothing, Nothing)
        If Not updateDispatchOrderResult.Success Then
          allGood = False

          If updateDispatchOrderResult.HasMessage Then
            WinForms.Helpers.MessageBoxHelper.ShowOK(updateDispatchOrderResult.UserMessage)
          End If
        End If


        _cfg.Refresh()
        Return allGood

      End With
    End Function

    ''' <summary>
    ''' Calls the pallet assignment procedure with this load's ID, the row's stock location ID and
    ''' True. It shows the error on failure and always refreshes the screen, so the pallet grid and
    ''' counts reload either way.
    ''' </summary>
    Friend Function UndoStockLocation_DispatchPalletDispatchLoadID(ByVal row As WinForms.Controls.Grids.GridRow) As Boolean
      With _cfg.Fields

        Dim allGood As Boolean = True

        Dim undoDispatchPalletResult As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_AssignDispatchPalletDispatchLoadID.Execute(.DispatchLoadID, row.Value(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID), True)
        If Not undoDispatchPalletResult.Success Then
          allGood = False
          ' Only non-validation failures are logged. Every failure shows its user message.
          If undoDispatchPalletResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(undoDispatchPalletResult)
          End If
          WinForms.Helpers.MessageBoxHelper.ShowOK(undoDispatchPalletResult.UserErrorMessage)
        End If

        _cfg.Refresh()
        Return allGood

      End With
    End Function

  End Class

End Namespace
