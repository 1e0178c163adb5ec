' Runs the asset details screen: the button, grid, combo-box and key handlers reach the screen
' only through the shared _cfg configuration, reading and writing its fields, DataBinder, cached
' data and custom methods. Edits mark the DataBinder dirty and call Main_RefreshControlPermissions
' or AssetStorage_RefreshControlPermissions, which lock the rest of the application while unsaved
' changes exist. RefreshState takes a State snapshot from GetState and hides or disables controls
' from it. Tab refresh methods load each grid lazily, and the filter combo-box handlers bracket
' their work with TabFilterEventTally so nested grid refreshes are skipped. Saves and
' stored-procedure actions report failures in a message box and then reload through _cfg.Refresh,
' while handlers that catch exceptions end in SetAbortAndClose and ScreenCriticalError.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Asset.Details

  ''' <summary>
  ''' Holds no screen data of its own apart from _currentState. Every handler works through the
  ''' Configuration given to the constructor, and several handlers call back through
  ''' _cfg.BusinessLogic rather than Me, so they run on whichever BusinessLogic the configuration
  ''' exposes.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' The single link to the screen: fields, DataBinder, cached data, custom methods, refresh and
    ''' abort handling all hang off it, so it must be set before any handler runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced each time RefreshState runs to completion; a call skipped during a tab filter
    ''' refresh leaves the previous snapshot in place.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Exposes the last snapshot taken by RefreshState to other friend code on the screen.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Reloads through _cfg.Refresh on every tab change, whichever tab was chosen.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

    '█▀▀▀█▀█▀█▀▀▀█
    '█▀▀▀▀▀▀▀▀▀▀▀█
    '█           █
    '█           █
    '█▄▄▄▄▄▄▄▄▄▄▄█

    Public Sub EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        ' Chooses the dialog from the conveyor flags: when IsNotConveyor is true the
        ' SalesOrderLine_StockLayerStockLocationID editor opens, when IsConveyor is true the
        ' SalesOrderLine_WorkReq editor opens, and when neither flag is true nothing happens. Both
        ' dialogs close on save and are keyed by the current SalesOrderLineID.
        If .IsNotConveyor Then
          Dim rv As ScreenResult = App.MainForm.OpenDialog(
            GetType(Screens.SalesOrderLine_StockLayerStockLocationID.Editor.Configuration),
            New Screens.SalesOrderLine_StockLayerStockLocationID.Editor.SpawnParameters With {
            .IsCloseOnSave = True,
            .SalesOrderLineID = _cfg.fields.SalesOrderLineID
            })
          ' Reloads only when the screen has no unsaved edits, so the reload does not replace
          ' values the user has typed. The dialog result is not checked here, so a cancelled
          ' dialog also leads to a reload on a clean screen.
          If Not _cfg.DataBinder.IsDirty Then _cfg.Refresh()
        ElseIf .IsConveyor Then
          Dim rv As ScreenResult = App.MainForm.OpenDialog(
            GetType(Screens.SalesOrderLine_WorkReq.Editor.Configuration),
            New Screens.SalesOrderLine_WorkReq.Editor.SpawnParameters With {
            .IsCloseOnSave = True,
            .SalesOrderLineID = _cfg.fields.SalesOrderLineID
            })
          If Not _cfg.DataBinder.IsDirty Then _cfg.Refresh()
        End If
      End With

    End Sub

    Public Sub EDITSALESORDERLINE_ASSETSERIALNOBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        Dim rv As ScreenResult = App.MainForm.OpenDialog(
            GetType(Screens.SalesOrderLine_AssetSerialNo.Editor.Configuration),
            New Screens.SalesOrderLine_AssetSerialNo.Editor.SpawnParameters With {
              .SalesOrderLineID = _cfg.fields.SalesOrderLineID
              }
          )
        ' Reloads only when nothing is pending on this screen and the dialog either did not return
        ' Cancel or reported row-version validation. Example: dialog saved on a clean screen gives
        ' a reload; dialog cancelled without the row-version flag gives none; any dialog result on
        ' a dirty screen gives none.
        If Not _cfg.DataBinder.IsDirty AndAlso _
         (rv.Result <> DialogResult.Cancel OrElse rv.HasRowVersionValidation) Then
          _cfg.Refresh()
        End If
      End With

    End Sub

    Public Sub EDITASSET_TYPEUPDATEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        Dim rv As ScreenResult = App.MainForm.OpenDialog(
            GetType(Screens.Asset_TypeUpdate.Editor.Configuration),
            New Screens.Asset_TypeUpdate.Editor.SpawnParameters With {
              .AssetID = _cfg.fields.AssetID
              }
          )
        ' Same reload rule as the serial-number dialog, here after the asset type update dialog
        ' keyed by AssetID.
        If Not _cfg.DataBinder.IsDirty AndAlso _
         (rv.Result <> DialogResult.Cancel OrElse rv.HasRowVersionValidation) Then
          _cfg.Refresh()
        End If
      End With

    End Sub

    ''' <summary>
    ''' The Main_Edit buttons open related screens with OpenScreen rather than a dialog, so no
    ''' reload follows; each passes one ID field from the current asset, here
    ''' StockCageStockLocationID.
    ''' </summary>
    Public Sub MAIN_EDITSTOCKLOCATION_STOCKCAGEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        App.MainForm.OpenScreen(
          GetType(Screens.StockLocation_StockCage.Details.Configuration),
          New Screens.StockLocation_StockCage.Details.SpawnParameters With {
            .StockLocationID = _cfg.fields.StockCageStockLocationID
            },
          False
        )
      End With

    End Sub

    ''' <summary>
    ''' Opens the service contract linked to the current asset by ServiceContractID.
    ''' </summary>
    Public Sub MAIN_EDITSERVICECONTRACTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        App.MainForm.OpenScreen(
          GetType(Screens.ServiceContract.Details.Configuration),
          New Screens.ServiceContract.Details.SpawnParameters With {
            .ServiceContractID = _cfg.fields.ServiceContractID
            },
          False
        )
      End With

    End Sub

    ''' <summary>
    ''' Opens the handling unit stock location screen using HandlingUnitStockLocationID.
    ''' </summary>
    Public Sub MAIN_EDITSTOCKLOCATION_HANDLINGUNITBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        App.MainForm.OpenScreen(
          GetType(Screens.StockLocation_HandlingUnit.Details.Configuration),
          New Screens.StockLocation_HandlingUnit.Details.SpawnParameters With {
          .StockLocationID = _cfg.fields.HandlingUnitStockLocationID
          },
        False)
      End With

    End Sub

    ''' <summary>
    ''' Opens the dispatch pallet stock location screen using DispatchPalletStockLocationID.
    ''' </summary>
    Public Sub MAIN_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        App.MainForm.OpenScreen(
          GetType(Screens.StockLocation_DispatchPallet.Details.Configuration),
          New Screens.StockLocation_DispatchPallet.Details.SpawnParameters With {
          .StockLocationID = _cfg.fields.DispatchPalletStockLocationID
          },
        False)
      End With

    End Sub

    ''' <summary>
    ''' Opens the sales order on its sales order line tab using the screen's SalesOrderID, which the
    ''' audit trail filter handler keeps in step with the chosen line.
    ''' </summary>
    Public Sub SALESORDERLINE_AUDITTRAIL_EDITSALESORDERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        App.MainForm.OpenScreen(
          GetType(Screens.SalesOrder.Details.Configuration),
          New Screens.SalesOrder.Details.SpawnParameters With {
            .IsSalesOrderLineTab = True,
            .SalesOrderID = _cfg.fields.SalesOrderID
            },
          False
        )
      End With

    End Sub

    ''' <summary>
    ''' These four buttons delegate to _cfg.BusinessLogic methods, which do their own confirmation,
    ''' stored-procedure calls, error messages and reload.
    ''' </summary>
    Public Sub UndoApproveDestructionButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        _cfg.BusinessLogic.UndoApproveDestruction()
      End With

    End Sub

    Public Sub UndoDestroyButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        _cfg.BusinessLogic.UndoDestroy()
      End With

    End Sub

    Public Sub AssetStorage_AssetStorage_AddButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        _cfg.BusinessLogic.AssetStorage_Add()
      End With

    End Sub

    Public Sub AssetStorage_AssetStorage_EndButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.fields
        _cfg.BusinessLogic.AssetStorage_End()
      End With

    End Sub

    ''' <summary>
    ''' Maps function keys and Alt shortcuts to the save and cancel buttons of the two editable
    ''' tabs, Main and AssetStorage; on other tabs only F7 and F8 do anything. F12 and F11 only move
    ''' focus to the button, while Alt+S and Alt+C also invoke the click handler, and only when the
    ''' button's current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

      Try
        With _cfg
          ' F7 and F8 both move focus forward from the active control.
          If e.KeyCode = Keys.F7 Then ' F7
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F8 Then ' F8
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then ' F12 Save
            If .fields.Tabs.SelectedTab = "Main" Then
              _cfg.fields.MainSaveButton.Select()
            End If
            If .fields.Tabs.SelectedTab = "AssetStorage" Then
              _cfg.fields.AssetStorageSaveButton.Select()
            End If
          ElseIf e.Alt And e.KeyCode = Keys.S Then ' Alt + S
            ' The comparison with Keys.S is evaluated before And with the Alt flag. The Enabled
            ' check stops Alt+S from saving when Main_RefreshControlPermissions has hidden the
            ' button, for example while nothing is dirty or the serial number is missing.
            If .fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .fields.Tabs.SelectedTab = "Main" Then
              .fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
            ' On the AssetStorage tab the shortcut calls AssetStorageSaveButton_Click, which
            ' performs its own Enabled check again.
            If .fields.AssetStorageSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .fields.Tabs.SelectedTab = "AssetStorage" Then
              .fields.AssetStorageSaveButton.Select()
              .BusinessLogic.AssetStorageSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then ' F11 Cancel
            If .fields.Tabs.SelectedTab = "Main" Then
              _cfg.fields.MainCancelButton.Select()
            End If
            If .fields.Tabs.SelectedTab = "AssetStorage" Then
              _cfg.fields.AssetStorageCancelButton.Select()
            End If
          ElseIf e.Alt And e.KeyCode = Keys.C Then ' Alt + C
            If .fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .fields.Tabs.SelectedTab = "Main" Then
              .fields.MainCancelButton.Select()
              ' Both tabs route Alt+C to the same CancelButton_Click, which closes the screen in
              ' Add mode or reloads it otherwise.
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            If .fields.AssetStorageCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .fields.Tabs.SelectedTab = "AssetStorage" Then
              .fields.AssetStorageCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As ScreenDataException
        ' A ScreenDataException passes its parameter text and user message to SetAbortAndClose,
        ' any other exception is passed alone; the Finally then calls ScreenCriticalError only if
        ' the abort flag was set, so a normal run leaves the screen open.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    '█▀▀▀█▀█▀█▀▀▀█
    '█▀▀▀▀▀▀▀▀▀▀▀█
    '█           █
    '█           █
    '█▄▄▄▄▄▄▄▄▄▄▄█

    Public Sub RefreshGrids_SalesOrderLine_ByAssetIDTab(sender As Object, e As EventArgs)
      ' Initialises the grid on first use only. This tab has no filter, so unlike the other three
      ' refresh methods it never clears or hides its grid and does not consult the filter tally.
      If Not _cfg.fields.SalesOrderLine_ByAssetIDGrid.IsInitialised Then _
       _cfg.fields.SalesOrderLine_ByAssetIDGrid.Initialise()
      ' Reloads when the screen has not finished initialising, the grid holds edits, or its cached
      ' data is no longer valid; otherwise the rows already shown are kept. A reload also sets the
      ' grid's dependency permission back to Enabled.
      If Not _cfg.IsInitialised OrElse
       _cfg.fields.SalesOrderLine_ByAssetIDGrid.IsDirty OrElse
       Not SalesOrderLine_ByAssetIDGrid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_SalesOrderLine_ByAssetIDGrid()
        _cfg.fields.SalesOrderLine_ByAssetIDGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If
    End Sub

    Public Sub RefreshGrids_SalesOrderLine_AuditTrailTab(sender As Object, e As EventArgs)
      ' Returns at once while a screen-wide tab filter refresh runs or a filter handler holds the
      ' tally, so the grid loads once after the filter settles instead of once for each
      ' intermediate change.
      If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub
      ' With valid filters the grid is initialised if needed and reloaded under the same three
      ' conditions as the consignment tab; with invalid filters its rows are cleared and it is
      ' hidden through its dependency permission until the filters become valid again.
      If _cfg.DataBinder.SalesOrderLine_AuditTrailTabFilters_IsValid Then
        If Not _cfg.fields.SalesOrderLine_AuditTrailGrid.IsInitialised Then _
         _cfg.fields.SalesOrderLine_AuditTrailGrid.Initialise()
        If Not _cfg.IsInitialised OrElse
         _cfg.fields.SalesOrderLine_AuditTrailGrid.IsDirty OrElse
         Not SalesOrderLine_AuditTrailGrid_DATA.IsValid Then
          _cfg.DataBinder.Refresh_SalesOrderLine_AuditTrailGrid()
          _cfg.fields.SalesOrderLine_AuditTrailGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
      Else
        _cfg.fields.SalesOrderLine_AuditTrailGrid.Clear()
        _cfg.fields.SalesOrderLine_AuditTrailGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
      End If
    End Sub

    Public Sub RefreshGrids_MovementTab(sender As Object, e As EventArgs)
      ' Same guard, lazy initialisation, reload and hide rules as the audit trail tab, applied to
      ' the movement grid and its filters.
      If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub
      If _cfg.DataBinder.MovementTabFilters_IsValid Then
        If Not _cfg.fields.MovementGrid.IsInitialised Then _
         _cfg.fields.MovementGrid.Initialise()
        If Not _cfg.IsInitialised OrElse
         _cfg.fields.MovementGrid.IsDirty OrElse
         Not MovementGrid_DATA.IsValid Then
          _cfg.DataBinder.Refresh_MovementGrid()
          _cfg.fields.MovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
      Else
        _cfg.fields.MovementGrid.Clear()
        _cfg.fields.MovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
      End If
    End Sub

    Public Sub RefreshGrids_AssetStorageTab(sender As Object, e As EventArgs)
      ' Same guard as the other filtered tabs, so no state or data work happens while a filter
      ' change is in progress.
      If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub
      If _cfg.DataBinder.AssetStorageTabFilters_IsValid Then
        If Not _cfg.fields.AssetStorageGrid.IsInitialised Then _
         _cfg.fields.AssetStorageGrid.Initialise()
        ' Runs before the reload test so the grid and its columns take the current in-stock state
        ' each time the tab refreshes, whether or not the data is reloaded.
        _cfg.BusinessLogic.RefreshState_AssetStorageGrid()
        If Not _cfg.IsInitialised OrElse
         _cfg.fields.AssetStorageGrid.IsDirty OrElse
         Not AssetStorageGrid_DATA.IsValid Then
          _cfg.DataBinder.Refresh_AssetStorageGrid()
          _cfg.fields.AssetStorageGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
      Else
        _cfg.fields.AssetStorageGrid.Clear()
        _cfg.fields.AssetStorageGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
      End If
    End Sub

    '█▀▀▀█▀█▀█▀▀▀█
    '█▀▀▀▀▀▀▀▀▀▀▀█
    '█           █
    '█           █
    '█▄▄▄▄▄▄▄▄▄▄▄█

    Public Sub RefreshState_AssetStorageGrid()

      ' Resets the grid and three column permissions, then, when the state reports the selected
      ' filter line as not in stock or no line selected, disables the grid and its date columns
      ' and hides the delete button. Only the columns are applied here; the grid-level permission
      ' is applied by AssetStorage_RefreshControlPermissions.
      Try
        With _cfg.fields
          Dim state As State = GetState()

          ' Reset
          .AssetStorageGrid.ControlPermissions.ResetState()
          .AssetStorageGrid_Columns.DeleteButton.ControlPermissions.ResetState()
          .AssetStorageGrid_Columns.StartDate.ControlPermissions.ResetState()
          .AssetStorageGrid_Columns.EndDate.ControlPermissions.ResetState()

          ' Act
          If state.AssetStorage_SalesOrderLineIDFilter_IsNotInStock Then .AssetStorageGrid.ControlPermissions.StatePermissionType = PermissionType.Disabled
          ' The same flag drives all four changes, so the grid is either fully editable or locked
          ' with no delete column.
          If state.AssetStorage_SalesOrderLineIDFilter_IsNotInStock Then .AssetStorageGrid_Columns.StartDate.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If state.AssetStorage_SalesOrderLineIDFilter_IsNotInStock Then .AssetStorageGrid_Columns.EndDate.ControlPermissions.StatePermissionType = PermissionType.Disabled
          If state.AssetStorage_SalesOrderLineIDFilter_IsNotInStock Then .AssetStorageGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

          ' Update
          .AssetStorageGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
          .AssetStorageGrid_Columns.StartDate.ControlPermissions.ApplyPermissionType()
          .AssetStorageGrid_Columns.EndDate.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Recomputes the row's COLUMN_ISVALID flag after each change so AssetStorageGrid_IsValid can
    ''' scan stored flags instead of revalidating every row, then reruns the tab's permission logic,
    ''' which may show or hide Save. A Nothing row skips the flag update but still refreshes
    ''' permissions.
    ''' </summary>
    Public Sub AssetStorageGrid_GridChanged(sender As Object, row As GridRow)
      If Not row Is Nothing Then row.Value(Fields.AssetStorageGrid_Columns.COLUMN_ISVALID) = AssetStorageGrid_RowIsValid(row)
      AssetStorage_RefreshControlPermissions(UserInteractionType.Grid, _cfg.fields.AssetStorageGrid.Name)
    End Sub

    Public Sub AssetStorageGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.fields
        ' A row with neither AssetStorageID nor SalesOrderLineID is a fresh row; it takes the line
        ' chosen in the filter combo box so new storage records belong to the filtered sales order
        ' line. Rows already holding either value are left unchanged.
        If row.Value(Fields.AssetStorageGrid_Columns.AssetStorageID) Is Nothing AndAlso _
         row.Value(Fields.AssetStorageGrid_Columns.SalesOrderLineID) Is Nothing Then
          row.Value(Fields.AssetStorageGrid_Columns.SalesOrderLineID) = .AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValue
        End If
      End With
    End Sub

    Public Sub SalesOrderLine_ByAssetIDGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.fields
        Select Case buttonName
          Case "SALESORDERLINE_BYASSETIDGRID_DELETESALESORDERLINEBUTTON"
            ' Deletion is handed to CustomMethods; the result is kept in _cfg.CustomMethodResult
            ' and any user message is shown. An exception from the custom method is logged and the
            ' handler returns rather than letting it reach the caller.
            Try
              _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLine_ByAssetIDGrid_DeleteSalesOrderLineButton_Click(sender, row)
              If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Catch ex As Exception
              MainForm.LogCustomMethodException(ex)
              Exit Sub
            End Try

          Case "SALESORDERLINE_BYASSETIDGRID_EDITSALESORDERBUTTON"
            ' Each navigation case requires a SalesOrderLineID on the row even when the screen
            ' opened is keyed by another column, so a row without that ID ignores the button.
            If Not row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.SalesOrder.Details.Configuration),
                New Screens.SalesOrder.Details.SpawnParameters With {
                  .IsSalesOrderLineTab = True,
                  .SalesOrderID = row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderID)
                  },
                False
              )
            End If

          ' Opens the dispatch order taken from the row's DispatchOrderID on its sales order line
          ' tab.
          Case "SALESORDERLINE_BYASSETIDGRID_EDITDISPATCHORDERBUTTON"
            If Not row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.DispatchOrder.Details.Configuration),
                New Screens.DispatchOrder.Details.SpawnParameters With {
                  .DispatchOrderID = row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.DispatchOrderID),
                  .IsSalesOrderLineTab = True
                  },
                False
              )
            End If

          Case "SALESORDERLINE_BYASSETIDGRID_VIEWSALESORDERLINE_AUDITTRAILBUTTON"
            If Not row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderLineID) Is Nothing Then
              ' Configuration and SpawnParameters without a namespace resolve to this
              ' Asset.Details screen, so this opens another asset details screen for the row's
              ' asset, preset to the audit trail tab and filtered to the row's sales order line.
              App.MainForm.OpenScreen(
                GetType(Configuration),
                New SpawnParameters With {
                  .AssetID = row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.AssetID),
                  .IsSalesOrderLine_AuditTrailTab = True,
                  .SalesOrderLine_AuditTrail_SalesOrderLineID = row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.SalesOrderLineID)
                  },
                False
              )
            End If
        End Select
      End With

    End Sub

    Public Sub SalesOrderLine_AuditTrailGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.fields
        Select Case buttonName
          Case "SALESORDERLINE_AUDITTRAILGRID_EDITSALESORDERBUTTON"
            ' As in the consignment grid, each navigation case here is gated on the row's
            ' SalesOrderLineID while the target screen uses another column.
            If Not row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.SalesOrder.Details.Configuration),
                New Screens.SalesOrder.Details.SpawnParameters With {
                  .SalesOrderID = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderID)
                  },
                False
              )
            End If

          Case "SALESORDERLINE_AUDITTRAILGRID_EDITSERVICECONTRACTBUTTON"
            If Not row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.ServiceContract.Details.Configuration),
                New Screens.ServiceContract.Details.SpawnParameters With {
                  .ServiceContractID = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.ServiceContractID)
                  },
                False
              )
            End If

          Case "SALESORDERLINE_AUDITTRAILGRID_EDITDISPATCHORDERBUTTON"
            If Not row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.DispatchOrder.Details.Configuration),
                New Screens.DispatchOrder.Details.SpawnParameters With {
                  .DispatchOrderID = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.DispatchOrderID)
                  },
                False
              )
            End If

          Case "SALESORDERLINE_AUDITTRAILGRID_EDITASSETSERVICEITEM_NOTESBUTTON"
            If Not row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID) Is Nothing Then
              ' Unlike the other cases this opens a modal dialog for the row's AssetServiceItemID;
              ' afterwards the screen reloads when the dialog was not cancelled or reported
              ' row-version validation. No dirty check is made before this reload.
              Dim rv As ScreenResult = App.MainForm.OpenDialog(
                GetType(Screens.AssetServiceItem_Notes.Editor.Configuration),
                New Screens.AssetServiceItem_Notes.Editor.SpawnParameters With {
                  .AssetServiceItemID = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.AssetServiceItemID)
                  }
              )
              If rv.Result <> DialogResult.Cancel OrElse rv.HasRowVersionValidation Then
                _cfg.Refresh()
              End If
            End If

          Case "SALESORDERLINE_AUDITTRAILGRID_EDITDESTRUCTIONCERTIFICATEBUTTON"
            If Not row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.DestructionCertificate.Details.Configuration),
                New Screens.DestructionCertificate.Details.SpawnParameters With {
                  .DestructionCertificateID = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.DestructionCertificateID)
                  },
                False
              )
            End If

          Case "SALESORDERLINE_AUDITTRAILGRID_VIEWSALESORDERLINEFILEBUTTON"
            ' Viewing the line's file is handed to CustomMethods with the same message, logging
            ' and early-exit handling as the delete case in the consignment grid.
            Try
              _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLine_AuditTrailGrid_ViewSalesOrderLineFileButton_Click(sender, row)
              If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Catch ex As Exception
              MainForm.LogCustomMethodException(ex)
              Exit Sub
            End Try

          Case "SALESORDERLINE_AUDITTRAILGRID_VIEWFILEREFBUTTON"
            ' The file reference case has no SalesOrderLineID guard and passes the row's FileRefID
            ' column straight to ViewItem.
            With row
              MainFormHelpers.ViewItem(.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.FileRefID))
            End With

          Case "SALESORDERLINE_AUDITTRAILGRID_EDITREVERSEREPAIRPARENTASSETBUTTON"
            If Not row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID) Is Nothing Then
              ' The reverse-repair parent and child buttons both reopen this asset screen, for
              ' ReverseRepairParentAssetID and ReverseRepairChildAssetID respectively.
              App.MainForm.OpenScreen(
                GetType(Configuration),
                New SpawnParameters With {
                  .AssetID = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.ReverseRepairParentAssetID)
                  },
                False
              )
            End If

          Case "SALESORDERLINE_AUDITTRAILGRID_EDITREVERSEREPAIRCHILDASSETIDBUTTON"
            If Not row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Configuration),
                New SpawnParameters With {
                  .AssetID = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.ReverseRepairChildAssetID)
                  },
                False
              )
            End If

          Case "SALESORDERLINE_AUDITTRAILGRID_EDITREPATASSETACTIONBUTTON"
            If Not row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.RepatAssetAction.Details.Configuration),
                New Screens.RepatAssetAction.Details.SpawnParameters With {
                   .RepatAssetActionID = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.RepatAssetActionID)
                  },
                False
              )
            End If

        End Select
      End With

    End Sub

    Public Sub MovementGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.fields
        Select Case buttonName
          Case "MOVEMENTGRID_EDITSTOCKTAKEBUTTON"
            ' Each movement case is gated on the row's MovementID and opens a screen keyed by
            ' another column of the same row.
            If Not row.Value(Fields.MovementGrid_Columns.MovementID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.Stocktake.Details.Configuration),
                New Screens.Stocktake.Details.SpawnParameters With {
                  .StocktakeID = row.Value(Fields.MovementGrid_Columns.StocktakeID)
                  },
                False
              )
            End If

          Case "MOVEMENTGRID_EDITDISPATCHORDERBUTTON"
            If Not row.Value(Fields.MovementGrid_Columns.MovementID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.DispatchOrder.Details.Configuration),
                New Screens.DispatchOrder.Details.SpawnParameters With {
                  .DispatchOrderID = row.Value(Fields.MovementGrid_Columns.DispatchOrderID)
                  },
                False
              )
            End If

          Case "MOVEMENTGRID_EDITCHARGEABLEDISPATCHORDERBUTTON"
            ' Opens the same dispatch order screen type as the previous case, but for
            ' ChargeableDispatchOrderID.
            If Not row.Value(Fields.MovementGrid_Columns.MovementID) Is Nothing Then
              App.MainForm.OpenScreen(
                GetType(Screens.DispatchOrder.Details.Configuration),
                New Screens.DispatchOrder.Details.SpawnParameters With {
                  .DispatchOrderID = row.Value(Fields.MovementGrid_Columns.ChargeableDispatchOrderID)
                  },
                False
              )
            End If
        End Select
      End With
    End Sub

    Public Sub AssetStorageGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.fields
        Select Case buttonName
          Case "ASSETSTORAGEGRID_DELETEBUTTON"
            ' Three outcomes for the current row: a row that is not newly added yet has no
            ' AssetStorageID is refused with a message and the handler exits; a row whose
            ' AssetStorageID is Nothing or DBNull is removed from the grid outright; a stored row
            ' only has COLUMN_ISDELETED toggled, so a second click removes the mark. Example: a
            ' saved row with ID 42 flips ISDELETED from False to True and stays visible until the
            ' grid is saved.
            If Not .AssetStorageGrid.CurrentRow.IsAdded AndAlso .AssetStorageGrid.CurrentRow.Value(Fields.AssetStorageGrid_Columns.AssetStorageID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
              Exit Sub
            ElseIf .AssetStorageGrid.CurrentRow.Value(Fields.AssetStorageGrid_Columns.AssetStorageID) Is Nothing OrElse .AssetStorageGrid.CurrentRow.Value(Fields.AssetStorageGrid_Columns.AssetStorageID) Is System.DBNull.Value Then
              .AssetStorageGrid.DeleteCurrentRow()
            Else
              .AssetStorageGrid.CurrentRow.Value(Fields.AssetStorageGrid_Columns.COLUMN_ISDELETED) = Not .AssetStorageGrid.CurrentRow.Value(Fields.AssetStorageGrid_Columns.COLUMN_ISDELETED)
            End If
            ' After a removal or toggle the row is repainted, the grid flagged dirty, and
            ' GridChanged rerun so the validity flag and the tab's save and cancel buttons follow
            ' the new state; the refused case returns before reaching here.
            .AssetStorageGrid.RepaintCurrentRow()
            .AssetStorageGrid.IsDirty = True
            AssetStorageGrid_GridChanged(.AssetStorageGrid, .AssetStorageGrid.CurrentRow)
        End Select
      End With
    End Sub

    Friend Sub AssetStorageGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
      With _cfg.fields
        ' Acts only on the error-button column of a row whose COLUMN_ERRORFLAG is true; the stored
        ' error text is shown, or a fixed fallback message when that text is empty.
        If column.Equals(Fields.AssetStorageGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.AssetStorageGrid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(Fields.AssetStorageGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.AssetStorageGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    Friend Sub SalesOrderLine_ByAssetIDGrid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.fields
        ' Runs the first dropdown item's action only if that item may run: Enabled, or Disabled
        ' while being neither a data action nor modal. AndAlso binds tighter than OrElse, so the
        ' last three tests form one group. Example: Disabled with IsDataAction False and IsModal
        ' False still opens the sales order; Disabled with IsDataAction True does nothing.
        If .SalesOrderLine_ByAssetIDGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
           .SalesOrderLine_ByAssetIDGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso
           Not .SalesOrderLine_ByAssetIDGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso
           Not .SalesOrderLine_ByAssetIDGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal Then
          SalesOrderLine_ByAssetIDGrid_ButtonClick(sender, "SALESORDERLINE_BYASSETIDGRID_EDITSALESORDERBUTTON", row)
        End If
      End With
    End Sub

    Friend Sub SalesOrderLine_AuditTrailGrid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.fields
        ' Uses the dropdown item at position 5 with the same permission grouping; the parentheses
        ' make that whole test hold together with the row's HasSalesOrderLineFileID value, so rows
        ' without it ignore double-clicks.
        If (.SalesOrderLine_AuditTrailGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
           .SalesOrderLine_AuditTrailGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso
           Not .SalesOrderLine_AuditTrailGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).IsDataAction AndAlso
           Not .SalesOrderLine_AuditTrailGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.IsModal) AndAlso
           row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.HasSalesOrderLineFileID) Then
          SalesOrderLine_AuditTrailGrid_ButtonClick(sender, "SALESORDERLINE_AUDITTRAILGRID_VIEWSALESORDERLINEFILEBUTTON", row)
        End If
      End With
    End Sub

    Friend Sub MovementGrid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.fields
        ' Same grouped permission test on the first movement dropdown item, combined with the
        ' row's HasStocktakeID value before the stocktake screen is opened.
        If (.MovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
           .MovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso
           Not .MovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso
           Not .MovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) AndAlso
           row.Value(Fields.MovementGrid_Columns.HasStocktakeID) Then
          MovementGrid_ButtonClick(sender, "MOVEMENTGRID_EDITSTOCKTAKEBUTTON", row)
        End If
      End With
    End Sub

    Public Sub SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' The tally is raised before any field changes so the RefreshGrids methods exit early if
          ' events fire meanwhile. Clearing the cached audit trail item and lowering the tally
          ' lets the explicit refresh below load the grid once for the new filter, and
          ' RefreshState then updates the buttons tied to this filter.
          _cfg.TabFilterEventTally.Increment()
          WFSV.IsSuppressEvents = True
          If .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue IsNot Nothing Then
            ' Looks up the chosen line in SalesOrderLine_SimpleList and copies its SALESORDERID
            ' into the screen's SalesOrderID; clearing the filter clears SalesOrderID too.
            ' IsSuppressEvents is on while the field is written.
            .SalesOrderID = APSV.DataLayer.SalesOrderLine_SimpleList.Get(Nothing, .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(SalesOrderLine_SimpleList.Fields.SALESORDERID)
          Else
            .SalesOrderID = Nothing
          End If
          WFSV.IsSuppressEvents = False
          SalesOrderLine_AuditTrailGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_SalesOrderLine_AuditTrailTab(sender, e)
          RefreshState()
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Resetting IsSuppressEvents here as well means an exception thrown between setting it and
        ' the normal reset does not leave it True.
        WFSV.IsSuppressEvents = False
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub Movement_SalesOrderLineIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          _cfg.TabFilterEventTally.Increment()
          ' Same tally bracket as the audit trail filter, but with no lookup and no RefreshState
          ' call, since GetState reads no value from the movement filter.
          MovementGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_MovementTab(sender, e)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub AssetStorage_SalesOrderLineIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          _cfg.TabFilterEventTally.Increment()
          AssetStorageGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_AssetStorageTab(sender, e)
          ' RefreshState is needed afterwards because the in-stock status of the selected line
          ' decides whether the Add and End buttons show and whether the grid can be edited.
          RefreshState()
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub AssetTypeID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' The model list depends on the type, so the previous model choice is cleared first.
          ' With no type the model combo box is only disabled and keeps its old items.
          .AssetModelIDComboBox.SelectedValue = Nothing
          If Not .AssetTypeID Is Nothing Then
            .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            ' Loads the models for the chosen type into SCREENDATA's cache item; the third
            ' argument is True when AssetID is Nothing. A failed load throws ScreenDataException,
            ' which the catch below turns into an abort of the screen.
            SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeID, .AssetID Is Nothing)
            If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM)
            ' The combo box is filled with IsSuppressEvents set, and the flag is cleared once the
            ' list is in place.
            WFSV.IsSuppressEvents = True
            .AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
            WFSV.IsSuppressEvents = False
          Else
            .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub BadgeClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' Any change to this field marks the screen dirty and recalculates the Main tab buttons;
          ' the first such change after a clean state switches the application into its modal
          ' state.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.NonGrid, Nothing)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub LabelClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' Same dirty marking and button recalculation as the badge client combo box.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.NonGrid, Nothing)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub ManufacturerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' Same dirty marking and button recalculation as the badge client combo box.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.NonGrid, Nothing)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub ManufacturerSerialNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' Each keystroke marks the screen dirty and recalculates the Main tab buttons; the modal
          ' switch only happens on the first one.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.NonGrid, Nothing)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub ManufactureYearComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' Same dirty marking and button recalculation as the other Main tab fields.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.NonGrid, Nothing)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub ModuleSerialNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' Same dirty marking and button recalculation as the other Main tab fields.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.NonGrid, Nothing)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub AssetModelIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          If Not .AssetModelIDComboBox.SelectedValue Is Nothing Then
            ' Reads HASMODULESERIALNO for the chosen model from AssetModel_SimpleList; with no
            ' model selected the flag becomes False.
            .HasModuleSerialNo = APSV.DataLayer.AssetModel_SimpleList.Get(.AssetModelIDComboBox.SelectedValue, Nothing, False).GetSingleValue(Of Boolean)(AssetModel_SimpleList.Fields.HASMODULESERIALNO)
          Else
            .HasModuleSerialNo = False
          End If
          ' Calls the HasModuleSerialNo handler directly so the module serial box is emptied when
          ' the new model has none, then marks dirty, recalculates buttons and reruns
          ' RefreshState, which disables the box through the HasNoModuleSerialNo state.
          HasModuleSerialNo_TextChanged(sender, e)
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.NonGrid, Nothing)
          RefreshState()
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub HasModuleSerialNo_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.fields
          ' Not binds looser than the comparison, so the module serial number is cleared whenever
          ' the flag is not True.
          If Not .HasModuleSerialNo = True Then
            .ModuleSerialNoTextBox.Value = Nothing
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType,
        Optional ByVal gridName As String = Nothing)

      ' Static local kept between calls on this instance and separate from the one in
      ' AssetStorage_RefreshControlPermissions; it starts False, so the modal block runs only when
      ' isDirty changes. Example: the first edit gives True against False and the lock is applied
      ' once; later edits while still dirty skip the block; returning to clean releases it.
      Static previousIsDirty As Boolean
      Dim permissionTypeModal As PermissionType
      Dim permissionTypeNoneModal As PermissionType

      With _cfg.fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True
        ' Validity for the Main tab comes only from Main_IsValid, which requires an asset serial
        ' number.
        If Not Main_IsValid() Then isValid = False

        ' manage modal state   
        If isDirty <> previousIsDirty Then
          previousIsDirty = isDirty
          ' While dirty the main form is modal: other windows and both menus are disabled, every
          ' tab but Main is disabled and the navigation buttons are hidden, so the user has to
          ' save or cancel before leaving. When clean again all of these return to Enabled.
          App.MainForm.IsModal = isDirty
          If isDirty Then
            permissionTypeModal = PermissionType.Disabled
            permissionTypeNoneModal = PermissionType.Hidden
          Else
            permissionTypeModal = PermissionType.Enabled
            permissionTypeNoneModal = PermissionType.Enabled
          End If

          ' manage main menu state
          App.MainForm.SetNonActiveWindows(permissionTypeModal)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionTypeModal
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionTypeModal

          ' manage tab modal state, excluding the Main tab
          SetScreenTabModalPermissionType("Main", permissionTypeModal)

          ' manage button modal states
          .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .UndoApproveDestructionButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .UndoDestroyButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .EditSalesOrderLine_AssetSerialNoButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .EditAsset_TypeUpdateButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .Main_EditStockLocation_StockCageButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .Main_EditServiceContractButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .Main_EditStockLocation_HandlingUnitButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .Main_EditStockLocation_DispatchPalletButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
        End If

        ' manage button states
        ' note: this screen uses the IsValid functions to set the save button state
        If isDirty AndAlso isValid Then
          ' Save shows only when there is something to save and it passes validation; it is
          ' hidden, not disabled, otherwise.
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
        If isDirty OrElse .AssetID Is Nothing Then
          ' Cancel also shows for a new asset with AssetID Nothing even when clean, so an unsaved
          ' add can always be abandoned.
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

      End With

    End Sub

    Public Sub AssetStorage_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType,
        Optional ByVal gridName As String = Nothing)

      Static previousIsDirty As Boolean
      Dim permissionTypeModal As PermissionType
      Dim permissionTypeNoneModal As PermissionType

      With _cfg.fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        ' the screen counts as dirty when the child grid is dirty
        If _cfg.fields.AssetStorageGrid.IsDirty Then isDirty = True
        ' The tab counts as dirty if either the DataBinder or the storage grid holds edits, and
        ' validity comes from AssetStorageGrid_IsValid rather than Main_IsValid.
        Dim isValid As Boolean = True
        If Not AssetStorageGrid_IsValid() Then isValid = False

        ' manage modal state   
        If isDirty <> previousIsDirty Then
          previousIsDirty = isDirty
          App.MainForm.IsModal = isDirty
          If isDirty Then
            permissionTypeModal = PermissionType.Disabled
            permissionTypeNoneModal = PermissionType.Hidden
          Else
            permissionTypeModal = PermissionType.Enabled
            permissionTypeNoneModal = PermissionType.Enabled
          End If

          ' manage main menu state
          App.MainForm.SetNonActiveWindows(permissionTypeModal)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionTypeModal
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionTypeModal

          ' manage tab modal state, excluding the AssetStorage tab
          SetScreenTabModalPermissionType("AssetStorage", permissionTypeModal)

          ' manage button modal states
          .AssetStorage_SalesOrderLineIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionTypeModal
          ' Here the line filter combo box is disabled together with the menus so the filter
          ' cannot change while grid edits are pending; the Main tab's navigation buttons are not
          ' part of this list.
          .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .UndoApproveDestructionButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .UndoDestroyButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .EditSalesOrderLine_AssetSerialNoButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .EditAsset_TypeUpdateButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .AssetStorage_AssetStorage_AddButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
          .AssetStorage_AssetStorage_EndButton.ControlPermissions.ModalPermissionType = permissionTypeNoneModal
        End If

        ' manage button states
        ' note: this screen uses the IsValid functions to set the save button state
        If isDirty AndAlso isValid Then
          ' Same save and cancel visibility rules as the Main tab, using the combined grid and
          ' DataBinder dirty state.
          .AssetStorageSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .AssetStorageSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
        If isDirty OrElse .AssetID Is Nothing Then
          .AssetStorageCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .AssetStorageCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
        ' apply permissions to the child grid
        .AssetStorageGrid.ApplyPermissionType()
      End With

    End Sub

    Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
      With _cfg.fields
        ' The exclude argument names the tab that stays usable; each comparison is against a
        ' literal tab name, so a caller passing any other string changes all five tabs.
        If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "SalesOrderLine_ByAssetID" Then .SalesOrderLine_ByAssetIDTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "SalesOrderLine_AuditTrail" Then .SalesOrderLine_AuditTrailTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "Movement" Then .MovementTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "AssetStorage" Then .AssetStorageTab.ControlPermissions.ModalPermissionType = permissionType
      End With
    End Sub

    Public Function Main_IsValid() As Boolean

      ' Assigning the function name sets the default result of True; the early Return gives False
      ' when the asset serial number box has no value.
      Main_IsValid = True
      If _cfg.fields.AssetSerialNoTextBox.Value Is Nothing Then Return False

    End Function

    Public Function AssetStorageGrid_IsValid() As Boolean

      With _cfg.fields
        ' A hidden grid or one with no data counts as valid, so it never holds back the Save
        ' button.
        If .AssetStorageGrid.ControlPermissions.CurrentPermissionType = PermissionType.Hidden OrElse .AssetStorageGrid.Data Is Nothing Then Return True
        ' Rows whose stored COLUMN_ISVALID flag is False count as invalid; those flags are written
        ' by AssetStorageGrid_GridChanged.
        Dim hasInvalidRows As Boolean = (From row In .AssetStorageGrid.Data Where Not row.Field(Of Nullable(Of Boolean))(Fields.AssetStorageGrid_Columns.COLUMN_ISVALID.ColumnName)).Any
        ' When no stored flag is False but the grid is dirty, the result rests on
        ' AssetStorageGrid_RowIsValid for the row returned by CurrentRow(True).
        If Not hasInvalidRows AndAlso .AssetStorageGrid.IsDirty Then Return AssetStorageGrid_RowIsValid(.AssetStorageGrid.CurrentRow(True))
        Return Not hasInvalidRows
      End With
    End Function

    Public Function AssetStorageGrid_RowIsValid(row As GridRow) As Boolean
      With _cfg.fields
        ' Rules in order: no row is invalid; a row marked deleted is valid whatever it holds; a
        ' row without StartDate is invalid; anything else is valid. Values are read through
        ' ValidationValue. Example: a new row with only an EndDate fails, but marking it deleted
        ' makes it pass.
        If row Is Nothing Then Return False
        If CBool(row.ValidationValue(Fields.AssetStorageGrid_Columns.COLUMN_ISDELETED)) Then Return True
        If row.ValidationValue(Fields.AssetStorageGrid_Columns.StartDate) Is Nothing Then Return False
        Return True
      End With
    End Function

    Protected Function GetState() As State
      With _cfg.fields
        ' Arguments are positional and must stay in the order of State's constructor. The
        ' asset-storage filter value is True when no line is selected or the selected row's
        ' ISINSTOCK matches False, and the field flags are compared through
        ' GeneralHelpers.ExactMatch.
        Return New State(
        .AssetID Is Nothing,
        .AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.AssetStorage_SalesOrderLineIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(SalesOrderLine_SimpleList.Fields.ISINSTOCK), False),
        .AssetID IsNot Nothing,
        .DispatchPalletStockLocationID Is Nothing,
        GeneralHelpers.ExactMatch(.HasModuleSerialNo, False),
        .ServiceContractID Is Nothing,
        .StockCageStockLocationID Is Nothing,
        GeneralHelpers.ExactMatch(.IsDestructionLocked, True),
        GeneralHelpers.ExactMatch(.IsAllInStock, False),
        GeneralHelpers.ExactMatch(.IsDestroyed, False),
        GeneralHelpers.ExactMatch(.IsDestructionApproved, False),
        GeneralHelpers.ExactMatch(.IsInHandlingUnit, False),
        .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue Is Nothing)
      End With
    End Function

    Public Sub RefreshState()

      Try
        ' Skipped entirely while a tab filter refresh is in progress, leaving _currentState and
        ' every control permission as they were.
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

        ' Pre-set
        With _cfg.fields
          ' Steps: snapshot the state, reset each controlled permission, set StatePermissionType
          ' where a flag calls for it, then apply. Since the act step only writes Disabled or
          ' Hidden after a reset, several conditions on one control combine as OR: any true flag
          ' hides it.
          _currentState = GetState()
          .MainTab.ControlPermissions.ResetState()
          .SalesOrderLine_ByAssetIDTab.ControlPermissions.ResetState()
          .SalesOrderLine_AuditTrailTab.ControlPermissions.ResetState()
          .MovementTab.ControlPermissions.ResetState()
          .AssetStorageTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .SalesOrderLine_ByAssetIDTab.Name Then .SalesOrderLine_ByAssetIDTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .SalesOrderLine_AuditTrailTab.Name Then .SalesOrderLine_AuditTrailTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .MovementTab.Name Then .MovementTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .AssetStorageTab.Name Then .AssetStorageTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .AssetStorageTab.Name Then .AssetStorageSaveButton.ControlPermissions.ResetState()
          .ModuleSerialNoTextBox.ControlPermissions.ResetState()
          .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ResetState()
          .UndoApproveDestructionButton.ControlPermissions.ResetState()
          .UndoDestroyButton.ControlPermissions.ResetState()
          .EditSalesOrderLine_AssetSerialNoButton.ControlPermissions.ResetState()
          .EditAsset_TypeUpdateButton.ControlPermissions.ResetState()
          .Main_EditStockLocation_StockCageButton.ControlPermissions.ResetState()
          .Main_EditServiceContractButton.ControlPermissions.ResetState()
          .Main_EditStockLocation_HandlingUnitButton.ControlPermissions.ResetState()
          .Main_EditStockLocation_DispatchPalletButton.ControlPermissions.ResetState()
          .SalesOrderLine_AuditTrail_EditSalesOrderButton.ControlPermissions.ResetState()
          .AssetStorage_AssetStorage_AddButton.ControlPermissions.ResetState()
          .AssetStorage_AssetStorage_EndButton.ControlPermissions.ResetState()

          ' Define
          If _currentState.HasNoModuleSerialNo Then .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

          ' Act
          ' individual control states
          If _currentState.Add Then
            ' A tab hidden in Add state would leave the user on an invisible page, so if that tab
            ' is selected the default tab is chosen instead.
            .SalesOrderLine_ByAssetIDTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
            If .Tabs.SelectedTab = .SalesOrderLine_ByAssetIDTab.Name Then .Tabs.SelectDefaultTab()
          End If
          If _currentState.Add Then
            .SalesOrderLine_AuditTrailTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
            If .Tabs.SelectedTab = .SalesOrderLine_AuditTrailTab.Name Then .Tabs.SelectDefaultTab()
          End If
          If _currentState.Add Then
            .MovementTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
            If .Tabs.SelectedTab = .MovementTab.Name Then .Tabs.SelectDefaultTab()
          End If
          If _currentState.Add Then
            .AssetStorageTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
            If .Tabs.SelectedTab = .AssetStorageTab.Name Then .Tabs.SelectDefaultTab()
            ' This check runs after SelectDefaultTab, so it only hides the save button if the
            ' AssetStorage tab is still selected.
            If .Tabs.SelectedTab = .AssetStorageTab.Name Then .AssetStorageSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          End If
          If _currentState.Add Then .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          ' Example: with IsNotAllInStock True the stock location button is hidden even outside
          ' Add state; with both flags False it keeps whatever its other permission types produce.
          If _currentState.IsNotAllInStock Then .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.Add Then .UndoApproveDestructionButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotDestructionApproved Then .UndoApproveDestructionButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.Add Then .UndoDestroyButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          ' Undo Destroy can only show for an existing asset that is destroyed and not
          ' destruction-locked; any one of the three flags hides it.
          If _currentState.IsDestructionLocked Then .UndoDestroyButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotDestroyed Then .UndoDestroyButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.Add Then .EditSalesOrderLine_AssetSerialNoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotAllInStock Then .EditSalesOrderLine_AssetSerialNoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.Add Then .EditAsset_TypeUpdateButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          ' The type update button is hidden in Add state, when destruction is locked, or when not
          ' all is in stock.
          If _currentState.IsDestructionLocked Then .EditAsset_TypeUpdateButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotAllInStock Then .EditAsset_TypeUpdateButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.HasNoStockCageStockLocationID Then .Main_EditStockLocation_StockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotAllInStock Then .Main_EditStockLocation_StockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.HasNoServiceContractID Then .Main_EditServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.IsNotInHandlingUnit Then .Main_EditStockLocation_HandlingUnitButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.HasNoDispatchPalletStockLocationID Then .Main_EditStockLocation_DispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.SalesOrderLine_AuditTrail_HasNoSalesOrderLineIDFilter Then .SalesOrderLine_AuditTrail_EditSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          ' Add and End follow the selected storage filter line: no selection or a line not in
          ' stock hides both.
          If _currentState.AssetStorage_SalesOrderLineIDFilter_IsNotInStock Then .AssetStorage_AssetStorage_AddButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.AssetStorage_SalesOrderLineIDFilter_IsNotInStock Then .AssetStorage_AssetStorage_EndButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

          ' Update
          .ModuleSerialNoTextBox.ControlPermissions.ApplyPermissionType()
          .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ApplyPermissionType()
          .UndoApproveDestructionButton.ControlPermissions.ApplyPermissionType()
          .UndoDestroyButton.ControlPermissions.ApplyPermissionType()
          .EditSalesOrderLine_AssetSerialNoButton.ControlPermissions.ApplyPermissionType()
          .EditAsset_TypeUpdateButton.ControlPermissions.ApplyPermissionType()
          .Main_EditStockLocation_StockCageButton.ControlPermissions.ApplyPermissionType()
          .Main_EditServiceContractButton.ControlPermissions.ApplyPermissionType()
          .Main_EditStockLocation_HandlingUnitButton.ControlPermissions.ApplyPermissionType()
          .Main_EditStockLocation_DispatchPalletButton.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_AuditTrail_EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
          .AssetStorage_AssetStorage_AddButton.ControlPermissions.ApplyPermissionType()
          .AssetStorage_AssetStorage_EndButton.ControlPermissions.ApplyPermissionType()
          ' page
          .MainTab.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_ByAssetIDTab.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_AuditTrailTab.ControlPermissions.ApplyPermissionType()
          .MovementTab.ControlPermissions.ApplyPermissionType()
          .AssetStorageTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .SalesOrderLine_ByAssetIDTab.Name Then .SalesOrderLine_ByAssetIDTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .SalesOrderLine_AuditTrailTab.Name Then .SalesOrderLine_AuditTrailTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .MovementTab.Name Then .MovementTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .AssetStorageTab.Name Then .AssetStorageTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .AssetStorageTab.Name Then .AssetStorageSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    '█▀▀▀█▀█▀█▀▀▀█
    '█▀▀▀▀▀▀▀▀▀▀▀█
    '█           █
    '█           █
    '█▄▄▄▄▄▄▄▄▄▄▄█

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      Dim unitOfWorkOK As Boolean = True
      Dim isDirty As Boolean = False
      ' Saves only when the button is Enabled and DataBinder.Main_PreSave passes; the custom
      ' Main_PreSave then runs, and an unsuccessful result or an exception stops the save before
      ' any data is written.
      If _cfg.fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then
        ' do any pre-save processing first
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
          ' if the custom pre-save fails, abort
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Exit Sub
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try

        ' do the data save
        Dim main_isDirty As Boolean = _cfg.DataBinder.Main_Save()
        ' A True result from Main_Save means something was written; only then are the line totals
        ' recalculated and the screen reloaded. Example: Main_Save returns False, so there is no
        ' totals call and no refresh.
        If main_isDirty Then isDirty = True

        ' recalculate the sales order line totals
        If isDirty Then _cfg.BusinessLogic.SalesOrderLine_CalcTotals()

        ' repaint the screen if necessary
        If main_isDirty And unitOfWorkOK Then _cfg.Refresh()

      End If

    End Sub

    Public Sub AssetStorageSaveButton_Click(sender As Object, e As EventArgs)

      Dim unitOfWorkOK As Boolean = True
      Dim gridDataOK As Boolean = True
      With _cfg.fields
        ' Runs only when the save button is Enabled, which AssetStorage_RefreshControlPermissions
        ' allows only for dirty, valid grid data.
        If .AssetStorageSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
          If unitOfWorkOK Then
            If gridDataOK Then
              ' save the grid (false if any row fails its data checks)
              gridDataOK = _cfg.DataBinder.AssetStorageGrid_Save()
            End If
            ' set the error message if some rows have failed, otherwise clear it
            If .AssetStorageGrid.IsPartialSuccess Then
            End If
            ' The message counts failed rows from ErrorCount; with 2 failures it begins "2
            ' record(s) could not be saved". A save with no errors clears the message.
            If .AssetStorageGrid.HasError Then
              .AssetStorageGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .AssetStorageGrid.ErrorCount)
            Else
              .AssetStorageGrid.SaveErrorMessage = Nothing
            End If
          End If
          ' When every row saved, the whole screen reloads; when some failed, only the storage
          ' grid reloads and the error message is shown so the user can open each red error icon.
          If unitOfWorkOK And gridDataOK Then
            ' repaint the grids if necessary
            _cfg.Refresh()
          ElseIf unitOfWorkOK Then
            ' repaint the grids if necessary
            _cfg.DataBinder.Refresh_AssetStorageGrid()
            If .AssetStorageGrid.HasError Then MessageBoxHelper.ShowOK(.AssetStorageGrid.SaveErrorMessage)
          End If
        End If
      End With

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      With _cfg.fields
        ' AssetID Nothing marks Add mode. Clearing IsDirty before Main_RefreshControlPermissions
        ' lets that call see a change back to clean, so the lock on windows, menus and tabs is
        ' released before the screen closes.
        If .AssetID Is Nothing Then
          ' if Add mode close screen out otherwise reload the data
          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(UserInteractionType.Cancel)
          RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
        Else
          ' reset the grid's updated, added and error counts before reloading
          .AssetStorageGrid.ResetCounts()
          ' For an existing asset the grid's counters are reset and the screen reloads, replacing
          ' unsaved edits with the stored data.
          _cfg.Refresh()
        End If
      End With

    End Sub

    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

      With _cfg.fields
        ' Deletes only after a Yes answer; the screen closes only when DataBinder.Delete returns
        ' True and stays open otherwise.
        If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
          If _cfg.DataBinder.Delete() Then RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
        End If
      End With

    End Sub

    '█▀▀▀█▀█▀█▀▀▀█
    '█▀▀▀▀▀▀▀▀▀▀▀█
    '█           █
    '█           █
    '█▄▄▄▄▄▄▄▄▄▄▄█

    Friend Sub AssetStorageGrid_Leave(sender As Object, e As EventArgs)
      With _cfg.fields
        ' A new row that fails AssetStorageGrid_RowIsValid, such as one with no StartDate, is
        ' removed when focus leaves the grid, so an abandoned row does not keep the grid invalid
        ' and Save hidden.
        If .AssetStorageGrid.CurrentRow IsNot Nothing AndAlso .AssetStorageGrid.CurrentRow.IsNewRow AndAlso Not AssetStorageGrid_RowIsValid(.AssetStorageGrid.CurrentRow) Then .AssetStorageGrid.DeleteCurrentRow()
      End With
    End Sub

    '█▀▀▀█▀█▀█▀▀▀█
    '█▀▀▀▀▀▀▀▀▀▀▀█
    '█           █
    '█           █
    '█▄▄▄▄▄▄▄▄▄▄▄█

    Friend Sub ApplyTrafficLight()
      With _cfg.fields
        ' Each of the three text boxes is reset to the None colours first, so a box whose
        ' traffic-light ID is now Nothing loses the colours of a previous record; a present ID
        ' then sets both foreground and read-only background, and the box's permissions are
        ' reapplied.
        .AssetMatchTypeNameTextBox.ForeColor = Nothing
        .AssetMatchTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(GALROREN.Common.DAL.Constants.Enums.TrafficLight.None)
        If .AssetMatchTypeTrafficLightID IsNot Nothing Then
          .AssetMatchTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.AssetMatchTypeTrafficLightID)
          .AssetMatchTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.AssetMatchTypeTrafficLightID)
        End If
        .AssetMatchTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        .AssetStatusNameTextBox.ForeColor = Nothing
        .AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(GALROREN.Common.DAL.Constants.Enums.TrafficLight.None)
        If .TrafficLightID IsNot Nothing Then
          .AssetStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID)
          .AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID)
        End If
        .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .WorkflowTypeNameTextBox.ForeColor = Nothing
        .WorkflowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(GALROREN.Common.DAL.Constants.Enums.TrafficLight.None)
        If .WorkflowTypeTrafficLightID IsNot Nothing Then
          .WorkflowTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.WorkflowTypeTrafficLightID)
          .WorkflowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.WorkflowTypeTrafficLightID)
        End If
        .WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Friend Sub ApplyTabCount()
      With _cfg.fields
        If .AssetID IsNot Nothing Then
          ' Tab captions show counts from SCREENDATA.CacheItem only for an existing asset; a new
          ' asset gets the plain captions. Example: a SALESORDERLINECOUNT of 3 gives "Consignment
          ' Orders (3)".
          .Tabs.SetCaption("SalesOrderLine_ByAssetID", "Consignment Orders (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Asset_Editor.Fields.SALESORDERLINECOUNT) & ")")
          .Tabs.SetCaption("Movement", "Asset Movements (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Asset_Editor.Fields.MOVEMENTCOUNT) & ")")
          .Tabs.SetCaption("AssetStorage", "Asset Storage (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Asset_Editor.Fields.ASSETSTORAGECOUNT) & ")")
        Else
          .Tabs.SetCaption("SalesOrderLine_ByAssetID", "Consignment Orders")
          .Tabs.SetCaption("Movement", "Asset Movements")
          .Tabs.SetCaption("AssetStorage", "Asset Storage")
        End If
      End With
    End Sub

    Friend Function AssetStorage_Add() As Boolean
      With _cfg.fields
        ' Refuses with a message and returns False when no SalesOrderLineID is set. Otherwise runs
        ' the AssetStorage_Add procedure for that line; on failure non-validation errors are
        ' logged and the user message is shown. The screen reloads whether or not the call
        ' succeeded, and the return value reports success.
        If .SalesOrderLineID Is Nothing Then
          MessageBoxHelper.ShowOK("SalesOrderLineID Is Nothing")
          Return False
        End If
        Dim rv As Boolean = True
        Dim procResult As ProcResult = APSV.DataLayer.AssetStorage_Add.Execute(
        .SalesOrderLineID,
         Nothing, Nothing, Nothing)
        If Not procResult.Success Then
          rv = False
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)
          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
        End If
        _cfg.Refresh()
        Return rv
      End With
    End Function

    Friend Function AssetStorage_End() As Boolean
      With _cfg.fields
        ' Same guard, error handling and reload as AssetStorage_Add, using the AssetStorage_End
        ' procedure.
        If .SalesOrderLineID Is Nothing Then
          MessageBoxHelper.ShowOK("SalesOrderLineID Is Nothing")
          Return False
        End If
        Dim rv As Boolean = True
        Dim procResult As ProcResult = APSV.DataLayer.AssetStorage_End.Execute(
        .SalesOrderLineID,
         Nothing, Nothing, Nothing)
        If Not procResult.Success Then
          rv = False
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)
          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
        End If
        _cfg.Refresh()
        Return rv
      End With
    End Function

    Friend Function SalesOrderLine_CalcTotals() As Boolean
      With _cfg.fields
        Dim procResult As ProcResult
        Dim rv As Boolean = True
        ' Does not reload; callers such as MainSaveButton_Click and the undo methods reload
        ' afterwards. Failures are logged unless they are validation errors, and the user message
        ' is shown.
        procResult = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderLineID, False, Nothing, Nothing, False, Nothing, Nothing)
        If Not procResult.Success Then
          rv = False
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)
          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
        End If
        Return rv
      End With
    End Function

    Friend Function UndoApproveDestruction() As Boolean
      With _cfg.fields
        Dim ques As String = "Are you sure you want to Undo Destruction Approval for this asset?"
        If Not String.IsNullOrEmpty(ques) Then
          ' Only a No answer stops here; nothing has changed yet, so False is returned without a
          ' reload.
          If MessageBoxHelper.ShowYesNo(ques) = DialogResult.No Then
            Return False
          End If
        End If
        Dim procResult As ProcResult
        Dim rv As Boolean = True
        procResult = APSV.DataLayer.SalesOrderLine_UndoDestructionApproval.Execute(.SalesOrderLineID)
        If Not procResult.Success Then
          rv = False
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)
          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
        End If
        ' Totals are recalculated even when the undo call failed, and each failing call shows its
        ' own message, so one click can produce two messages; the result is False if either call
        ' failed.
        procResult = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderLineID, False, Nothing, Nothing, False, Nothing, Nothing)
        If Not procResult.Success Then
          rv = False
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)
          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
        End If
        _cfg.Refresh()
        Return rv
      End With
    End Function

    Friend Function UndoDestroy() As Boolean
      With _cfg.fields
        Dim procResult As ProcResult
        Dim rv As Boolean = True
        ' No confirmation is asked. If SalesOrderLine_Destroy fails the method reloads and returns
        ' early, skipping the totals recalculation that UndoApproveDestruction always performs.
        procResult = APSV.DataLayer.SalesOrderLine_Destroy.Execute(
        .SalesOrderLineID,
        True, Nothing, False, Nothing, Nothing)
        If Not procResult.Success Then
          rv = False
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)
          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
          _cfg.Refresh()
          Return False
        End If
        ' Totals are recalculated only after a successful call; a totals failure still ends in a
        ' reload with False returned.
        procResult = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderLineID, False, Nothing, Nothing, False, Nothing, Nothing)
        If Not procResult.Success Then
          rv = False
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)
          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
        End If
        _cfg.Refresh()
        Return rv
      End With
    End Function

  End Class

End Namespace
