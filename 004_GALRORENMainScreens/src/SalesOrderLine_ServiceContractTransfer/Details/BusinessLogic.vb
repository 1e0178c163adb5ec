' Screen logic for a filtered asset grid and its filter panel. It works out control permissions
' from a State snapshot and saves grid edits or a bulk add of all filtered rows through the data
' layer. Every member reaches shared screen data through the Configuration given to the
' constructor: its Fields, DataBinder, Refresh and abort members, plus the shared Grid_DATA and
' FILTER_PANEL_DATA holders. Each filter change handler follows the same order: recheck
' Filters_IsValid to show or hide the Filter button, reload any dependent combobox, drop the grid
' cache, hide the content once initialised, then call RefreshState. Permission work follows one
' pattern: reset a control's layer, set flags from State or the dirty flag, then apply. Guarded
' handlers turn exceptions into SetAbortAndClose, and their Finally block reports a critical
' screen error whenever the abort flag is set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Statics
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.SalesOrderLine_ServiceContractTransfer.Details.Fields

Namespace SalesOrderLine_ServiceContractTransfer.Details

''' <summary>
''' Holds nothing of its own beyond the configuration and the last computed State. Every other value
''' is read from and written back to _cfg, so handlers see each other's changes straight away.
''' </summary>
Public Class BusinessLogic
  ''' <summary>
  ''' Set once in the constructor and never replaced. Every handler dereferences it, so the
  ''' configuration must be fully built before any event is wired to this instance.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Written only by RefreshState. It stays Nothing until the first RefreshState call.
  ''' </summary>
  Private _currentState As State
  ''' <summary>
  ''' Returns the stored snapshot without recomputing it, so it can lag behind field changes made
  ''' since the last RefreshState.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property


  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#Region "Button Clicks"

  ''' <summary>
  ''' Opens the sales order details screen on its transfer line tab for the sales order this screen
  ''' holds in Fields.SalesOrderID. RefreshState hides this button when there is no SalesOrderID,
  ''' which it reads through the Add state.
  ''' </summary>
  Public Sub EDITSALESORDERBUTTON_Click(sender As Object, e As EventArgs)
    Dim f As Fields = _cfg.Fields


    App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.IsSalesOrderTransferLineTab = True, .SalesOrderID = _cfg.Fields.SalesOrderID})
  End Sub

  ''' <summary>
  ''' Hands off to SalesOrderTransferLine_AddAllServiceContract, which asks for confirmation, runs
  ''' the bulk add and refreshes the screen. The Boolean it returns is not used here.
  ''' </summary>
  Public Sub Main_SalesOrderTransferLine_AddAllButton_Click(sender As Object, e As EventArgs)
    Dim f As Fields = _cfg.Fields


    _cfg.BusinessLogic.SalesOrderTransferLine_AddAllServiceContract()
  End Sub

#End Region

#Region "KeyDown subroutine(s)"

  ''' <summary>
  ''' Keyboard shortcuts. F12 and F11 only move focus to Save or Cancel on the Main tab. Alt+S and
  ''' Alt+C also run the matching click handler, but only when the button's current permission
  ''' equals 1 and the Main tab is selected. F4 highlights the expand or collapse button depending
  ''' on the filter panel's width. Alt+F and Alt+L run Filter and Clear Filter under the same
  ''' permission check. A matched key returns at once, and any other key does nothing.
  ''' </summary>
  Public Sub [KeyDown](e As KeyEventArgs)

    Try
      With _cfg
        If e.KeyCode = Keys.F12 Then
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainSaveButton.Select()
          End If
          Return
        ElseIf (e.Alt And e.KeyCode = Keys.S) Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = 1 AndAlso .Fields.Tabs.SelectedTab = "Main" Then
            .Fields.MainSaveButton.Select()
            ' Nothing is passed for sender and args because MainSaveButton_Click reads neither. It
            ' also checks that Save is ENABLED before doing any work.
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          Return
        ElseIf e.KeyCode = Keys.F11 Then
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainCancelButton.Select()
          End If
          Return
        ElseIf (e.Alt And e.KeyCode = Keys.C) Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = 1 AndAlso .Fields.Tabs.SelectedTab = "Main" Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          Return
        ElseIf e.KeyCode = Keys.F4 Then
          ' A zero-width expanded filter column is treated as a collapsed panel, so the Expand
          ' button is highlighted. Any other width highlights Collapse.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Return
        ElseIf e.Alt And e.KeyCode = Keys.F Then
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = 1 Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Return
        ElseIf e.Alt And e.KeyCode = Keys.L Then
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = 1 Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Return
        End If
      End With

    Catch exScreenData As ScreenDataException
      ' The screen data exception's message, parameter text and user-facing message are all passed
      ' on, so the abort report keeps the data-layer context. Other exceptions fall to the plain
      ' overload below.
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      ' Checks the abort flag rather than whether an exception was caught, so a flag already set
      ' before this handler ran also raises the critical error here.
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

#End Region

#Region "Tab Select subroutine(s)"

  ''' <summary>
  ''' Runs when the Main tab is shown. It initialises the grid only on first use and reapplies the
  ''' grid's state permissions every time. Grid data is reloaded only when the screen is not yet
  ''' initialised, the grid has edits, or Grid_DATA reports itself not valid. When a reload happens,
  ''' the grid's dependency layer is switched to ENABLED.
  ''' </summary>
  Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If
    ' Called before the possible reload, so the grid's state layer already reflects
    ' IsNotOpenTransfer when the data is bound.
    _cfg.BusinessLogic.RefreshState_Grid()
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.ENABLED
    End If
  End Sub

#End Region

#Region "Refresh State Specific Control(s)"

  ''' <summary>
  ''' Disables both the grid and its IsSelected column when the current state says the transfer is
  ''' not open. It reads a fresh State from GetState rather than the stored _currentState, so it can
  ''' run before RefreshState has ever run.
  ''' </summary>
  Public Sub RefreshState_Grid()

    Try
      With _cfg.Fields
        Dim csState As State = GetState()
        ' Both layers are reset first, so a DISABLED flag left from an earlier closed transfer
        ' does not stick once the transfer is open again.
        .Grid.ControlPermissions.ResetState()
        Grid_Columns.IsSelected.ControlPermissions.ResetState()
        If csState.IsNotOpenTransfer Then
          .Grid.ControlPermissions.StatePermissionType = PermissionType.DISABLED
        End If
        If csState.IsNotOpenTransfer Then
          Grid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.DISABLED
        End If
        ' Only the column is applied here. The grid's own permissions are applied at the end of
        ' Main_RefreshControlPermissions.
        Grid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()

      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

#End Region

#Region "Grid subroutine(s)"

  ''' <summary>
  ''' Writes the row's validity into COLUMN_ISVALID so Grid_IsValid can scan the whole table without
  ''' calling Grid_RowIsValid on every row. It then recomputes Save, Cancel and modal permissions as
  ''' a DataLoad interaction, which leaves the grid's own modal layer as it was.
  ''' </summary>
  Public Sub Grid_GridChanged(sender As Object, row As GridRow)
    If row IsNot Nothing Then
      row.Value(Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    End If
    Main_RefreshControlPermissions(UserInteractionType.DataLoad, _cfg.Fields.Grid.Name)
  End Sub

  ''' <summary>
  ''' Keeps the IsSelected tick in step with edits. Editing any other column ticks IsSelected for
  ''' that row, and unticking IsSelected also clears COLUMN_HASCHANGED. When no row in the table is
  ''' still selected, the grid's dirty flag is cleared and permissions are recomputed, which hides
  ''' Save again. Example: tick one row, then untick it; the filter on IsSelected = True comes back
  ''' empty and IsDirty becomes False.
  ''' </summary>
  Public Sub Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)
    Dim f As Fields = _cfg.Fields


    Grid_GridChanged(sender, row)

    If column Is Grid_Columns.IsSelected Then
      If row.Value(Grid_Columns.IsSelected) = False Then
        row.Value(Grid_Columns.COLUMN_HASCHANGED) = False
      End If
    Else
      ' The row then counts as selected for the empty check below, which keeps the grid dirty
      ' while any edited row remains.
      row.Value(Grid_Columns.IsSelected) = True
    End If

    ' Filter returns the rows whose IsSelected column is True. An empty result means no selected
    ' rows remain to save.
    If GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(GALROREN.Common.Helpers.GeneralHelpers.Filter(f.Grid.Data, Grid_Columns.IsSelected.ColumnName, True)) Then
      f.Grid.IsDirty = False
      _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.DataLoad, f.Grid.Name)
    End If
  End Sub

  ''' <summary>
  ''' Routes the grid's row buttons, by name, to the asset screen, the sales order screen or the
  ''' pending transfer sales order screen. Each case goes ahead only when the row has a
  ''' SalesOrderLineID. The id handed to the opened screen comes from AssetID, SalesOrderID or
  ''' PendingTransferSalesOrderID. An unknown button name does nothing.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    Dim f As Fields = _cfg.Fields


    Select Case buttonName

      Case "GRID_EDITASSETBUTTON"
        If row.Value(Grid_Columns.SalesOrderLineID) IsNot Nothing Then
          App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), New Screens.Asset.Details.SpawnParameters With {.AssetID = row.Value(Grid_Columns.AssetID)})
        End If


      Case "GRID_EDITSALESORDERBUTTON"
        If row.Value(Grid_Columns.SalesOrderLineID) IsNot Nothing Then
          App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = row.Value(Grid_Columns.SalesOrderID)})
        End If


      Case "GRID_EDITSALESORDER_TRANSFERBUTTON"
        If row.Value(Grid_Columns.SalesOrderLineID) IsNot Nothing Then
          App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.IsSalesOrderTransferLineTab = True, .SalesOrderID = row.Value(Grid_Columns.PendingTransferSalesOrderID)})
        End If

    End Select
  End Sub

  ''' <summary>
  ''' Shows the row's stored error text when the error button column is clicked on a row whose error
  ''' flag is set. If that text is empty, a fixed message is shown instead. Clicks on other columns
  ''' are ignored.
  ''' </summary>
  Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
    Dim f As Fields = _cfg.Fields


    ' AndAlso means the error flag is read only after the clicked column has been matched to the
    ' error button column.
    If (CType(column, Object).Equals(Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Grid_Columns.COLUMN_ERRORFLAG)) Then
      If row.Value(Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
        MessageBoxHelper.ShowOK(row.Value(Grid_Columns.COLUMN_ERRORTEXT), False)
      Else
        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
      End If
    End If
  End Sub

  ''' <summary>
  ''' A double-click acts like the first item of the row dropdown and opens the asset screen. It
  ''' does so when that item is enabled, or when it is disabled but is neither a data action nor
  ''' modal-blocked. Otherwise the double-click does nothing.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
    Dim f As Fields = _cfg.Fields


    If (Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ENABLED _
                OrElse (Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.DISABLED _
                AndAlso Not Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction _
                AndAlso Not Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) Then
      Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
    End If
  End Sub

#End Region


#Region "Filter Panel subroutine(s)"

  ''' <summary>
  ''' Drops the cached grid result before calling _cfg.Refresh, so the refresh cannot reuse rows
  ''' fetched under the old filters. IsFilterButtonClicked is set to True before Refresh runs.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    Dim f As Fields = _cfg.Fields


    ' Refreshes the grid 
    Grid_DATA.CacheItem = Nothing
    _cfg.IsFilterButtonClicked = True
    _cfg.Refresh()
  End Sub

  ''' <summary>
  ''' Returns the filter panel to its starting values. Consignment client and location go back to
  ''' the IDs held in Fields, asset status goes to 15, and every other filter is emptied. The spawn
  ''' parameters are replaced with a fresh set and IsFilterButtonClicked is cleared before the
  ''' screen refreshes.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Clears the Grid
      Grid_DATA.CacheItem = Nothing

      ' non-mandatory 
      ' it clears all the spawn parameter(s) we initially passed into this screen
      _cfg.SpawnParameters = New Screens.SalesOrderLine_ServiceContractTransfer.Details.SpawnParameters()

      ' not our main filter(s)
      .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.Fields.ConsignmentClientID ' Resets the Filter Combobox values
      .LocationIDFilterComboBox.SelectedValue = _cfg.Fields.LocationID ' Resets the Filter Combobox values

      .FilterAssetStatusIDFilterComboBox.SelectedValue = 15 ' Resets the Filter Combobox values
      .AssetTypeIDFilterComboBox.SelectedValue = Nothing ' Resets the Filter Combobox values
      .AssetModelIDFilterComboBox.SelectedValue = Nothing ' Resets the Filter Combobox values
      .ManufacturerIDFilterComboBox.SelectedValue = Nothing ' Resets the Filter Combobox values
      .CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing ' Resets the Filter Combobox values
      .CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing ' Resets the Filter Combobox values
      ' The sales order filter is held in two places, the id in Fields.CurrentSalesOrderID and the
      ' display name in the selector, so both are cleared together.
      .CurrentSalesOrderID = Nothing
      .CurrentSalesOrderIDFilterSelector.Value = Nothing
      .AssetSerialNoFilterTextBox.Value = Nothing
      .StockCageStockLocationNameFilterTextBox.Value = Nothing
      ' It also clears all our cached parameters
      .IsNotPendingTransferFilterCheckBox.IsChecked = False
      ' Put back to False, the same value each filter change handler sets, and only after every
      ' filter value has been reset.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Collapses the filter panel, then moves focus on from the first child of the content panel.
  ''' That panel must hold at least one control, or Controls(0) throws.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), Control).Controls(0), True)
  End Sub

  ''' <summary>
  ''' Expands the filter panel and puts focus on the first filter control.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub


  ''' <summary>
  ''' Opens the sales order selector as a dialog, limited to the consignment client currently chosen
  ''' in the filter and with no preselected order. Unless the dialog is cancelled, the chosen
  ''' order's id goes to Fields.CurrentSalesOrderID and its full name to the selector text.
  ''' </summary>
  Public Sub CurrentSalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
    Dim f As Fields = _cfg.Fields


    With App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), New Screens.SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})
      ' Any result other than Cancel is taken as a choice.
      If .Result <> DialogResult.Cancel Then
        With CType(.Fields, Screens.SalesOrder.Selector.Fields)
          f.CurrentSalesOrderID = .SalesOrderID
          f.CurrentSalesOrderIDFilterSelector.Value = .SalesOrderFullName
        End With
      End If
    End With
  End Sub

  ''' <summary>
  ''' A client change invalidates both the service contract list and the chosen sales order, since
  ''' each depends on the client. The contract combobox is rebuilt only when both asset type and
  ''' client are set; otherwise it is cleared and disabled. The sales order filter is cleared, and
  ''' its picker button is shown only while a client is chosen.
  ''' </summary>
  Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        ' Filters_IsValid decides whether the Filter button is offered at all. Every filter
        ' handler below repeats this check before anything else.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If


        ' The selection is cleared before the list is rebuilt, so no contract from the old client
        ' stays selected.
        .CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
        ' Refresh the CurrentServiceContractID Filter Combobox
        If (.AssetTypeIDFilterComboBox.SelectedValue.HasValue And .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue) Then
          ' Loads contracts for the chosen asset type and client. A failed call is raised as a
          ' ScreenDataException, so the Catch below aborts the screen instead of leaving an
          ' outdated list.
          FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM = DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
          If Not FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM)
          Else
            ' The flag is True only while Initialize loads the list and goes back to False before
            ' the dependency permission is enabled.
            WFSV.IsSuppressEvents = True
            .CurrentServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
            WFSV.IsSuppressEvents = False
            .CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ENABLED
          End If
        Else
          .CurrentServiceContractIDFilterComboBox.Clear()
          .CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DISABLED
        End If
        ' The old order was picked in a dialog limited to the previous client, so both its id and
        ' its display text are cleared.
        .CurrentSalesOrderID = Nothing
        .CurrentSalesOrderIDFilterSelector.Value = Nothing
        ' The picker button needs a client because the selector dialog is filtered by it. With no
        ' client, the button is made invisible rather than disabled.
        If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
          .CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ENABLED
        Else
          .CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.INVISIBLE
        End If


        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        ' Called last, so the new State sees the cleared grid cache (no grid data) and the new
        ' filter values.
        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Any location change, whether a location is set or cleared, empties the stock cage location
  ''' text filter. With no location chosen, RefreshState then also disables that text box through
  ''' HasNoLocationIDFilter.
  ''' </summary>
  Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' We make the Child Filter Combobox SelectedValue empty if the Dependent Filter Combobox SelectedValue is empty
        If .LocationIDFilterComboBox.SelectedValue Is Nothing Then
          .StockCageStockLocationNameFilterTextBox.Value = Nothing
        End If


        If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
          .StockCageStockLocationNameFilterTextBox.Value = Nothing
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Asset status has no dependent filters. This handler only rechecks the Filter button, drops the
  ''' grid cache, hides the content once initialised and refreshes state.
  ''' </summary>
  Public Sub FilterAssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Asset type is the parent of both the model list and the service contract list. The model
  ''' combobox is reloaded for the new type, or cleared and disabled when no type is chosen. The
  ''' contract combobox is rebuilt when a client is also set. Both selections are cleared first, so
  ''' a model or contract from the old type cannot stay selected.
  ''' </summary>
  Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the Child Filter Combobox
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        ' Secondly, we refresh the Child Filter Combobox if the Parent Filter Combobox SelectedValue is available
        If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' Fetches the models for the chosen type only. A failed fetch becomes a
          ' ScreenDataException and aborts the screen.
          FILTER_PANEL_DATA.AssetModelID_CACHEITEM = DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
          If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
          Else
            WFSV.IsSuppressEvents = True
            ' Fills the combobox from the cached result, using the model id column as value and
            ' the model name column as display text.
            .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
            WFSV.IsSuppressEvents = False
            .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ENABLED
          End If
        Else
          .AssetModelIDFilterComboBox.Clear()
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DISABLED
        End If


        ' Same rule as in the client handler: the contract list needs both an asset type and a
        ' client.
        .CurrentServiceContractIDFilterComboBox.SelectedValue = Nothing
        ' Refresh the CurrentServiceContractID Filter Combobox
        If (.AssetTypeIDFilterComboBox.SelectedValue.HasValue And .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue) Then
          FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM = DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
          If Not FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM)
          Else
            WFSV.IsSuppressEvents = True
            .CurrentServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrentServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
            WFSV.IsSuppressEvents = False
            .CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ENABLED
          End If
        Else
          .CurrentServiceContractIDFilterComboBox.Clear()
          .CurrentServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DISABLED
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' A model change has no dependent lists. It only makes the cached grid result unusable and
  ''' resets the filtered flag, so the grid must be requeried through Filter.
  ''' </summary>
  Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Same flow as the other leaf filters. The manufacturer value is read again when a query or the
  ''' bulk add runs.
  ''' </summary>
  Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' The service contract filter is also cleared and rebuilt by the client and asset type handlers,
  ''' so this handler may run because of those changes as well as a direct user pick.
  ''' </summary>
  Public Sub CurrentServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Leaf filter with the same flow. Its value is passed as the last argument of the bulk add.
  ''' </summary>
  Public Sub CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Reacts to changes in the selector text. The bulk add uses Fields.CurrentSalesOrderID, not this
  ''' text, so the two are always set and cleared together elsewhere.
  ''' </summary>
  Public Sub CurrentSalesOrderIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' The serial number text goes unchanged to the bulk add. Each text change drops the grid cache,
  ''' so the grid shown never belongs to a different serial filter.
  ''' </summary>
  Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' RefreshState disables this text box when no location is chosen, and the location handler
  ''' empties it on every location change.
  ''' </summary>
  Public Sub StockCageStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If

        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Clear Filter sets this checkbox back to unchecked. Toggling it follows the same flow as the
  ''' other leaf filters.
  ''' </summary>
  Public Sub IsNotPendingTransferFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
        End If


        ' Firstly, we clear the grid cache
        Grid_DATA.CacheItem = Nothing
        ' If we are initialised - then we clear the cached parameter and reset our variables. This means the business logic will not attempt to pull the data from the cache, it will try and re-requery
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

#End Region

#Region "Refresh Control Permissions subroutine(s)"

  ''' <summary>
  ''' Works out two flags: dirty (the binder or the grid has changes) and valid (Grid_IsValid). The
  ''' modal layer of the menus, other windows, every filter control and the action buttons is
  ''' rewritten only when the dirty flag differs from the one remembered from the previous call.
  ''' Save is shown only when data is both dirty and valid. Cancel is shown when data is dirty or
  ''' when there is no SalesOrderID.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(interactionType As UserInteractionType, Optional gridName As String = Nothing)
    ' A Static local in an instance method keeps its value per instance between calls. It starts
    ' False, so a first call with clean data skips the modal block entirely.
    Static OldIsDirtyBinding As Boolean
    Dim f As Fields = _cfg.Fields
    Dim dataChangedBinding As Boolean = _cfg.DataBinder.IsDirty


    If _cfg.Fields.Grid.IsDirty Then dataChangedBinding = True

    ' Here we will test all grids that affect OK clicking
    Dim isValidBinding As Boolean = True
    If Not Grid_IsValid() Then
      isValidBinding = False
    End If


    ' Example: the first edit turns dirty True against a remembered False, so menus and filters
    ' are disabled and Filter, Clear, Edit and Add All are hidden. A second edit finds True equal
    ' to True and only rechecks Save and Cancel.
    If dataChangedBinding <> OldIsDirtyBinding Then
      OldIsDirtyBinding = dataChangedBinding
      ' Which Top and Left Menu you want to disable when a modal window is showing
      App.MainForm.IsModal = dataChangedBinding
      Dim isModalMenuPermissionType As PermissionType
      Dim isNotModalPermissionType As PermissionType
      ' While dirty, navigation and filter inputs are DISABLED and the action buttons INVISIBLE.
      ' Once clean, both go back to ENABLED.
      If dataChangedBinding Then
        isModalMenuPermissionType = PermissionType.DISABLED
        isNotModalPermissionType = PermissionType.INVISIBLE
      Else
        isModalMenuPermissionType = PermissionType.ENABLED
        isNotModalPermissionType = PermissionType.ENABLED
      End If
      App.MainForm.SetNonActiveWindows(isModalMenuPermissionType)
      App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.FilterAssetStatusIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.ManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.CurrentServiceContractIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.CurrentSalesOrderIDFilterSelector.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.CurrentSalesOrderIDFilterSelector_Button.ControlPermissions.ModalPermissionType = isNotModalPermissionType
      f.AssetSerialNoFilterTextBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.StockCageStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.IsNotPendingTransferFilterCheckBox.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = isNotModalPermissionType
      f.FilterPanelClearButton.ControlPermissions.ModalPermissionType = isNotModalPermissionType
      f.EditSalesOrderButton.ControlPermissions.ModalPermissionType = isNotModalPermissionType

      ' The grid's own modal layer changes only for GridChanged and DataSave. DataLoad, which the
      ' grid handlers in this class pass, leaves it as it was.
      Select Case interactionType
        Case UserInteractionType.GridChanged
          _cfg.Fields.Grid.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
        Case UserInteractionType.DataLoad
        Case UserInteractionType.DataSave
          _cfg.Fields.Grid.ControlPermissions.ModalPermissionType = isModalMenuPermissionType
      End Select
      f.Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.ModalPermissionType = isNotModalPermissionType

      Grid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = isModalMenuPermissionType

    End If

    If dataChangedBinding AndAlso isValidBinding Then
      f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
    Else
      f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
    End If
    ' With no SalesOrderID, Cancel stays visible even when nothing is dirty, because
    ' CancelButton_Click then closes the screen.
    If dataChangedBinding OrElse f.SalesOrderID Is Nothing Then
      f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ENABLED
    Else
      f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.INVISIBLE
    End If


    ' Applied on every call, even when the modal block above was skipped.
    f.Grid.ApplyPermissionType()
  End Sub

  ''' <summary>
  ''' An invisible grid, or one with no data table, is counted as valid. Otherwise a row whose
  ''' COLUMN_ISVALID is False makes the grid invalid. When no row is invalid but the grid is dirty,
  ''' the result comes from checking the current row, which may not have been stamped by
  ''' Grid_GridChanged yet.
  ''' </summary>
  Public Function Grid_IsValid() As Boolean
    Dim f As Fields = _cfg.Fields

    If f.Grid.ControlPermissions.CurrentPermissionType = PermissionType.INVISIBLE OrElse f.Grid.Data Is Nothing Then Return True

    With f.Grid.Data.AsEnumerable()
      Dim anyInvalid As Boolean = .Any(Function(row) Not (row.Field(Of Boolean?)(Grid_Columns.COLUMN_ISVALID.ColumnName)))
      If Not anyInvalid AndAlso f.Grid.IsDirty Then
        ' Lets test the current row regardless
        Return Grid_RowIsValid(f.Grid.CurrentRow(True))
      Else
        Return Not anyInvalid
      End If

    End With


  End Function

  ''' <summary>
  ''' A row is valid whenever it exists. There are no per-column rules, so a Nothing row is the only
  ''' case that returns False.
  ''' </summary>
  Public Function Grid_RowIsValid(row As GridRow) As Boolean
    Dim f As Fields = _cfg.Fields


    Return row IsNot Nothing
  End Function

#End Region

#Region "Refresh State"
  ''' <summary>
  ''' Builds the snapshot from SalesOrderID being absent or present, whether grid data exists,
  ''' whether a location filter is chosen, and IsOpenTransfer matched exactly against False. Grid
  ''' data counts as absent when there is no cache item or its table is empty. OrElse stops Data
  ''' from being read on a missing item.
  ''' </summary>
  Protected Function GetState() As State
    Dim f As Fields = _cfg.Fields


    Return New State(f.SalesOrderID Is Nothing,
                     f.SalesOrderID IsNot Nothing,
                     Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
                     If(f.LocationIDFilterComboBox.SelectedValue Is Nothing, True, False),
                      GeneralHelpers.ExactMatch(f.IsOpenTransfer, False))
  End Function

  ' We will not call Refresh unless we are actually changing state
  Public Sub RefreshState()
    ' Resets each control's state layer, sets flags from the new snapshot, then applies them in
    ' the same order. A control that was reset but not applied would keep its old look. Example:
    ' with no SalesOrderID, Edit Sales Order becomes invisible; with no grid data or a closed
    ' transfer, Add All becomes invisible.
    Try
      With _cfg.Fields

        ' Stored before any permission work, so CurrentState reflects this pass even if a later
        ' step throws.
        _currentState = GetState()
        ' Start with MainTab
        .MainTab.ControlPermissions.ResetState()
        If .Tabs.SelectedTab = .MainTab.Name Then
          .MainTab.ControlPermissions.ResetState()
        End If
        ' Start with MainSaveButton
        If .Tabs.SelectedTab = .MainTab.Name Then
          .MainSaveButton.ControlPermissions.ResetState()

        End If
        .StockCageStockLocationNameFilterTextBox.ControlPermissions.ResetState()
        .EditSalesOrderButton.ControlPermissions.ResetState()
        .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.ResetState()
        ' The stock cage text filter only makes sense with a location chosen, so it is disabled
        ' when the location is empty.
        If _currentState.HasNoLocationIDFilter Then
          .StockCageStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.DISABLED
        End If

        ' A closed transfer disables the whole Main tab, and Save as well while that tab is
        ' showing.
        If _currentState.IsNotOpenTransfer Then
          .MainTab.ControlPermissions.StatePermissionType = PermissionType.DISABLED
          If .Tabs.SelectedTab = .MainTab.Name Then
            .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DISABLED
          End If
        End If

        If _currentState.Add Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.INVISIBLE
        End If

        ' Add All is hidden when there is nothing in the grid to transfer, and again below when
        ' the transfer is not open. Either condition is enough.
        If _currentState.HasNoGridData Then
          .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.StatePermissionType = PermissionType.INVISIBLE
        End If

        If _currentState.IsNotOpenTransfer Then
          .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.StatePermissionType = PermissionType.INVISIBLE
        End If


        ' Applied in the same order as the resets at the top, with Save applied last, after its
        ' tab.
        .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
        .Main_SalesOrderTransferLine_AddAllButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
        If .Tabs.SelectedTab = .MainTab.Name Then
          .MainTab.ControlPermissions.ApplyPermissionType()
        End If
        ' End with MainSaveButton
        If .Tabs.SelectedTab = .MainTab.Name Then
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End If

      End With
    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(
        exScreenData,
        exScreenData.Message,
        exScreenData.ParameterText,
        exScreenData.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

#End Region

#Region "Click Panel subroutines"

  ''' <summary>
  ''' Does nothing unless Save is currently ENABLED, which Main_RefreshControlPermissions allows
  ''' only for dirty, valid data. The result of Grid_Save decides what follows. Full success
  ''' refreshes the whole screen. Otherwise only the grid is reloaded, and if rows failed their
  ''' count is shown. Example: if 3 rows fail, the message begins "3 record(s) could not be saved".
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim allSave As Boolean = True
    Dim allObjectsSave As Boolean = True

    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ENABLED Then

        If allSave Then
          If allObjectsSave Then
            ' Normally, you would save all your grids in one event
            allObjectsSave = _cfg.DataBinder.Grid_Save()
          End If
          If .Grid.IsPartialSuccess Then
          End If
          If .Grid.HasError Then
            ' Kept on the grid and read again after Refresh_Grid, below, to fill the dialog.
            .Grid.SaveErrorMessage = $"{ .Grid.ErrorCount } record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
          Else
            .Grid.SaveErrorMessage = Nothing
          End If
        End If

        ' The whole-screen Refresh runs only after a fully successful save. A failed save reloads
        ' just the grid.
        If allSave And allObjectsSave Then
          _cfg.Refresh()
        ElseIf allSave Then
          _cfg.DataBinder.Refresh_Grid()
          If .Grid.HasError Then
            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
          End If
        End If


      End If
    End With

  End Sub

  ''' <summary>
  ''' With no SalesOrderID, the screen closes. Before CloseScreen, the binder's dirty flag is
  ''' cleared and permissions are recomputed as DataSave, so the modal layer matches the cleared
  ''' flag. With a SalesOrderID, the grid's counters are reset and the screen is refreshed.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      If Not .SalesOrderID.HasValue Then
        _cfg.DataBinder.IsDirty = False
        Main_RefreshControlPermissions(UserInteractionType.DataSave, Nothing)
        MainForm.CloseScreen(_cfg)
      Else
        _cfg.Fields.Grid.ResetCounts()
        _cfg.Refresh()
      End If
    End With

  End Sub
#End Region

#Region "Grid Leave subroutine(s)"

  ''' <summary>
  ''' When focus leaves the grid, a new row that fails Grid_RowIsValid is deleted. AndAlso stops at
  ''' the first check that fails, so IsNewRow is read only when a current row exists.
  ''' </summary>
  Friend Sub Grid_Leave(sender As Object, e As EventArgs)
    Dim f As Fields = _cfg.Fields


    If f.Grid.CurrentRow(False) IsNot Nothing AndAlso f.Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(f.Grid.CurrentRow(False)) Then
      f.Grid.DeleteCurrentRow()
    End If
  End Sub


#End Region


#Region "Other custom subroutine(s)"

  ''' <summary>
  ''' Asks the user to confirm, using the current grid row count, then runs the bulk add with every
  ''' filter value plus SalesOrderID rather than a list of rows. Returns False when the user answers
  ''' No, in which case nothing else happens, or when the call fails. The screen is refreshed after
  ''' every call that was run.
  ''' </summary>
  Friend Function SalesOrderTransferLine_AddAllServiceContract() As Boolean
    Dim f As Fields = _cfg.Fields
    ' Example: a grid holding 12 rows asks whether to transfer all 12 Asset(s). The grid's data
    ' table must exist here.
    Dim message As String = $"Are you sure you want to transfer all { f.Grid.Data.Rows.Count } Asset(s) to this Consignment Order?"
    If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then Return False

    Dim result As GALROREN.Common.DAL.Framework.ProcResult
    Dim ok As Boolean = True

    ' The arguments are positional and must stay in the order of the trailing parameter comments.
    ' Unset comboboxes and text boxes pass their empty values.
    result = DataLayer.SalesOrderTransferLine_AddAllServiceContract.Execute(
                 f.AssetModelIDFilterComboBox.SelectedValue, ' @AssetModelID int = Null,
                   f.AssetSerialNoFilterTextBox.Value, ' @AssetSerialNo dbo.GALRORENName = Null,
                   f.AssetTypeIDFilterComboBox.SelectedValue, ' @AssetTypeID int = Null,
                   f.ConsignmentClientIDFilterComboBox.SelectedValue, ' @ConsignmentClientID int = Null,
                   f.CurrentSalesOrderID, ' @CurrentSalesOrderID int = Null,
                   f.CurrentServiceContractIDFilterComboBox.SelectedValue, ' @CurrentServiceContractID int = Null,
                   f.FilterAssetStatusIDFilterComboBox.SelectedValue, ' @FilterAssetStatusID int = Null,
                   f.LocationIDFilterComboBox.SelectedValue, ' @LocationID int = Null,
                   f.ManufacturerIDFilterComboBox.SelectedValue, ' @ManufacturerID int = Null,
                   f.SalesOrderID, ' @SalesOrderID int = Null,
                   f.StockCageStockLocationNameFilterTextBox.Value, ' @StockCageStockLocationName dbo.GALRORENName = Null,
                   f.CriticalFailureCategoryIDFilterComboBox.SelectedValue) ' @CriticalFailureCategoryID int = null

    ' Only errors that are not validation errors are logged. The user sees the user message in
    ' both cases, and the method returns False.
    If Not result.Success Then
      ok = False
      If result.IsNotValidation Then
        MainForm.LogScreenProcResultError(result)
      End If
      MessageBoxHelper.ShowOK(result.UserErrorMessage)
    End If

    ' Runs whether or not the call succeeded.
    _cfg.Refresh()

    Return ok
  End Function

#End Region


End Class

End Namespace
