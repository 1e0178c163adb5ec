#Region " Imports "

Imports RalnoRo.Reporting.Enums
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Toolbar
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.StockLocation_StockAnalysis.Excel
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Stocktake.Details
Imports GALROREN.Main.Screens.StocktakeStockLocation_HandlingUnit.Editor
Imports GALROREN.Main.Screens.StocktakeStockLocation_StockCage.Editor
Imports GALROREN.Main.Screens.StockLocation_HandlingUnit.Details
Imports GALROREN.Main.Screens.StockLocation_StockCage.Details

#End Region

Namespace StockLocation_StockAnalysis.List

''' <summary>
''' Event handling for the stock analysis list screen. Every handler works on the shared
''' Configuration, and the screen state comes from whether the grid has loaded data.
''' </summary>
Public Class BusinessLogic

#Region " Private "

	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' This field is Nothing until RefreshState has run at least once.
	''' </summary>
	Private _currentState As State

#End Region

#Region " Internal "

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region " Methods "

#Region " ScreenWindow "

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

    ''' <summary>
    ''' Every tab change refreshes the whole screen, whichever tab is chosen.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
        ' Refresh the screen, because the status of this screen can be changed in job screen as well. and we use prefillstate.
        _cfg.Refresh()
    End Sub

#End Region

#Region " Toolbar "

    Public Sub ExportToExcelButton_Click(sender As Object, e As EventArgs)
        ' The report is built from the filter controls as they stand at click time. Export is
        ' read-only whenever the grid has been cleared by a filter change, so these values match
        ' the loaded grid.
        With _cfg.Fields
            Try
                ' Get a reporting helper, pass in the  BusinessDetail object and blank values
                Dim ReportHelper As New ReportHelper(New Report(
                                                         .StockLocationNameFilterTextBox.Value,
                                                         .AssetTypeIDFilterComboBox.SelectedValue,
                                                         .LocationIDFilterComboBox.SelectedValue,
                                                         .ParentStockLocationStockLocationIDFilterComboBox.SelectedValue,
                                                         .ConsignmentClientIDFilterComboBox.SelectedValue,
                                                         .HasMixedStatusFilterCheckBox.IsChecked.Value,
                                                         .HasAssetFilterCheckBox.IsChecked.Value,
                                                         .IsAllDestructionApprovedFilterCheckBox.IsChecked.Value,
                                                         .IsAllDispatchApprovedFilterCheckBox.IsChecked.Value))

                ' OpenAsExcel returns False on failure and leaves the reason in ErrorMessage for
                ' the user.
                If Not ReportHelper.OpenAsExcel(Nothing, Nothing) Then
                    MessageBoxHelper.ShowOK(ReportHelper.ErrorMessage, False)
                End If
            Catch ex As CacheItemException
                MainForm.LogCustomMethodException(ex)

                MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Exit Sub
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)

                Exit Sub
            End Try
        End With
    End Sub

#End Region

#Region " KEYDOWN "

    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                ' F11 and Alt+C return here without any action on this screen.
                If e.KeyCode = Keys.F11 Then
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    Exit Sub
                ElseIf e.KeyCode = Keys.F4 Then
                    ' A width of zero on the expanded filter panel column means the panel is
                    ' collapsed, so F4 highlights the expand button; otherwise it highlights the
                    ' collapse button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    ' The shortcut follows the Filter button's permission. When the filters are
                    ' invalid the button is read-only, and Alt+F does nothing rather than bypass
                    ' it.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    ' Alt+L is likewise ignored unless the Clear button has full permission.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            ' Both catches only set the abort flag. The critical error is raised once here, and
            ' also when the flag was already set without an exception in this handler.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

	'---------------------------------------------------------------------------------------------------------------------------
	'GRID TAB DOCUMENTATION
	'---------------------------------------------------------------------------------------------------------------------------
	'#Include file="~/../GALROREN.Help/Doc/GridTab.xml" path="Documentation/GridTab_Methods/RefreshGrids_GridTab/*" 
	'---------------------------------------------------------------------------------------------------------------------------

	'#Include file="~/../GALROREN.Help/Doc/GridTab.xml" path="Documentation/GridTab_Methods/RefreshGrids_GridTab/method[@name='RefreshGrids_GridTab']/summary/node()" 
	'#Include file="~/../GALROREN.Help/Doc/GridTab.xml" path="Documentation/GridTab_Methods/RefreshGrids_GridTab/method[@name='RefreshGrids_GridTab']/remarks/node()" 
	Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
		'This event will be raised when the Grid Tab has been selected (or reselected).
		With _cfg.Fields
			' The grid is initialised on first selection of the tab, not when the screen opens.
			If Not .Grid.IsInitialised Then
				.Grid.Initialise()
			End If

			' Data is pulled again only before the screen is initialised, when the grid is dirty,
			' or when the cached data is invalid. Reselecting the tab otherwise keeps the current
			' rows.
			If Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
				'Refresh the Grid ComponentArts_Grid display.
				'------------------------------------------------------------------------------
				'This will force a data pull, then fall into the grid Rebind event.
				'------------------------------------------------------------------------------
				_cfg.DataBinder.Refresh_Grid()

				' The grid's dependency permission is raised to Full only after a data refresh has
				' been started.
				.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
			End If
		End With
	End Sub

#Region " GRIDS "

#Region " Grid_ButtonClick "

	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

		With _cfg.Fields
			Select Case buttonName
				Case "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
					' Every button first requires CalcStockLocationStockAnalysisID; a row without
					' it does nothing. The value passed on is StockLocationID, not the column that
					' was checked.
					If row.Value(Fields.Grid_Columns.CalcStockLocationStockAnalysisID) IsNot Nothing Then
						App.MainForm.OpenScreen(GetType(StockLocation_StockCage.Details.Configuration), New StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = DirectCast(row.Value(Fields.Grid_Columns.StockLocationID), Integer?)}, False)

					Else
						Exit Select
					End If

				Case "GRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"
					If row.Value(Fields.Grid_Columns.CalcStockLocationStockAnalysisID) IsNot Nothing Then
						App.MainForm.OpenScreen(GetType(StockLocation_HandlingUnit.Details.Configuration), New StockLocation_HandlingUnit.Details.SpawnParameters With {.StockLocationID = DirectCast(row.Value(Fields.Grid_Columns.StockLocationID), Integer?)}, False)

					Else
						Exit Select
					End If

				Case "GRID_EDITSTOCKTAKEBUTTON"
					If row.Value(Fields.Grid_Columns.CalcStockLocationStockAnalysisID) IsNot Nothing Then
						' LastOpenStocktakeID may be Nothing, and DirectCast then gives an empty
						' Integer? to the stocktake screen. A boxed value of any type other than
						' Integer would throw InvalidCastException.
						App.MainForm.OpenScreen(GetType(Stocktake.Details.Configuration), New Stocktake.Details.SpawnParameters With {.StocktakeID = DirectCast(row.Value(Fields.Grid_Columns.LastOpenStocktakeID), Integer?)}, False)

					Else
						Exit Select
					End If
				Case "GRID_ADDSTOCKTAKESTOCKLOCATION_STOCKCAGEBUTTON"
					If row.Value(Fields.Grid_Columns.CalcStockLocationStockAnalysisID) IsNot Nothing Then
						' The stock cage and handling unit checks are independent, so a row with
						' both flags set opens both editors in turn. CBool turns Nothing into
						' False.
						If CBool(row.Value(Fields.Grid_Columns.IsStockCage)) Then
							Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(StocktakeStockLocation_StockCage.Editor.Configuration), New StocktakeStockLocation_StockCage.Editor.SpawnParameters With {.StockLocationID = DirectCast(row.Value(Fields.Grid_Columns.StockLocationID), Integer?)})

							' The list is refreshed after any result other than Cancel. It is also
							' refreshed after a cancelled dialog when HasRowVersionValidation is
							' set.
							If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
								_cfg.Refresh()
							End If
						End If

						If CBool(row.Value(Fields.Grid_Columns.IsHandlingUnit)) Then
							' The handling unit editor takes the row's StockLocationID as
							' HandlingUnitStockLocationID.
							Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(StocktakeStockLocation_HandlingUnit.Editor.Configuration), New StocktakeStockLocation_HandlingUnit.Editor.SpawnParameters With {.HandlingUnitStockLocationID = DirectCast(row.Value(Fields.Grid_Columns.StockLocationID), Integer?)})

							If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
								_cfg.Refresh()
							End If
						End If


					Else
						Exit Select
					End If


			End Select

		End With

	End Sub

#End Region

#End Region

#Region " FILTERS "

#Region " FilterButton_Click "

	Public Sub FilterButton_Click(sender As Object, e As EventArgs)
		'This event will be raised when the screen is first initialised.
		With _cfg.Fields
			'Clear the List.
			Grid_DATA.CacheItem = Nothing

			' The flag is set before Refresh so that the refresh treats the filters as applied.
			' Clearing the cache item first makes the refresh pull data rather than reuse the old
			' list.
			_cfg.IsFilterButtonClicked = True

			_cfg.Refresh()
		End With
	End Sub

#End Region

#Region " ClearFilterButton_Click "

	''' <summary>
	''' This does the same as Filter, but with IsFilterButtonClicked False and with fresh spawn
	''' parameters.
	''' </summary>
	Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
		'This event will be raised when the screen is first initialised.
		With _cfg.Fields
			'Clear the List.
			Grid_DATA.CacheItem = Nothing

			'Clear all of the parameters.
			_cfg.SpawnParameters = New SpawnParameters

			'Clear all filters.
			.StockLocationNameFilterTextBox.Value = Nothing
			.AssetTypeIDFilterComboBox.SelectedValue = Nothing
			.LocationIDFilterComboBox.SelectedValue = Nothing
			.ParentStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
			.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
			' The cleared state is not all empty: mixed status becomes False, as on first load,
			' assets becomes True, and both approval flags become False.
			.HasMixedStatusFilterCheckBox.IsChecked = False
			.HasAssetFilterCheckBox.IsChecked = True
			.IsAllDestructionApprovedFilterCheckBox.IsChecked = False
			.IsAllDispatchApprovedFilterCheckBox.IsChecked = False

			_cfg.IsFilterButtonClicked = False

			'Refresh the screen.
			_cfg.Refresh()
		End With
	End Sub

#End Region

#Region " CollapseFilterButton_Click "

	Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
		'This event will be raised when the user clicks on the ExpandCollapseButton.
		'------------------------------------------------------------------------------
		'This must be the very first line of code, because the property changes the 
		'state, data and permissions of the ExpandCollapseButton_Click control.  
		'If a control state change takes place BEFORE this, then it will be reversed!
		'------------------------------------------------------------------------------
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

		' Focus moves to the first control of the content panel. FindPanelById must return a
		' TableLayoutPanel with at least one control, or the cast or Controls(0) throws.
		_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
	End Sub

#End Region

#Region " ExpandFilterButton_Click "

	Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
		'This event will be raised when the user clicks on the ExpandCollapseButton.
		'------------------------------------------------------------------------------
		'This must be the very first line of code, because the property changes the 
		'state, data and permissions of the ExpandCollapseButton_Click control.  
		'If a control state change takes place BEFORE this, then it will be reversed!
		'------------------------------------------------------------------------------
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

		' The expand handler moves focus to the first filter instead.
		_cfg.SelectFirstFilter()
	End Sub

#End Region

#Region " StockLocationNameFilterTextBox_TextChanged "

	Public Sub StockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					' The Filter button is enabled only while the filters are valid, and is
					' read-only otherwise.
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				' Before the screen is initialised, these changes come from prefilled values and
				' leave the content alone. After that, any filter change hides the content and
				' clears IsFilterButtonClicked, so results for the old filters are never shown
				' under new ones.
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				' This runs after the grid cache item is cleared, so the new state has
				' HasInvalidGrid set and Export to Excel becomes read-only until Filter is pressed
				' again.
				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region
#Region " AssetTypeIDFilterComboBox_SelectedValueChanged "

	Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region
#Region " LocationIDFilterComboBox_SelectedValueChanged "

	Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				If .LocationIDFilterComboBox.SelectedValue Is Nothing Then
					'Clear filter dependencies and their cache items.
					.ParentStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
				End If

				If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
					'Clear filter dependencies and their cache items.
					.ParentStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
				End If

				.ParentStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

				' A new location always clears the parent selection first. The parent list is then
				' reloaded only when a location is chosen, so it only offers parent locations of
				' that location.
				If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
					'Get the new lookup data and cache it for later use.
					FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)

					'Check the cache item.
					If Not FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM.Success Then
						' A failed parent lookup is thrown rather than ignored. The
						' ScreenDataException catch below then aborts and closes the screen with
						' the cache item's user message.
						Throw New ScreenDataException(FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM, False, False)
					End If

					'Refresh the parent dependency filter and re-enable.
					WFSV.IsSuppressEvents = True

					.ParentStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)

					WFSV.IsSuppressEvents = False

					.ParentStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full

				Else
					'Clear the dependent filter and disable.
					.ParentStockLocationStockLocationIDFilterComboBox.Clear()
					' With no location chosen, the parent filter is emptied and disabled, because
					' it only has meaning under a location.
					.ParentStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

				End If

				'Set Filter AutoPopulate properties.
				'----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
				FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
				'----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region
#Region " ParentStockLocationStockLocationIDFilterComboBox_SelectedValueChanged "

	Public Sub ParentStockLocationStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region
#Region " ConsignmentClientIDFilterComboBox_SelectedValueChanged "

	Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region
#Region " HasMixedStatusFilterCheckBox_ToggleStateChanged "

	Public Sub HasMixedStatusFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region
#Region " HasAssetFilterCheckBox_ToggleStateChanged "

	Public Sub HasAssetFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region
#Region " IsAllDestructionApprovedFilterCheckBox_ToggleStateChanged "

	Public Sub IsAllDestructionApprovedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region
#Region " IsAllDispatchApprovedFilterCheckBox_ToggleStateChanged "

	Public Sub IsAllDispatchApprovedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				'------------------------------------------------------------------------------
				'This property will define the Permissions assigned to the Screen Based on 
				'whether or not the current filters are valid.  This can relate to mandatory 
				'or mutually exclusive filters.
				'------------------------------------------------------------------------------
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full

				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

				End If

				'Clear the List.
				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region

#End Region

#Region " STATES "

	''' <summary>
	''' The state depends only on whether the grid has a cache item. No other field affects it.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			'The screen control permissions can be defined explicitly here depending on 
			'given fields on the screen. This should be used to enable or disable user 
			'input controls based on the success of the previous screen operation.
			Return New State(Grid_DATA.CacheItem Is Nothing)
		End With
	End Function

	Public Sub RefreshState()
		Try
			With _cfg.Fields
				_currentState = GetState()

				' Permissions are reset before a state permission is set and applied. Without the
				' reset, a read-only export button from an earlier state would stay read-only
				' after data is loaded.
				.GridTab.ControlPermissions.ResetState()

				.ExportToExcelButton.ControlPermissions.ResetState()

				' HasInvalidGrid is true whenever the grid cache item is Nothing. Each filter
				' change and each Filter or Clear press clears it, so export is only enabled for
				' data loaded under the current filters.
				If CurrentState.HasInvalidGrid Then
					.ExportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
				End If

				.ExportToExcelButton.ControlPermissions.ApplyPermissionType()

				.GridTab.ControlPermissions.ApplyPermissionType()

			End With


		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub


#End Region

#End Region

End Class


End Namespace
