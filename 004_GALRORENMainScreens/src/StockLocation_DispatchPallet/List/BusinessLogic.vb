#Region "Option Statements"

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region "Imports Statements"

Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.StockLocation_DispatchPallet.Details
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports System.Configuration

#End Region

Namespace StockLocation_DispatchPallet.List

''' <summary>
''' Event logic for the stock location dispatch pallet list screen, including the name superfilter
''' that locks the other filters.
''' </summary>
Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration

  Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub


  ''' <summary>
  ''' Superfilter state. The flag is True while a name is entered. The five values hold the other
  ''' filters as they were just before the name was entered.
  ''' </summary>
  Private _isDispatchPalletStockLocationNameSuperFilterActive As Boolean
  Private _LocationIDLockValue As Nullable(Of Integer)
  Private _StockLocationStockLocationIDLockValue As Nullable(Of Integer)
  Private _DispatchLoadIDLockValue As Nullable(Of Integer)
  Private _DispatchOrderIDLockValue As Nullable(Of Integer)
  Private _FilterStockLocationStatusIDLockValue As Nullable(Of Integer)


  ''' <summary>
  ''' Handles screen shortcuts. Every recognised key returns at once, so only one action runs per
  ''' key press. F11 and Alt-C are taken here without doing anything. Any exception sets the abort
  ''' flag, and Finally then reports a critical error.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      With _cfg

        '  F11 Key
        If (e.KeyCode = Keys.F11) Then
          Exit Sub
        End If

        '  ALT-C
        If (e.Alt And (e.KeyCode = Keys.C)) Then
          Exit Sub
        End If

        '  F4 Key
        If (e.KeyCode = Keys.F4) Then

          ' A zero-width filter column means the panel is collapsed, so the expand button is the
          ' one to highlight.
          If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If

          Exit Sub

        End If

        '  ALT-F Key
        If ((e.Alt) And (e.KeyCode = Keys.F)) Then

          ' The shortcut acts only when the button has full access. Otherwise the key is still
          ' consumed.
          If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess) Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, EventArgs.Empty)
          End If

          Exit Sub

        End If


        '  ALT-L Key
        If ((e.Alt) And (e.KeyCode = Keys.L)) Then

          ' Same permission rule as Alt-F, applied to the clear button.
          If (.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess) Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, EventArgs.Empty)
          End If

          Exit Sub


        End If

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                               "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                               "KeyDown")
    Catch ex As Exception
      ' If an exception is thrown during initialisation, set ABORT flag in Configuration
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                               "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                               "KeyDown")
    Finally
      ' If ABORT flag in Configuration has been set, then do appropriate processing
      If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

	
  ''' <summary>
  ''' The grid is initialised only once. It is reloaded when the screen is not yet initialised, when
  ''' the grid is dirty or when the cached grid data is no longer valid.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

    With _cfg
      ' Identify if the screen has been (re)set to its 'default' state, and initialise the Grid.
      If (Not .Fields.Grid.IsInitialised) Then
        .Fields.Grid.Initialise()
      End If
      ' If the Grid is dirty or the screen is loading from a previous screen or other events, refresh the grid.
      If (Not _cfg.IsInitialised OrElse .Fields.Grid.IsDirty OrElse (Not Grid_DATA.IsValid)) Then
        _cfg.DataBinder.Refresh_Grid()
        ' The grid only gets full access once it has been filled.
        .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
      End If
    End With

  End Sub

	''' <summary>
	''' Only the edit button is handled, and other button names are ignored. A row with no stock
	''' location ID opens nothing.
	''' </summary>
	Public Sub Grid_ButtonClick(ByVal sender As System.Object,
                              ByVal buttonName As String, ByVal row As GridRow)

    With _cfg.Fields
      Select Case buttonName
        Case .Grid_Columns.EditStockLocation_DispatchPalletButton.Name
          If (row.Value(StockLocation_DispatchPallet.List.Fields.Grid_Columns.DispatchPalletStockLocationID) IsNot Nothing) Then
            ' Option Strict needs this explicit conversion of the cell value to the spawn
            ' parameter's nullable type.
            App.MainForm.OpenScreen(GetType(StockLocation_DispatchPallet.Details.Configuration),
                      New StockLocation_DispatchPallet.Details.SpawnParameters With {.StockLocationID = CType(row.Value(StockLocation_DispatchPallet.List.Fields.Grid_Columns.DispatchPalletStockLocationID), System.Nullable(Of Integer))}, False)
          End If
      End Select
    End With

  End Sub


  ''' <summary>
  ''' Opens the pallet on double-click when the edit button has full access. A read-only user can
  ''' also open it if the button is neither a data action nor modal. With any other permission, a
  ''' double-click does nothing.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, row As GridRow)

    With _cfg.Fields
      If .Grid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
        Grid_ButtonClick(sender, .Grid_Columns.EditStockLocation_DispatchPalletButton.Name, row)
      ElseIf .Grid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnlyAccess AndAlso
        .Grid_Columns.EditStockLocation_DispatchPalletButton.IsDataAction = False AndAlso
        .Grid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.IsModal = False Then
        Grid_ButtonClick(sender, .Grid_Columns.EditStockLocation_DispatchPalletButton.Name, row)
      End If
    End With

  End Sub

	''' <summary>
	''' Dropping the cached grid data makes the refresh load rows for the current filter criteria
	''' instead of the old cache.
	''' </summary>
	Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    With _cfg.Fields
      ' If necessary, override the "default" loaded 'datatable' with our Filter criteria
      Grid_DATA.CacheItem = Nothing

      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With

  End Sub

	''' <summary>
	''' Resets the superfilter before clearing the name box. If clearing the name raises
	''' TextChanged, the handler sees the flag as False. It then does not write old saved values
	''' back over the filters cleared here.
	''' </summary>
	Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    With _cfg.Fields
      ' In any case, you do clear the 'datatable'
      Grid_DATA.CacheItem = Nothing

      ' set Spawn values here
      _cfg.SpawnParameters = Nothing

      ResetSuperFilterValues()


      ' Carry out any screen-specific changes after the Fields have been reset
      .DispatchPalletStockLocationNameFilterTextBox.Value = Nothing
      .LocationIDFilterComboBox.SelectedValue = Nothing
      ' Stock location is cleared with 0 and status with -1, unlike the other filters, which take
      ' Nothing. Location is cleared first, so its handler has already emptied the stock location
      ' list.
      .StockLocationStockLocationIDFilterComboBox.SelectedValue = 0
      .DispatchLoadIDFilterComboBox.SelectedValue = Nothing
      .DispatchOrderIDFilterComboBox.SelectedValue = Nothing
      .FilterStockLocationStatusIDFilterComboBox.SelectedValue = -1

      ' Set to False before Refresh so the refresh runs as an unfiltered load.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With

  End Sub

  ''' <summary>
  ''' Collapses the filter panel and moves focus into the content panel, starting from its first
  ''' control.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
  End Sub

  ''' <summary>
  ''' Expands the filter panel and puts focus on the first filter.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Runs on every name change, both while loading and refreshing the filters. A non-empty name
  ''' turns the superfilter on once. It saves the five other filter values, clears them and locks
  ''' them read-only. Typing more while it is active leaves them alone. Emptying the name while
  ''' active writes the saved values back and unlocks the filters.
  ''' </summary>
  Public Sub DispatchPalletStockLocationNameFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        ' Check overall validity of screen status
        If _cfg.DataBinder.Filters_IsValid = True Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnlyAccess
        End If


        '  SUPERFILTER
        '  DispatchPalletStockLocationNameFilterTextBox_TextChanged is common to both the LoadFilters and RefreshFilters.
        '  ======================================================================================================================
        If (.DispatchPalletStockLocationNameFilterTextBox.Value Is Nothing) Then

          ' FRIEND SUPERFILTER IS NOT ACTIVE
          If (_isDispatchPalletStockLocationNameSuperFilterActive = False) Then
            ' Field valuechange code peforms the same for super filters
          Else
            '   FRIEND SUPERFILTER WAS ACTIVE
            _isDispatchPalletStockLocationNameSuperFilterActive = False

            ' Restore the field values to their pre-superfilter values
            .LocationIDFilterComboBox.SelectedValue = _LocationIDLockValue
            ' Location is restored before stock location because the location handler blanks stock
            ' location and reloads its list. Restoring in the other order would lose the saved
            ' stock location.
            .StockLocationStockLocationIDFilterComboBox.SelectedValue = _StockLocationStockLocationIDLockValue
            .DispatchLoadIDFilterComboBox.SelectedValue = _DispatchLoadIDLockValue
            .DispatchOrderIDFilterComboBox.SelectedValue = _DispatchOrderIDLockValue
            .FilterStockLocationStatusIDFilterComboBox.SelectedValue = _FilterStockLocationStatusIDLockValue

            ' Revert them back to unlocked
            .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
            .DispatchLoadIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
            .DispatchOrderIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
            .FilterStockLocationStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
          End If

        Else

          '   ACTIVATE SUPERFILTER
          If (_isDispatchPalletStockLocationNameSuperFilterActive = False) Then

            ' The flag is set on the first non-empty name only. Later keystrokes then skip this
            ' block and cannot overwrite the saved values with the Nothing written below.
            _isDispatchPalletStockLocationNameSuperFilterActive = True

            ' Store the previous values
            _LocationIDLockValue = .LocationIDFilterComboBox.SelectedValue
            _StockLocationStockLocationIDLockValue = .StockLocationStockLocationIDFilterComboBox.SelectedValue
            _DispatchLoadIDLockValue = .DispatchLoadIDFilterComboBox.SelectedValue
            _DispatchOrderIDLockValue = .DispatchOrderIDFilterComboBox.SelectedValue
            _FilterStockLocationStatusIDLockValue = .FilterStockLocationStatusIDFilterComboBox.SelectedValue

            ' And set the values to "NOTHING". This will invoke the "normal" .FieldValueChanged() code.
            .LocationIDFilterComboBox.SelectedValue = Nothing
            .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
            .DispatchLoadIDFilterComboBox.SelectedValue = Nothing
            .DispatchOrderIDFilterComboBox.SelectedValue = Nothing
            .FilterStockLocationStatusIDFilterComboBox.SelectedValue = Nothing

            ' Lock them
            .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnlyAccess
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnlyAccess
            .DispatchLoadIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnlyAccess
            .DispatchOrderIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnlyAccess
            .FilterStockLocationStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnlyAccess

          Else
            '   SUPERFILTER WAS ACTIVE
          End If
        End If
        '  ======================================================================================================================


        ' This should ONLY be set to Nothing on datachange of content field(s)
        Grid_DATA.CacheItem = Nothing
        ' Only after the screen is initialised. Values set during the first load must not hide the
        ' content panel or reset the filter-clicked state.
        If _cfg.IsInitialised = True Then
          ' Set Filter Button Clicked to False
          _cfg.IsFilterButtonClicked = False

          ' Set the Content Panel to Hidden
          _cfg.SetContentPanelVisibility(False)
        End If

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "DispatchPalletStockLocationNameFilterTextBox_TextChanged")
    Catch ex As Exception
      ' If an exception is thrown during initialisation, set ABORT flag in Configuration
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "DispatchPalletStockLocationNameFilterTextBox_TextChanged")
    Finally
      ' If ABORT flag in Configuration has been set, then do appropriate processing
      If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' A new location always drops the chosen stock location and reloads that list for the location.
  ''' With no location, the stock location list is emptied and made read-only. A failed fetch throws
  ''' ScreenDataException, which aborts the screen.
  ''' </summary>
  Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        ' Check overall validity of screen status
        If _cfg.DataBinder.Filters_IsValid = True Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnlyAccess
        End If
        .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

				If (.LocationIDFilterComboBox.SelectedValue IsNot Nothing) Then
					FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
					If (Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM, False, False)

					' Events are suppressed while the list is filled, so loading items does not
					' run the stock location change handler.
					RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
					.StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
					RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
					.StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
				Else
					.StockLocationStockLocationIDFilterComboBox.Clear()
					.StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnlyAccess
				End If
				' Kept in step with the combo, including Nothing when no location is chosen.
				FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

        ' This should ONLY be set to Nothing on datachange of content field(s)
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised = True Then
          ' Set Filter Button Clicked to False
          _cfg.IsFilterButtonClicked = False

          ' Set the Content Panel to Hidden
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "LocationIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      ' If an exception is thrown during initialisation, set ABORT flag in Configuration
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "LocationIDFilterComboBox_SelectedValueChanged")
    Finally
      ' If ABORT flag in Configuration has been set, then do appropriate processing
      If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub


  Public Sub StockLocationStockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        ' Check overall validity of screen status
        If _cfg.DataBinder.Filters_IsValid = True Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnlyAccess
        End If


        ' This should ONLY be set to Nothing on datachange of content field(s)
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised = True Then
          ' Set Filter Button Clicked to False
          _cfg.IsFilterButtonClicked = False

          ' Set the Content Panel to Hidden
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "StockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      ' If an exception is thrown during initialisation, set ABORT flag in Configuration
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "StockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
    Finally
      ' If ABORT flag in Configuration has been set, then do appropriate processing
      If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub DispatchLoadIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        ' Check overall validity of screen status
        If _cfg.DataBinder.Filters_IsValid = True Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnlyAccess
        End If


        ' This should ONLY be set to Nothing on datachange of content field(s)
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised = True Then
          ' Set Filter Button Clicked to False
          _cfg.IsFilterButtonClicked = False

          ' Set the Content Panel to Hidden
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "DispatchLoadIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      ' If an exception is thrown during initialisation, set ABORT flag in Configuration
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "DispatchLoadIDFilterComboBox_SelectedValueChanged")
    Finally
      ' If ABORT flag in Configuration has been set, then do appropriate processing
      If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub DispatchOrderIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        ' Check overall validity of screen status
        If _cfg.DataBinder.Filters_IsValid = True Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnlyAccess
        End If


        ' This should ONLY be set to Nothing on datachange of content field(s)
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised = True Then
          ' Set Filter Button Clicked to False
          _cfg.IsFilterButtonClicked = False

          ' Set the Content Panel to Hidden
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "DispatchOrderIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      ' If an exception is thrown during initialisation, set ABORT flag in Configuration
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "DispatchOrderIDFilterComboBox_SelectedValueChanged")
    Finally
      ' If ABORT flag in Configuration has been set, then do appropriate processing
      If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub FilterStockLocationStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields

        ' Check overall validity of screen status
        If _cfg.DataBinder.Filters_IsValid = True Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnlyAccess
        End If


        ' This should ONLY be set to Nothing on datachange of content field(s)
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised = True Then
          ' Set Filter Button Clicked to False
          _cfg.IsFilterButtonClicked = False

          ' Set the Content Panel to Hidden
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "FilterStockLocationStatusIDFilterComboBox_SelectedValueChanged")
    Catch ex As Exception
      ' If an exception is thrown during initialisation, set ABORT flag in Configuration
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                              "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_DispatchPallet\StockLocation_DispatchPallet.List\BusinessLogic.vb",
                              "FilterStockLocationStatusIDFilterComboBox_SelectedValueChanged")
    Finally
      ' If ABORT flag in Configuration has been set, then do appropriate processing
      If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Forgets the superfilter and its saved values and unlocks the five filters. It does not change
  ''' any filter's current value.
  ''' </summary>
  Friend Sub ResetSuperFilterValues()
    With _cfg.Fields
      ' Assigning Nothing to a Boolean sets it to False.
      _isDispatchPalletStockLocationNameSuperFilterActive = Nothing


      _LocationIDLockValue = Nothing
      _StockLocationStockLocationIDLockValue = Nothing
      _DispatchLoadIDLockValue = Nothing
      _DispatchOrderIDLockValue = Nothing
      _FilterStockLocationStatusIDLockValue = Nothing

      .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
      .StockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
      .DispatchLoadIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
      .DispatchOrderIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
      .FilterStockLocationStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
    End With
  End Sub

End Class
End Namespace
