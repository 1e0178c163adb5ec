' Refreshes, secures and handles clicks for the grids on the dispatch order details screen. Each
' tab's RefreshGrids_ handler initialises its grid on first use and rebinds it through the
' DataBinder when needed. The filtered tabs also hide their grid when the filters are invalid. The
' RefreshState_ methods reset column permissions and then hide buttons or columns from the current
' screen State. The ButtonClick and RowClick handlers turn grid buttons into spawned screens,
' dialogs, custom actions or row deletion toggles.
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

Namespace DispatchOrder.Details

  Partial Public Class BusinessLogic

    ''' <summary>
    ''' Main tab handler with no tab filter guard. State permissions are applied before any rebind,
    ''' so column visibility is correct even when the existing rows are kept.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

      ' Initialise runs only once per grid, so repeated tab events do not rebuild the grid
      ' structure.
      If Not _cfg.Fields.DispatchOrderAssetTypeGrid.IsInitialised Then _cfg.Fields.DispatchOrderAssetTypeGrid.Initialise()
      ' Runs on every call, not only when data is rebound, because State can change without the
      ' grid data changing.
      _cfg.BusinessLogic.RefreshState_DispatchOrderAssetTypeGrid()

      ' Data is rebound only if the screen has not finished initialising, the grid has unsaved
      ' edits flagged, or its cached data is no longer valid. Otherwise the current rows are kept.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.DispatchOrderAssetTypeGrid.IsDirty OrElse Not DispatchOrderAssetTypeGrid_DATA.IsValid() Then

        _cfg.DataBinder.Refresh_DispatchOrderAssetTypeGrid()
        ' After a rebind the dependency permission is raised to Full, which reverses the Hide set
        ' by a filter tab when its filters were invalid.
        _cfg.Fields.DispatchOrderAssetTypeGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

      End If

    End Sub

    ''' <summary>
    ''' Sales order line tab handler. It follows the same initialise-then-rebind pattern as the main
    ''' tab, but behind filter guards, and clears and hides the grid when its filters are invalid.
    ''' </summary>
    Public Sub RefreshGrids_SalesOrderLineTab(sender As Object, e As EventArgs)

      ' Does nothing while a tab filter refresh is running, so the grid is not rebound from
      ' half-applied filters.
      If Not _cfg.IsScreenTabFilterRefreshInProgress Then

        ' Also skips while the tab filter event tally still has events outstanding.
        If Not _cfg.TabFilterEventTally.HasEvents Then

          ' Filter validity is decided by the DataBinder. A false result takes the Else branch,
          ' which empties the grid rather than querying with incomplete filters.
          If _cfg.DataBinder.SalesOrderLineTabFilters_IsValid() Then

            If Not _cfg.Fields.SalesOrderLineGrid.IsInitialised Then _cfg.Fields.SalesOrderLineGrid.Initialise()

            ' The rebind condition matches the main tab: not initialised, dirty, or invalid cached
            ' data.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderLineGrid.IsDirty OrElse Not SalesOrderLineGrid_DATA.IsValid() Then

              _cfg.DataBinder.Refresh_SalesOrderLineGrid()
              _cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

            End If

          Else

            ' Clearing before hiding means stale rows from an earlier valid filter cannot reappear
            ' when the grid is shown again before a rebind.
            _cfg.Fields.SalesOrderLineGrid.Clear()
            _cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hide

          End If

        End If

      End If

    End Sub

    ''' <summary>
    ''' Stock cage tab handler. It uses the same guarded pattern as the sales order line tab, with
    ''' its own filter validation and grid.
    ''' </summary>
    Public Sub RefreshGrids_DispatchOrderStockLocation_StockCageTab(sender As Object, e As EventArgs)

      If Not _cfg.IsScreenTabFilterRefreshInProgress Then

        If Not _cfg.TabFilterEventTally.HasEvents Then

          If _cfg.DataBinder.DispatchOrderStockLocation_StockCageTabFilters_IsValid() Then

            If Not _cfg.Fields.DispatchOrderStockLocation_StockCageGrid.IsInitialised Then _cfg.Fields.DispatchOrderStockLocation_StockCageGrid.Initialise()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.DispatchOrderStockLocation_StockCageGrid.IsDirty OrElse Not DispatchOrderStockLocation_StockCageGrid_DATA.IsValid() Then

              _cfg.DataBinder.Refresh_DispatchOrderStockLocation_StockCageGrid()
              _cfg.Fields.DispatchOrderStockLocation_StockCageGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

            End If

          Else

            _cfg.Fields.DispatchOrderStockLocation_StockCageGrid.Clear()
            _cfg.Fields.DispatchOrderStockLocation_StockCageGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hide

          End If

        End If

      End If

    End Sub

    ''' <summary>
    ''' Dispatch pallet tab handler. It matches the other filtered tabs, except that it also
    ''' reapplies the pallet grid's state permissions before deciding whether to rebind.
    ''' </summary>
    Public Sub RefreshGrids_StockLocation_DispatchPalletTab(sender As Object, e As EventArgs)

      If Not _cfg.IsScreenTabFilterRefreshInProgress Then

        If Not _cfg.TabFilterEventTally.HasEvents Then

          If _cfg.DataBinder.StockLocation_DispatchPalletTabFilters_IsValid() Then

            If Not _cfg.Fields.StockLocation_DispatchPalletGrid.IsInitialised Then _cfg.Fields.StockLocation_DispatchPalletGrid.Initialise()
            ' Runs only when the filters are valid, so the print label column state is not
            ' recomputed for a grid that is about to be hidden.
            _cfg.BusinessLogic.RefreshState_StockLocation_DispatchPalletGrid()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocation_DispatchPalletGrid.IsDirty OrElse Not StockLocation_DispatchPalletGrid_DATA.IsValid() Then

              _cfg.DataBinder.Refresh_StockLocation_DispatchPalletGrid()
              _cfg.Fields.StockLocation_DispatchPalletGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

            End If

          Else

            _cfg.Fields.StockLocation_DispatchPalletGrid.Clear()
            _cfg.Fields.StockLocation_DispatchPalletGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hide

          End If

        End If

      End If

    End Sub

    ''' <summary>
    ''' Load order tab handler with no filter guard and no state permissions. It only initialises
    ''' once and rebinds on the shared conditions.
    ''' </summary>
    Public Sub RefreshGrids_DispatchLoadOrderTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.DispatchLoadOrderGrid.IsInitialised Then _cfg.Fields.DispatchLoadOrderGrid.Initialise()

      If Not _cfg.IsInitialised OrElse _cfg.Fields.DispatchLoadOrderGrid.IsDirty OrElse Not DispatchLoadOrderGrid_DATA.IsValid() Then

        _cfg.DataBinder.Refresh_DispatchLoadOrderGrid()
        _cfg.Fields.DispatchLoadOrderGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

      End If

    End Sub

    ''' <summary>
    ''' File tab handler. It works like the load order tab, with the same initialise-once and
    ''' conditional rebind steps.
    ''' </summary>
    Public Sub RefreshGrids_DispatchOrderFileTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.DispatchOrderFileGrid.IsInitialised Then _cfg.Fields.DispatchOrderFileGrid.Initialise()

      If Not _cfg.IsInitialised OrElse _cfg.Fields.DispatchOrderFileGrid.IsDirty OrElse Not DispatchOrderFileGrid_DATA.IsValid() Then

        _cfg.DataBinder.Refresh_DispatchOrderFileGrid()
        _cfg.Fields.DispatchOrderFileGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

      End If

    End Sub

    ''' <summary>
    ''' Recomputes which asset type grid columns are visible from the current screen State. Every
    ''' touched permission is reset first, because the rules below only ever set Hide; without the
    ''' reset, a column hidden under an earlier state would stay hidden.
    ''' </summary>
    Public Sub RefreshState_DispatchOrderAssetTypeGrid()

      Try

        With _cfg.Fields

          ' State is read once, and all rules below are judged against this single snapshot.
          Dim s As State = GetState()

          ' The grid's own state permission is reset here, but only the four columns get
          ' ApplyPermissionType below.
          .DispatchOrderAssetTypeGrid.ControlPermissions.ResetState()
          Fields.DispatchOrderAssetTypeGrid_Columns.EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.ResetState()
          Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.ControlPermissions.ResetState()
          Fields.DispatchOrderAssetTypeGrid_Columns.MaxAssetCount.ControlPermissions.ResetState()
          Fields.DispatchOrderAssetTypeGrid_Columns.RemainingAssetCount.ControlPermissions.ResetState()

          ' A worked case: with IsSpecifiedSerialNo true and IsComplete false, MaxAssetCount,
          ' RemainingAssetCount and the edit asset type button are hidden, while the approval
          ' button keeps its reset state.
          If s.IsSpecifiedSerialNo Then Fields.DispatchOrderAssetTypeGrid_Columns.MaxAssetCount.ControlPermissions.StatePermissionType = PermissionType.Hide
          If s.IsSpecifiedSerialNo Then Fields.DispatchOrderAssetTypeGrid_Columns.RemainingAssetCount.ControlPermissions.StatePermissionType = PermissionType.Hide
          If s.IsComplete Then Fields.DispatchOrderAssetTypeGrid_Columns.EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.StatePermissionType = PermissionType.Hide
          If s.IsComplete Then Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.ControlPermissions.StatePermissionType = PermissionType.Hide
          ' Together with the IsComplete rule above, the edit asset type button is hidden when
          ' either flag is set.
          If s.IsSpecifiedSerialNo Then Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.ControlPermissions.StatePermissionType = PermissionType.Hide

          ' Apply runs after all rules are set, so each column is pushed to the control once with
          ' its final combined permission.
          Fields.DispatchOrderAssetTypeGrid_Columns.EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.ApplyPermissionType()
          Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.ControlPermissions.ApplyPermissionType()
          Fields.DispatchOrderAssetTypeGrid_Columns.MaxAssetCount.ControlPermissions.ApplyPermissionType()
          Fields.DispatchOrderAssetTypeGrid_Columns.RemainingAssetCount.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException

        ' A ScreenDataException passes its message, parameter text and user message on to the
        ' abort, so the user sees the specific error text.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "RefreshState_DispatchOrderAssetTypeGrid")

      Catch ex As Exception

        ' Any other exception aborts without user-facing text; only the exception itself is
        ' passed.
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "RefreshState_DispatchOrderAssetTypeGrid")

      Finally

        ' Checked in Finally, so the critical error screen is raised whether the abort flag was
        ' set by these catches or was already set on the configuration.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Recomputes the print label button's visibility on the dispatch pallet grid. It uses the same
    ''' reset, rule, apply sequence as the asset type grid.
    ''' </summary>
    Public Sub RefreshState_StockLocation_DispatchPalletGrid()

      Try

        With _cfg.Fields

          Dim s As State = GetState()

          .StockLocation_DispatchPalletGrid.ControlPermissions.ResetState()
          Fields.StockLocation_DispatchPalletGrid_Columns.PrintLabelButton.ControlPermissions.ResetState()

          ' The button is hidden when there is no active dispatch pallet or when the order is
          ' complete; either flag alone is enough.
          If s.HasNoActiveDispatchPallet Then Fields.StockLocation_DispatchPalletGrid_Columns.PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Hide
          If s.IsComplete Then Fields.StockLocation_DispatchPalletGrid_Columns.PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Hide

          Fields.StockLocation_DispatchPalletGrid_Columns.PrintLabelButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "RefreshState_StockLocation_DispatchPalletGrid")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "RefreshState_StockLocation_DispatchPalletGrid")

      Finally

        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Called after a file grid row changes, including from the delete button below. It refreshes
    ''' the row's validity flag and then the file area's control permissions.
    ''' </summary>
    Public Sub DispatchOrderFileGrid_GridChanged(sender As Object, row As GridRow)

      ' A null row skips validation, but permissions are still refreshed.
      If row IsNot Nothing Then row.Value(Fields.DispatchOrderFileGrid_Columns.COLUMN_ISVALID) = DispatchOrderFileGrid_RowIsValid(row)

      ' Passed as a user interaction, with the grid name as the source control.
      DispatchOrderFile_RefreshControlPermissions(UserInteractionType.User, _cfg.Fields.DispatchOrderFileGrid.Name)

    End Sub

    ''' <summary>
    ''' Dispatches asset type grid buttons by their upper-case control name; names with no matching
    ''' Case are ignored. Each branch first requires a DispatchOrderAssetTypeID on the row, so rows
    ''' without that ID open nothing.
    ''' </summary>
    Public Sub DispatchOrderAssetTypeGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "DISPATCHORDERASSETTYPEGRID_EDITSALESORDERLINE_DISPATCHAPPROVALBUTTON"

            ' The approval screen is seeded from the row's asset model and type and from the
            ' header's consignment client, owner client and dispatch order ID.
            If row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.DispatchOrderAssetTypeID) IsNot Nothing Then

              Dim sp As New Screens.SalesOrderLine_DispatchApproval.Details.SpawnParameters

              sp.AssetModelID = row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.AssetModelID)
              sp.AssetTypeID = row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.AssetTypeID)
              sp.ConsignmentClientID = _cfg.Fields.ConsignmentClientIDComboBox.SelectedValue
              sp.DispatchOrderID = _cfg.Fields.DispatchOrderID
              sp.OwnerClientID = _cfg.Fields.OwnerClientIDComboBox.SelectedValue

              App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_DispatchApproval.Details.Configuration), sp, False)

            End If

          ' Opens a Configuration screen from this namespace on its sales order line tab, filtered
          ' to the clicked row's dispatch order, asset model and asset type.
          Case "DISPATCHORDERASSETTYPEGRID_VIEWASSETSBUTTON"

            If row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.DispatchOrderAssetTypeID) IsNot Nothing Then

              ' Unqualified SpawnParameters here is this namespace's type, unlike the fully
              ' qualified types in the other branches.
              Dim sp As New SpawnParameters

              sp.DispatchOrderID = row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.DispatchOrderID)
              sp.IsSalesOrderLineTab = True
              sp.SalesOrderLine_AssetModelID = row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.AssetModelID)
              sp.SalesOrderLine_AssetTypeID = row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.AssetTypeID)

              App.MainForm.OpenScreen(GetType(Configuration), sp, False)

            End If

          ' The editor opens as a dialog rather than a screen, so its result can decide whether
          ' this screen reloads.
          Case "DISPATCHORDERASSETTYPEGRID_EDITDISPATCHORDERASSETTYPEBUTTON"

            If row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.DispatchOrderAssetTypeID) IsNot Nothing Then

              Dim sp As New Screens.DispatchOrderAssetType.Editor.SpawnParameters

              sp.DispatchOrderAssetTypeID = row.Value(Fields.DispatchOrderAssetTypeGrid_Columns.DispatchOrderAssetTypeID)

              Dim r As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.DispatchOrderAssetType.Editor.Configuration), sp)
              ' The screen reloads unless the dialog was cancelled with no row version validation.
              ' A cancel that still reports row version validation also reloads, so the screen
              ' picks up the other change.
              If r.Result <> DialogResult.Cancel OrElse r.HasRowVersionValidation Then _cfg.Refresh()

            End If

        End Select

      End With
    End Sub

    ''' <summary>
    ''' Sales order line grid buttons. Both branches require a SalesOrderLineID, then open either
    ''' the asset or the sales order details for the row.
    ''' </summary>
    Public Sub SalesOrderLineGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "SALESORDERLINEGRID_EDITASSETBUTTON"

            If row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing Then

              Dim sp As New Screens.Asset.Details.SpawnParameters

              sp.AssetID = row.Value(Fields.SalesOrderLineGrid_Columns.AssetID)

              App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), sp, False)

            End If

          Case "SALESORDERLINEGRID_EDITSALESORDERBUTTON"

            If row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing Then

              Dim sp As New Screens.SalesOrder.Details.SpawnParameters

              sp.SalesOrderID = row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderID)

              App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), sp, False)

            End If

        End Select

      End With

    End Sub

    ''' <summary>
    ''' Stock cage grid buttons. Both branches require the row's StockCageStockLocationID before
    ''' opening a screen.
    ''' </summary>
    Public Sub DispatchOrderStockLocation_StockCageGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "DISPATCHORDERSTOCKLOCATION_STOCKCAGEGRID_EDITDISPATCHORDER_PROCESSINGBUTTON"

            If row.Value(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.StockCageStockLocationID) IsNot Nothing Then

              Dim sp As New Screens.DispatchOrder_Processing.Details.SpawnParameters

              ' The processing screen receives the cage by name, not by ID, along with the
              ' dispatch order ID.
              sp.DispatchOrderID = row.Value(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.DispatchOrderID)
              sp.StockCageStockLocationName = row.Value(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.StockCageStockLocationName)

              App.MainForm.OpenScreen(GetType(Screens.DispatchOrder_Processing.Details.Configuration), sp, False)

            End If

          Case "DISPATCHORDERSTOCKLOCATION_STOCKCAGEGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

            If row.Value(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.StockCageStockLocationID) IsNot Nothing Then

              Dim sp As New Screens.StockLocation_StockCage.Details.SpawnParameters

              sp.StockLocationID = row.Value(Fields.DispatchOrderStockLocation_StockCageGrid_Columns.StockCageStockLocationID)

              App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), sp, False)

            End If

        End Select

      End With

    End Sub

    ''' <summary>
    ''' Dispatch pallet grid buttons. Printing goes through a custom method; the edit button opens
    ''' the pallet stock location details.
    ''' </summary>
    Public Sub StockLocation_DispatchPalletGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "STOCKLOCATION_DISPATCHPALLETGRID_PRINTLABELBUTTON"

            Try

              ' The result is kept on the configuration in CustomMethodResult rather than in a
              ' local, so it stays available after this handler returns.
              _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocation_DispatchPalletGrid_PrintLabelButton_Click(sender, row)
              ' A message is shown only when the custom method reports one; a silent success shows
              ' nothing.
              If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

            Catch ex As Exception

              ' Exceptions from the custom method are logged, not rethrown, so a print failure
              ' does not reach the screen abort path used by the RefreshState_ methods.
              MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "StockLocation_DispatchPalletGrid_ButtonClick")
              Exit Sub

            End Try

          Case "STOCKLOCATION_DISPATCHPALLETGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"

            If row.Value(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID) IsNot Nothing Then

              Dim sp As New Screens.StockLocation_DispatchPallet.Details.SpawnParameters

              sp.StockLocationID = row.Value(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID)

              App.MainForm.OpenScreen(GetType(Screens.StockLocation_DispatchPallet.Details.Configuration), sp, False)

            End If

        End Select

      End With

    End Sub

    ''' <summary>
    ''' Load order grid button. It checks the link row's DispatchLoadOrderID but spawns the load
    ''' details with the row's DispatchLoadID.
    ''' </summary>
    Public Sub DispatchLoadOrderGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "DISPATCHLOADORDERGRID_EDITDISPATCHLOADBUTTON"

            If row.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID) IsNot Nothing Then

              Dim sp As New Screens.DispatchLoad.Details.SpawnParameters

              sp.DispatchLoadID = row.Value(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadID)

              App.MainForm.OpenScreen(GetType(Screens.DispatchLoad.Details.Configuration), sp, False)

            End If
        End Select
      End With
    End Sub

    ''' <summary>
    ''' File grid buttons: download, view, and a delete that either removes an unsaved row or
    ''' toggles a saved row's deleted flag.
    ''' </summary>
    Public Sub DispatchOrderFileGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "DISPATCHORDERFILEGRID_DOWNLOADFILEBUTTON"

            Try

              ' Download is done by a BusinessLogic action that returns an ICustomMethodResult;
              ' failures are logged like the print label custom method.
              Dim result As ICustomMethodResult = _cfg.BusinessLogic.DispatchOrderFileGrid_DownloadFileButton_Action(row)
              If result.HasMessage Then MessageBoxHelper.ShowOK(result.UserMessage, False)

            Catch ex As Exception

              MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.Details\BusinessLogic.vb", "DispatchOrderFileGrid_ButtonClick")
              Exit Sub

            End Try

          Case "DISPATCHORDERFILEGRID_VIEWFILEBUTTON"

            ' View passes the row's FileRefID straight to the helper, with no ID check, unlike the
            ' other branches.
            MainFormHelpers.ViewItem(row.Value(Fields.DispatchOrderFileGrid_Columns.FileRefID))

          Case "DISPATCHORDERFILEGRID_DELETEBUTTON"

            ' A row that is neither newly added nor has a DispatchOrderFileID cannot be deleted
            ' and only produces a message.
            If Not .DispatchOrderFileGrid.CurrentRow(False).IsAdded AndAlso .DispatchOrderFileGrid.CurrentRow(False).Value(Fields.DispatchOrderFileGrid_Columns.DispatchOrderFileID) Is Nothing Then

              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)

            Else

              ' A row without a stored ID, whether Nothing or DBNull, has never been saved, so it
              ' is removed from the grid outright.
              If .DispatchOrderFileGrid.CurrentRow(False).Value(Fields.DispatchOrderFileGrid_Columns.DispatchOrderFileID) Is Nothing _
              OrElse .DispatchOrderFileGrid.CurrentRow(False).Value(Fields.DispatchOrderFileGrid_Columns.DispatchOrderFileID) Is DBNull.Value Then
                .DispatchOrderFileGrid.DeleteCurrentRow()
              Else
                ' Saved rows are only marked: the deleted flag is inverted, so a second press of
                ' the button restores the row.
                .DispatchOrderFileGrid.CurrentRow(False).Value(Fields.DispatchOrderFileGrid_Columns.COLUMN_ISDELETED) = Not .DispatchOrderFileGrid.CurrentRow(False).Value(Fields.DispatchOrderFileGrid_Columns.COLUMN_ISDELETED)
              End If

              ' The row is repainted to show the new deleted state, and the grid is marked dirty
              ' so the RefreshGrids_ handlers will rebind it next time.
              .DispatchOrderFileGrid.RepaintCurrentRow()
              .DispatchOrderFileGrid.IsDirty = True
              ' Reuses the change handler so validity and control permissions are recomputed after
              ' the delete or toggle.
              DispatchOrderFileGrid_GridChanged(.DispatchOrderFileGrid, .DispatchOrderFileGrid.CurrentRow(False))

            End If

        End Select

      End With

    End Sub

    ''' <summary>
    ''' Shows a file row's error text when its error button column is clicked while the row's error
    ''' flag is set; other clicks do nothing.
    ''' </summary>
    Friend Sub DispatchOrderFileGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)

      With _cfg.Fields

        ' Both conditions are required, so clicking the error column on a row without an error
        ' flag is ignored.
        If column.Equals(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORFLAG) Then

          ' An empty error text falls back to a generic message, so the user never sees a blank
          ' message box.
          If row.Value(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(row.Value(Fields.DispatchOrderFileGrid_Columns.COLUMN_ERRORTEXT), False)
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
          End If

        End If

      End With

    End Sub

  End Class

End Namespace
