' Drives a screen that lists assets in a grid, lets the user tick rows, and saves or cancels those
' rows against a sales order's transfer lines. Each filter control's change handler toggles the
' Filter button, drops the cached grid data, hides the content panel once the screen is
' initialised, and then calls RefreshState. RefreshState builds a State snapshot from the fields
' and turns it into control permissions. Grid edits go through Grid_GridChanged into
' Main_RefreshControlPermissions, which locks or unlocks the rest of the main form only when the
' dirty state flips. Save, cancel and keyboard shortcuts all end in the data binder or a full
' refresh of the shared Configuration passed to the constructor.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Core.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.UserAttributes
Imports GALROREN.Main.Screens.SalesOrderLine_RepatriationTransfer.Details.Fields

Namespace SalesOrderLine_RepatriationTransfer.Details

  ''' <summary>
  ''' Keeps only two pieces of its own state, the last State snapshot and the last modal flag.
  ''' Everything else is read from and written to _cfg.Fields, the data binder and the shared cache
  ''' objects Grid_DATA and FILTER_PANEL_DATA.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor. Every handler reaches fields, data binder, refresh and abort
    ''' handling through this reference.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Assigned only by RefreshState through its backing field, so it keeps its default value until
    ''' RefreshState has run once.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#Region "Constructor"

    ''' <summary>
    ''' Only stores the configuration. Every handler reads _cfg.Fields on each call, so the fields
    ''' must exist before any event is routed here.
    ''' </summary>
    Public Sub New(config As Configuration)

      _cfg = config

    End Sub

#End Region

#Region "Main Screen"

#Region "Main ScreenMenu"

#Region ".Main_SalesOrderTransferLine_MenuStrip..."

#Region "Sales Order Menu"

    ''' <summary>
    ''' Opens the sales order details screen on its transfer-line tab for the order this screen was
    ''' opened for, taking SalesOrderID from the fields.
    ''' </summary>
    Public Sub EDITSALESORDERBUTTON_Click(sender As Object, e As EventArgs)


      With _cfg.Fields

      End With

      App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {
                                                                                                               .IsSalesOrderTransferLineTab = True,
                                                                                                               .SalesOrderID = _cfg.Fields.SalesOrderID
                                                                                                              })

    End Sub

#End Region

#Region "Add"

    ''' <summary>
    ''' Calls the add-all routine through the configuration's BusinessLogic reference and ignores
    ''' its Boolean result, because that routine shows its own messages and refreshes the screen
    ''' itself.
    ''' </summary>
    Public Sub Main_SalesOrderTransferLine_AddAllButton_Click(sender As Object, e As EventArgs)


      With _cfg.Fields

        _cfg.BusinessLogic.SalesOrderTransferLine_AddAllRepatriation()

      End With

    End Sub

#End Region

#End Region

#End Region

#End Region

#Region "KeyDown"

    ''' <summary>
    ''' Maps keyboard shortcuts to the Main tab's buttons and the filter panel. Each branch ends
    ''' with Exit Sub, so one key press triggers at most one shortcut. F12 and F11 only move focus
    ''' to Save or Cancel, while Alt+S and Alt+C also run the click handler with Nothing arguments,
    ''' and only when the button has ViewEditCreate permission.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

      Try

        With _cfg

          ' F12 Save
          If e.KeyCode = Keys.F12 Then

            ' Only the "Main" tab is handled. On any other tab the key is still consumed by the
            ' Exit Sub below and nothing happens.
            Select Case .Fields.Tabs.SelectedTab
              Case "Main"
                _cfg.Fields.MainSaveButton.Select()
            End Select

            Exit Sub
          End If

          ' Alt+S Save
          If (e.KeyCode = Keys.S) And e.Alt = True Then

            ' The handler is called directly here, so the button's own enabled state is bypassed.
            ' The permission check stands in for it, and MainSaveButton_Click repeats the same
            ' check.
            If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewEditCreate) Then


              Select Case .Fields.Tabs.SelectedTab
                Case "Main"
                  .Fields.MainSaveButton.Select()
                  .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
              End Select

            End If

            Exit Sub
          End If

          ' F11 Cancel
          If e.KeyCode = Keys.F11 Then

            Select Case .Fields.Tabs.SelectedTab
              Case "Main"
                _cfg.Fields.MainCancelButton.Select()
            End Select

            Exit Sub
          End If

          ' Alt+C Cancel
          If (e.KeyCode = Keys.C) And e.Alt = True Then

            ' CancelButton_Click does no permission check of its own, so for the shortcut this
            ' test is the only gate.
            If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewEditCreate) Then

              Select Case .Fields.Tabs.SelectedTab
                Case "Main"
                  .Fields.MainCancelButton.Select()
                  .BusinessLogic.CancelButton_Click(Nothing, Nothing)
              End Select

            End If

            Exit Sub
          End If

          ' A zero-width expanded-filter column is taken to mean the panel is collapsed, so F4
          ' highlights the Expand button. Any other width highlights the Collapse button.
          If (e.KeyCode = Keys.F4) Then
            If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If

            Exit Sub
          End If

          ' Alt+F Filter
          If (e.KeyCode = Keys.F) And e.Alt = True Then

            ' The filter change handlers set this button's modal permission to Hidden while
            ' Filters_IsValid fails, and Main_RefreshControlPermissions hides it while the form is
            ' modal. In either case Alt+F does nothing.
            If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewEditCreate) Then
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If

            Exit Sub
          End If

          ' Alt+L Clear
          If (e.KeyCode = Keys.L) And e.Alt = True Then

            ' The Clear button is hidden while the form is modal, so Alt+L cannot wipe filters
            ' while grid edits are pending.
            If (.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewEditCreate) Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If

            Exit Sub
          End If

        End With

      Catch Ex As ScreenDataException
        ' A ScreenDataException carries parameter text and a user-facing message, and both are
        ' passed on. Any other exception is passed on bare.
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        ' This check sits in Finally, so an abort flag set by either catch branch always leads to
        ' the critical-error handling, even after an Exit Sub.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Refresh"

#Region "Grids"


    ''' <summary>
    ''' Initialises the grid on first use, applies state permissions, and then reloads rows only
    ''' when needed. A reload happens on the first load (configuration not yet initialised), when
    ''' the grid is dirty, or when the cached grid data is no longer valid. Otherwise the rows
    ''' already shown are kept.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

      If (Not _cfg.Fields.Grid.IsInitialised) Then
        _cfg.Fields.Grid.Initialise()
      End If
      ' Runs before the reload, so the read-only state for a non-open transfer is already set when
      ' the new rows are bound.
      _cfg.BusinessLogic.RefreshState_Grid()

      If (_cfg.IsInitialised = False OrElse
          _cfg.Fields.Grid.IsDirty = True OrElse
          Not Grid_DATA.IsValid) Then
        _cfg.DataBinder.Refresh_Grid()
        ' Opening the dependency permission only after a reload means the grid stays governed by
        ' its other permission slots until data has actually been bound.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.ViewEditCreate
      End If

    End Sub


#End Region

#End Region

#Region "Main Grid"

    ''' <summary>
    ''' Resets the grid's and the IsSelected column's state permissions, then makes both ReadOnly
    ''' when the transfer is not open. Only the column's permission is applied here. The grid-level
    ''' permission is applied by Main_RefreshControlPermissions through .Grid.ApplyPermissionType.
    ''' </summary>
    Public Sub RefreshState_Grid()

      Try

        Dim myFields = _cfg.Fields
        ' Calls GetState rather than reading CurrentState, so the grid follows the current field
        ' values even if RefreshState has not run yet.
        Dim state As State = Me.GetState

        With myFields.Grid

          .ControlPermissions.ResetState()

          Grid_Columns.IsSelected.ControlPermissions.ResetState()
          ' IsNotOpenTransfer comes from ExactMatch(.IsOpenTransfer, False) in GetState. The reset
          ' above is what makes the grid editable again once that flag stops being set.
          If (state.IsNotOpenTransfer) Then .ControlPermissions.StatePermissionType = PermissionType.ReadOnly

          If state.IsNotOpenTransfer Then Grid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

          Grid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()

        End With

        myFields = Nothing

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#Region "CellChanged"

    ''' <summary>
    ''' Recomputes the row's ISVALID cell and then re-evaluates modality and the Save/Cancel
    ''' buttons. Grid_IsValid scans that ISVALID column, so it has to be updated here before
    ''' permissions are recalculated.
    ''' </summary>
    Public Sub Grid_GridChanged(ByVal sender As Object, row As GridRow)

      If (Not row Is Nothing) Then
        ' Grid_RowIsValid only checks the row for Nothing, so every real row gets True here.
        row.Value(Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      End If

      Main_RefreshControlPermissions(UserInteractionType.GridRow, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Editing any column other than IsSelected ticks the row automatically. Unticking a row clears
    ''' its HASCHANGED flag. If no ticked rows remain, the grid's dirty flag is cleared. For
    ''' example, tick one row and then untick it: the filter finds no rows, IsDirty becomes False,
    ''' and permissions are recalculated so the form unlocks if the binder is clean too.
    ''' </summary>
    Public Sub Grid_CellValueChanged(ByVal sender As Object, column As GridColumn, row As GridRow)

      With _cfg.Fields

        ' Runs first, so permissions are recalculated once with the dirty state as it was before
        ' this edit, and a second time below if nothing is left ticked.
        Grid_GridChanged(sender, row)

        If (column Is Grid_Columns.IsSelected) Then
          If (row.Value(Grid_Columns.IsSelected) = False) Then
            row.Value(Grid_Columns.COLUMN_HASCHANGED) = False
          End If
        Else
          row.Value(Grid_Columns.IsSelected) = True
        End If

        ' Collects the rows whose IsSelected is True. An empty result means no pending selections
        ' remain.
        Dim Rows As DataTable = (GeneralHelpers.Filter(.Grid.Data, Grid_Columns.IsSelected.ColumnName, True))
        If GeneralHelpers.IsEmpty(Rows) Then
          ' Remove dirty flag
          .Grid.IsDirty = False
          _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.GridRow, _cfg.Fields.Grid.Name)
        End If

      End With

    End Sub

#End Region

#Region "ButtonClick"

    ''' <summary>
    ''' Chooses a target screen by the button name constant. The asset button opens the asset
    ''' screen, the sales order button opens the current sales order's line tab, and the transfer
    ''' button opens the pending transfer order's transfer-line tab. Each branch is gated on
    ''' SalesOrderLineID being present, while the ID passed on comes from a different column in each
    ''' branch.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case GRID_EDITASSETBUTTON
            If Not row.Value(Grid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), New Screens.Asset.Details.SpawnParameters With {
                                                                          .AssetID = row.Value(Grid_Columns.AssetID)
                                                                         })

            End If

          Case GRID_EDITSALESORDERBUTTON
            If Not row.Value(Grid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {
                                                                          .IsSalesOrderLineTab = True,
                                                                          .SalesOrderID = row.Value(Grid_Columns.CurrentSalesOrderID)
                                                                         })

            End If

          Case GRID_EDITSALESORDER_TRANSFERBUTTON
            If Not row.Value(Grid_Columns.SalesOrderLineID) Is Nothing Then
              App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {
                                                                          .IsSalesOrderTransferLineTab = True,
                                                                          .SalesOrderID = row.Value(Grid_Columns.PendingTransferSalesOrderID)
                                                                         })

            End If

        End Select

      End With

    End Sub

#End Region

#Region "RowClick"

    ''' <summary>
    ''' Shows the stored error text only when the click is on the error-button column and the row's
    ''' error flag is True. CBool turns a Nothing flag into False, so such rows are ignored.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As Object, column As GridColumn, row As GridRow)

      With _cfg.Fields

        If CObj(column).Equals(Grid_Columns.COLUMN_ERRORBUTTON) AndAlso
           CBool(row.Value(Grid_Columns.COLUMN_ERRORFLAG)) Then

          ' A Nothing value compares equal to "" in this object comparison, so missing text also
          ' falls through to the generic message.
          If (row.Value(Grid_Columns.COLUMN_ERRORTEXT) <> "") Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Grid_Columns.COLUMN_ERRORTEXT)))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If

      End With

    End Sub

#End Region

#Region "RowDoubleClick"

    ''' <summary>
    ''' Makes a double-click act like the first dropdown menu item, the edit-asset action. AndAlso
    ''' binds tighter than OrElse, so the condition reads as: the item is ViewEditCreate, or the
    ''' item is ReadOnly and is neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, row As GridRow)

      With _cfg.Fields

        If Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ViewEditCreate OrElse
           Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
           Not Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso
           Not Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal Then
          Grid_ButtonClick(sender, GRID_EDITASSETBUTTON, row)
        End If

      End With

    End Sub

#End Region

#End Region

#Region "Filter Panel"

#Region "Filter Panel Header"

    ''' <summary>
    ''' Dropping the cache forces the next refresh to fetch rows again. Setting the flag marks that
    ''' the user explicitly asked for results before the full refresh runs.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' Replaces the spawn parameters with a fresh instance and resets every filter. Three combos
    ''' are restored from values held on the fields, the status combo gets a fixed value and the
    ''' rest are emptied. The clicked flag is set to False before the refresh, so no filtered search
    ''' is treated as requested.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing

        _cfg.SpawnParameters = New SpawnParameters()

        ' The mapping is as written: the owner filter takes ConsignmentClientID, and the
        ' consignment filter takes RepatriatedFromClientID.
        .OwnerClientIDFilterComboBox.SelectedValue = _cfg.Fields.ConsignmentClientID
        .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.Fields.RepatriatedFromClientID
        .LocationIDFilterComboBox.SelectedValue = _cfg.Fields.LocationID
        .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
        .FilterAssetStatusIDFilterComboBox.SelectedValue = -5
        .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .ManufacturerIDFilterComboBox.SelectedValue = Nothing
        .CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
        .CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing
        ' The ID and the selector's display text are separate values, so both are cleared together
        ' to keep them in step.
        .CurrentSalesOrderID = Nothing
        .CurrentSalesOrderIDFilterSelector.Value = Nothing
        .AssetSerialNoFilterTextBox.Value = Nothing
        .StockCageStockLocationNameFilterTextBox.Value = Nothing
        .IsNotPendingTransferFilterCheckBox.IsChecked = False

        _cfg.IsFilterButtonClicked = False

        _cfg.Refresh()

      End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel and then moves focus into the first control of the content panel,
    ''' so the keyboard does not stay on a hidden filter.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)

    End Sub

    ''' <summary>
    ''' Expands the panel and puts focus on the first filter, mirroring the focus move done on
    ''' collapse.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

#End Region

#Region "Filters"

#Region "Panel.Filters"

    ''' <summary>
    ''' Opens the sales order selector limited to the currently chosen consignment client. Any
    ''' dialog result other than Cancel is accepted, and then the ID and the full name are copied
    ''' from the selector's fields.
    ''' </summary>
    Public Sub CurrentSalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim result = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), New Screens.SalesOrder.Selector.SpawnParameters() With {
                                                                        .Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                        .SalesOrderID = Nothing})

        If Not result.Result = DialogResult.Cancel Then
          ' DirectCast requires the returned Fields to be the selector's own Fields type. Any
          ' other type throws here.
          .CurrentSalesOrderID = DirectCast(result.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderID
          .CurrentSalesOrderIDFilterSelector.Value = DirectCast(result.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderFullName
        End If

      End With

    End Sub

#End Region

#Region "ComboBoxes"

    ''' <summary>
    ''' Follows the pattern shared by every filter handler. It toggles the Filter button by
    ''' Filters_IsValid, drops cached grid data, once initialised clears the clicked flag and hides
    ''' the content panel, then calls RefreshState. In addition, the service contract list depends
    ''' on both owner and asset type, so it is reloaded only when both are set. Otherwise it is
    ''' cleared and made read-only.
    ''' </summary>
    Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          ' This is the same ModalPermissionType slot that Main_RefreshControlPermissions writes,
          ' so whichever of the two runs last decides whether the Filter button shows.
          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          ' The old contract selection is cleared first, because the list it belonged to is about
          ' to be replaced or emptied.
          .CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
          ' Filter 1 Values are set so get the available values
          If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And
               .OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            ' Asset type is the second argument and owner the fourth. The result is cached in
            ' FILTER_PANEL_DATA, and a failed result becomes a ScreenDataException, which the
            ' catch turns into abort-and-close.
            FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .OwnerClientIDFilterComboBox.SelectedValue, Nothing, Nothing, Nothing, Nothing)
            If Not FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM)
            ' The flag is raised only around Initialize and lowered right after, so it covers just
            ' the repopulation of the combo.
            WFSV.IsSuppressEvents = True
            .CurrentServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
            WFSV.IsSuppressEvents = False
            .CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewEditCreate
          Else
            ' No relevant filters so clear
            .CurrentServiceContractIDFilterComboBox.Clear()
            .CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If

          ' With the cache set to Nothing, GetState reports HasNoGridData, so RefreshState below
          ' hides the Add All button until the filter is run again.
          Grid_DATA.CacheItem = Nothing
          ' Before initialisation the clicked flag and the content panel are left as the loading
          ' code set them. Afterwards, changing a filter hides results that no longer match the
          ' filters.
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Besides the shared pattern, this handler clears any chosen sales order, because the selector
    ''' dialog is scoped to the consignment client. The selector button is shown only while a
    ''' consignment client is selected.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          .CurrentSalesOrderID = Nothing
          .CurrentSalesOrderIDFilterSelector.Value = Nothing
          If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            .CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ViewEditCreate
          Else
            .CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Clears the stock cage name on every change, and the handling unit name only when no location
    ''' is selected. RefreshState then makes both text boxes read-only while the location is empty.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          If Not .LocationIDFilterComboBox.SelectedValue.HasValue Then
            .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
          End If
          If Not .LocationIDFilterComboBox.SelectedValue.HasValue Then
            .StockCageStockLocationNameFilterTextBox.Value = Nothing
          End If
          If .LocationIDFilterComboBox.SelectedValue.HasValue Then
            .StockCageStockLocationNameFilterTextBox.Value = Nothing
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

#End Region

#Region "Textboxes"

    ''' <summary>
    ''' Follows only the shared pattern; a text change has no dependent lists to reload.
    ''' </summary>
    Public Sub HandlingUnitStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Shared pattern only. The status value is read directly by the data binder and the add-all
    ''' call.
    ''' </summary>
    Public Sub FilterAssetStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Clears the model selection, then reloads models for the chosen type, or empties the model
    ''' combo and makes it read-only when there is no type. It then repeats the owner handler's
    ''' service contract logic, since contracts depend on both type and owner.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          .AssetModelIDFilterComboBox.SelectedValue = Nothing
          If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
            ' Only the asset type is passed as a filter, in the second argument. A failed result
            ' throws and the screen aborts.
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing)
            If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
            WFSV.IsSuppressEvents = True
            .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
            WFSV.IsSuppressEvents = False
            .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewEditCreate
          Else
            .AssetModelIDFilterComboBox.Clear()
            .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If
          ' The type may have changed the valid contracts, so the old contract selection is
          ' cleared before the list is rebuilt.
          .CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
          ' Filter 1 Values are set so get the available values
          If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And
               .OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .OwnerClientIDFilterComboBox.SelectedValue, Nothing, Nothing, Nothing, Nothing)
            If Not FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM)
            WFSV.IsSuppressEvents = True
            .CurrentServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
            WFSV.IsSuppressEvents = False
            .CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewEditCreate
          Else
            ' No relevant filters so clear
            .CurrentServiceContractIDFilterComboBox.Clear()
            .CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Shared pattern only. Model has no dependent filters.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Shared pattern only.
    ''' </summary>
    Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Shared pattern only. This combo is itself repopulated by the owner and asset type handlers.
    ''' </summary>
    Public Sub CurrentServiceContractIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Shared pattern only.
    ''' </summary>
    Public Sub CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Reacts to the selector's text, which the selector dialog, Clear and the consignment handler
    ''' all change together with CurrentSalesOrderID.
    ''' </summary>
    Public Sub CurrentSalesOrderIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Shared pattern only. The serial number is read at filter time and at add-all time.
    ''' </summary>
    Public Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

    ''' <summary>
    ''' Shared pattern only. The location handler may also clear this box.
    ''' </summary>
    Public Sub StockCageStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try


    End Sub

#End Region

#Region "Checkboxes"

    ''' <summary>
    ''' Shared pattern only, triggered by the checkbox toggle.
    ''' </summary>
    Public Sub IsNotPendingTransferFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try

        With _cfg.Fields

          If (_cfg.DataBinder.Filters_IsValid()) Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised() Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#End Region

#End Region

#Region "Permissions"

    ''' <summary>
    ''' Last modality pushed to the main form. It starts False, so form-wide permissions are first
    ''' touched when something becomes dirty.
    ''' </summary>
    Private _bIsModal As Boolean

    ''' <summary>
    ''' The screen counts as modal when the data binder or the grid is dirty. Form-wide locks on
    ''' other windows, menus, filters, search buttons and the dropdown column change only when
    ''' modality flips. Save and Cancel visibility, and applying the grid's permissions, happen on
    ''' every call.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields

        Dim isModal As Boolean = _cfg.DataBinder.IsDirty()

        ' Either source of dirtiness is enough. For example, a clean binder with a dirty grid
        ' still makes the screen modal.
        If (_cfg.Fields.Grid.IsDirty) Then isModal = True

        Dim hasValidGrids As Boolean = True
        ' Calculated before the modality branch, because only Save visibility uses it.
        If Not Grid_IsValid() Then hasValidGrids = False

        ' Set modality if any grids are dirty
        If isModal <> _bIsModal Then
          ' Updated only on a change, so repeated calls with the same modality skip reapplying
          ' dozens of permissions.
          _bIsModal = isModal
          App.MainForm.IsModal = isModal

          Dim windowPermType As PermissionType
          Dim searchPermType As PermissionType
          ' When modal, inputs stay visible but read-only, while actions that would leave or
          ' reload the screen are hidden.
          If isModal Then
            windowPermType = PermissionType.ReadOnly
            searchPermType = PermissionType.Hidden
          Else
            windowPermType = PermissionType.ViewEditCreate
            searchPermType = PermissionType.ViewEditCreate
          End If

          App.MainForm.SetNonActiveWindows(windowPermType)

          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = windowPermType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = windowPermType

          .OwnerClientIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = windowPermType
          .FilterAssetStatusIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .ManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .CurrentServiceContractIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermType
          .CurrentSalesOrderIDFilterSelector.ControlPermissions.ModalPermissionType = windowPermType
          .CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.ModalPermissionType = searchPermType
          .AssetSerialNoFilterTextBox.ControlPermissions.ModalPermissionType = windowPermType
          .StockCageStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = windowPermType
          .IsNotPendingTransferFilterCheckBox.ControlPermissions.ModalPermissionType = windowPermType

          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = searchPermType
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = searchPermType

          .EditSalesOrderButton.ControlPermissions.ModalPermissionType = searchPermType
          ' GridRow leaves the grid's own modal permission unchanged, so the grid being edited is
          ' never locked by its own edits. Only Save and Cancel set it.
          Select Case userInteractionType
            Case UserInteractionType.GridRow
            Case UserInteractionType.Save
              .Grid.ControlPermissions.ModalPermissionType = windowPermType
            Case UserInteractionType.CancelButton
              .Grid.ControlPermissions.ModalPermissionType = windowPermType
          End Select

          .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.ModalPermissionType = searchPermType

          Grid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = windowPermType

        End If

        ' Set button enabled status
        If isModal AndAlso hasValidGrids Then
          ' Save shows only when there is something to save and every ISVALID cell is True. A
          ' dirty grid with one row marked invalid keeps Save hidden.
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        ' This reads as Not (SalesOrderID IsNot Nothing). Cancel therefore shows when modal or
        ' when there is no sales order, the case where CancelButton_Click closes the screen.
        If isModal OrElse Not .SalesOrderID IsNot Nothing Then
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ViewEditCreate
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        .Grid.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' A hidden grid, or one with no data, counts as valid. Otherwise any row whose ISVALID is not
    ''' True makes the grid invalid. When all rows pass and the grid is dirty, the current row must
    ''' also exist. For example, a dirty grid with no current row returns False.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
      Dim myFields = _cfg.Fields

      If myFields.Grid.ControlPermissions.CurrentPermissionType = PermissionType.Hidden OrElse myFields.Grid.Data Is Nothing Then
        Return True
      Else
        Dim hasInvalidRows As Boolean = myFields.Grid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Grid_Columns.COLUMN_ISVALID.ColumnName))
        If Not hasInvalidRows AndAlso myFields.Grid.IsDirty Then
          Return Grid_RowIsValid(myFields.Grid.CurrentRow(True))
        Else
          Return Not hasInvalidRows
        End If
      End If
    End Function

    ''' <summary>
    ''' Checks only that the row exists. A non-null row is valid whatever its cell values.
    ''' </summary>
    Public Function Grid_RowIsValid(row As GridRow) As Boolean

      With _cfg.Fields
        If row Is Nothing Then
          Return False
        Else
          Return True
        End If

      End With

    End Function

    ''' <summary>
    ''' Builds a snapshot from the live fields. Add and Edit are always opposites, both taken from
    ''' SalesOrderID. HasNoGridData is true when the cache was dropped or holds an empty table.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(
          Add:=Not .SalesOrderID.HasValue,
          Edit:=.SalesOrderID.HasValue,
          HasNoGridData:=Grid_DATA.CacheItem Is Nothing OrElse IsEmpty(Grid_DATA.CacheItem.Data),
          HasNoLocationIDFilter:=Not .LocationIDFilterComboBox.SelectedValue.HasValue,
          IsNotOpenTransfer:=ExactMatch(.IsOpenTransfer, False))
      End With
    End Function

    ''' <summary>
    ''' Takes a fresh snapshot, resets state permissions, sets ReadOnly or Hidden per state, then
    ''' applies the results. Resetting first is what undoes earlier restrictions. For example,
    ''' picking a location clears HasNoLocationIDFilter, and the reset makes both stock location
    ''' text boxes editable again. Save-button permissions are touched only when the Main tab is
    ''' selected.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields

          _currentState = Me.GetState

          .MainTab.ControlPermissions.ResetState()

          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainTab.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainSaveButton.ControlPermissions.ResetState()
          End If

          .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ResetState()
          .StockCageStockLocationNameFilterTextBox.ControlPermissions.ResetState()

          .EditSalesOrderButton.ControlPermissions.ResetState()
          .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.ResetState()

          ' Both name filters depend on the location, so both become read-only while the location
          ' combo has no value.
          If (_currentState.HasNoLocationIDFilter) Then
            .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If (_currentState.HasNoLocationIDFilter) Then
            .StockCageStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          ' When the transfer is not open, the whole Main tab becomes read-only, plus the Save
          ' button when that tab is showing.
          If (_currentState.IsNotOpenTransfer) Then
            .MainTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

            If .Tabs.SelectedTab = .MainTab.Name Then
              .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
            End If

          End If

          ' Without a SalesOrderID there is no order to edit, so the button is hidden.
          If _currentState.Add Then
            .EditSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          End If

          ' Either condition alone hides Add All: no fetched rows to transfer, or a transfer that
          ' is not open.
          If (_currentState.HasNoGridData) Then
            .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          End If

          If (_currentState.IsNotOpenTransfer) Then
            .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          End If

          .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
          .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()

          .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
          .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.ApplyPermissionType()

          .MainTab.ControlPermissions.ApplyPermissionType()

          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainTab.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
          End If

        End With

      Catch Ex As ScreenDataException
        _cfg.SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage)
      Catch Ex As Exception
        _cfg.SetAbortAndClose(Ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Does nothing unless Save currently has ViewEditCreate permission. The result of Grid_Save
    ''' picks the follow-up. Success runs a full refresh. Failure reloads only the grid and shows
    ''' the error message if rows failed, for example "3 record(s) could not be saved…" when
    ''' ErrorCount is 3.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      Dim localIsGridValid As Boolean = True
      Dim isGridSaveSuccessful As Boolean = True

      With _cfg.Fields

        If (.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewEditCreate) Then

          ' Grid
          If localIsGridValid Then

            If isGridSaveSuccessful Then
              ' The Boolean from the data binder decides which branch below runs.
              isGridSaveSuccessful = _cfg.DataBinder.Grid_Save()
            End If

            If .Grid.IsPartialSuccess Then
            End If

            ' The message is stored on the grid, or cleared, whether or not the save call reported
            ' success.
            If .Grid.HasError Then
              .Grid.SaveErrorMessage = $"{ .Grid.ErrorCount } record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
            Else
              .Grid.SaveErrorMessage = Nothing
            End If

          End If

          ' A full refresh on success also re-runs permissions and clears dirty state. On failure
          ' only the grid is reloaded, so the rest of the screen is left as it was.
          If localIsGridValid And isGridSaveSuccessful Then
            _cfg.Refresh()
          ElseIf localIsGridValid Then
            _cfg.DataBinder.Refresh_Grid()
            If .Grid.HasError Then
              MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
            End If
          End If
        End If
      End With

    End Sub

#End Region

#Region "Cancel"

    ''' <summary>
    ''' With no SalesOrderID, marks the binder clean, recalculates permissions as a cancel and
    ''' closes the screen. Recalculating first lets the modal lock lift when nothing else is dirty.
    ''' With an order, grid counts are reset and the whole screen is refreshed.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields
        If .SalesOrderID Is Nothing Then
          'Exit
          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(UserInteractionType.CancelButton)
          MainForm.CloseScreen(_cfg)
        Else
          ' Reset before the refresh, so counts from the abandoned edits don't carry into the
          ' reloaded grid.
          .Grid.ResetCounts()
          _cfg.Refresh()
        End If
      End With

    End Sub

#End Region

#Region "Grid Leave Check"

    ''' <summary>
    ''' When focus leaves the grid while it is invalid and the current row is a new, never-saved
    ''' row, that row is deleted. Invalidity here comes from an ISVALID cell or from a dirty grid
    ''' with no current row.
    ''' </summary>
    Friend Sub Grid_Leave(ByVal Sender As Object, ByVal e As System.EventArgs)

      With _cfg.Fields

        If Not Grid_IsValid() AndAlso
           .Grid.CurrentRow IsNot Nothing AndAlso
           .Grid.CurrentRow.IsNewRow Then
          ' THIS RECORD HAS AN ERROR AND HAS NEVER BEEN SAVED (ADDED) SO DELETE IT
          .Grid.DeleteCurrentRow()
        End If

      End With

    End Sub

#End Region

#Region "Populate Grid from all available Assets"

    ''' <summary>
    ''' Asks for confirmation, and answering No returns False before anything is called. Otherwise
    ''' it runs the add-all procedure with the current filter values. On failure it logs
    ''' non-validation errors and shows the user message. It refreshes either way and returns
    ''' whether the call succeeded.
    ''' </summary>
    Friend Function SalesOrderTransferLine_AddAllRepatriation() As Boolean

      With _cfg.Fields

        Dim message = "Are you sure you want to transfer all these Assets to this Consignment Order"

        If Not String.IsNullOrEmpty(message) Then

          If MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then
            Return False
          End If

        End If

        Dim isSuccess = True

        ' Passes every filter control's current value, along with the screen's SalesOrderID and
        ' the CurrentSalesOrderID chosen through the selector.
        Dim result As ProcResult = APSV.DataLayer.SalesOrderTransferLine_AddAllRepatriation.Execute(.AssetModelIDFilterComboBox.SelectedValue, .AssetSerialNoFilterTextBox.Value, .AssetTypeIDFilterComboBox.SelectedValue, .CurrentSalesOrderID, .CurrentServiceContractIDFilterComboBox.SelectedValue, .FilterAssetStatusIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .ManufacturerIDFilterComboBox.SelectedValue, .SalesOrderID, .StockCageStockLocationNameFilterTextBox.Value, .OwnerClientIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .CriticalFailureCategoryIDFilterComboBox.SelectedValue, .HandlingUnitStockLocationNameFilterTextBox.Value)
        If Not result.Success Then
          isSuccess = False
          ' Validation failures are only shown to the user. Other failures are also logged through
          ' the main form.
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result)
          End If
          MessageBoxHelper.ShowOK(result.UserErrorMessage())
        End If

        ' Runs on success and on failure alike, so the grid and permissions are reloaded whatever
        ' the procedure returned.
        _cfg.Refresh()

        Return isSuccess

      End With

    End Function

#End Region

  End Class

End Namespace
