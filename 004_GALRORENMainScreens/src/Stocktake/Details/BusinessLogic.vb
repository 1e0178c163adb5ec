' Handles user actions on the stocktake details screen, and takes all of its state from the
' Configuration given to the constructor. Buttons open related screens or dialogs with the current
' StocktakeID and the tab filter values, or export a tab's filtered data to Excel through
' ReportHelper. KeyDown maps F7, F8, F10, F11, Alt+S and Alt+C onto focus moves and onto the save
' and cancel buttons of the selected tab. The tab refresh handlers initialise each grid on first
' use and requery it only when needed. The filter-driven tabs do nothing while a screen-wide
' filter refresh or queued filter events are pending.
Imports System.Net.Http
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Interfaces.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.UI.Primitives
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base.Extensions
Imports RalnoRo.WinForms.Controls.Base
Imports System.Net.WebSockets
Imports RalnoRo.WinForms.Base.Helpers

Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Security
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers.FormatHelpers

Imports RalnoRo.Reporting.Helpers

Namespace Stocktake.Details

	Partial Public Class BusinessLogic

		#Region " Screen Properties "

		''' <summary>
		''' Set once in the constructor and never replaced. Every handler reaches fields, the data
		''' binder, the refresh flags and the abort state through it, so a configuration must be
		''' supplied before any handler runs.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
		
		#End Region


		#Region " Constructor "

		''' <summary>
		''' Only stores the configuration and touches no controls, so the configuration's Fields
		''' must exist by the time any event handler below fires.
		''' </summary>
		Sub New(config As Configuration)

			_cfg = config

		End Sub

		#End Region


		#Region " Stocktake Functions "

		#Region " Screen Functions "

		''' <summary>
		''' Hands the whole refresh to the configuration. The RefreshGrids handlers further down
		''' decide per tab whether a grid actually requeries.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)

			_cfg.Refresh()

		End Sub

		#End Region


		#Region " Button Methods "

		''' <summary>
		''' Opens the audit Excel import editor as a dialog for the current stocktake. If the dialog
		''' was not cancelled and its fields carry a StocktakeID, the audit details screen opens for
		''' the ID the dialog returned.
		''' </summary>
		Sub STOCKTAKEASSETAUDIT_EDITEXCELIMPORT_STOCKTAKEASSETAUDITBUTTON_Click(sender As Object, e As System.EventArgs)

			With _cfg.Fields
												
				Dim oResult As ScreenResult = App.MainForm.OpenDialog(GetType(ExcelImport_StocktakeAssetAudit.Editor.Configuration), New ExcelImport_StocktakeAssetAudit.Editor.SpawnParameters () With {.StocktakeID = _cfg.Fields.StocktakeID})

				' The cast runs before the Cancel check, so the dialog's Fields must be of the
				' import editor's Fields type even when the user cancels, or DirectCast throws
				' InvalidCastException.
				Dim oFields As ExcelImport_StocktakeAssetAudit.Editor.Fields = DirectCast(oResult.Fields, ExcelImport_StocktakeAssetAudit.Editor.Fields)
							
				If oResult.Result = Windows.Forms.DialogResult.Cancel Then

					'do nothing...
				
				ElseIf oFields.StocktakeID.HasValue Then

					' Uses the StocktakeID from the dialog result rather than the screen's own
					' value. A non-cancel result with no ID opens nothing.
					MainForm.OpenScreen(GetType(StocktakeAssetAudit.Details.Configuration), New StocktakeAssetAudit.Details.SpawnParameters () With {.StocktakeID = oFields.StocktakeID})
				
				End If
							
			End With

		End Sub

		''' <summary>
		''' Opens the audit details screen directly for this stocktake, without going through the
		''' import dialog.
		''' </summary>
		Sub STOCKTAKEASSETAUDIT_EDITSTOCKTAKEASSETAUDITBUTTON_Click(sender As Object, e As System.EventArgs)

			With _cfg.Fields
												
				Dim oParameters As New StocktakeAssetAudit.Details.SpawnParameters () With {.StocktakeID = _cfg.Fields.StocktakeID}	
				
				App.MainForm.OpenScreen(GetType(StocktakeAssetAudit.Details.Configuration), oParameters)
				
			End With

		End Sub

		Sub STOCKTAKESTOCKLOCATION_STOCKCAGE_VIEWSTOCKTAKE_STOCKTAKESTOCKLOCATIONBUTTON_Click(sender As Object, e As System.EventArgs)

			With _cfg.Fields
												
				' Passes the screen-level consignment client and location combo selections as they
				' are, even when nothing is selected. HasMixedAsset and IsNotInternal are always
				' True from this button.
				Dim oParameters As New Stocktake_StocktakeStockLocation.List.SpawnParameters () With {.FilterConsignmentClientID = _cfg.Fields.ConsignmentClientIDComboBox.SelectedValue, .HasMixedAsset = True, .IsNotInternal = True, .LocationID = _cfg.Fields.LocationIDComboBox.SelectedValue, .StocktakeID = _cfg.Fields.StocktakeID}	
				
				App.MainForm.OpenScreen(GetType(Stocktake_StocktakeStockLocation.List.Configuration), oParameters)
				
			End With

		End Sub

		Sub STOCKTAKEITEM_EDITSTOCKTAKEITEMBUTTON_Click(sender As Object, e As System.EventArgs)

			With _cfg.Fields
												
				' The location comes from the StocktakeItem tab's filter combo, so the item screen
				' opens filtered to the location chosen there. IsCurrentUser and IsRecent are both
				' fixed to False.
				Dim oParameters As New StocktakeItem.Details.SpawnParameters () With {.IsCurrentUser = False, .IsRecent = False, .StocktakeID = _cfg.Fields.StocktakeID, .StocktakeStockLocationID = _cfg.Fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue}	
				
				App.MainForm.OpenScreen(GetType(StocktakeItem.Details.Configuration), oParameters)
				
			End With

		End Sub

		Sub STOCKTAKEASSET_EDITSTOCKTAKEASSETBUTTON_Click(sender As Object, e As System.EventArgs)

			With _cfg.Fields
												
				' Works like the item button but sends no location, so the asset screen is
				' filtered only by stocktake.
				Dim oParameters As New StocktakeAsset.Details.SpawnParameters () With {.IsCurrentUser = False, .IsRecent = False, .StocktakeID = _cfg.Fields.StocktakeID}	
				
				App.MainForm.OpenScreen(GetType(StocktakeAsset.Details.Configuration), oParameters)
				
			End With

		End Sub

		''' <summary>
		''' Completing the stocktake is handed to Stocktake_Complete on the configuration's business
		''' logic.
		''' </summary>
		Sub CompleteStocktakeButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				_cfg.BusinessLogic.Stocktake_Complete()

			End With

		End Sub

		''' <summary>
		''' One button serves two actions: it cancels when IsNotCancelled is set and undoes the
		''' cancel when IsCancelled is set. The handler acts only when exactly one of these two
		''' flags holds.
		''' </summary>
		Sub Stocktake_CancelButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Dim isCancelButtonEnabled = .IsNotCancelled.Value
				Dim isUndoCancelButtonEnabled = .IsCancelled.Value

				Dim iValidActions As Integer = BoolCount(isCancelButtonEnabled, isUndoCancelButtonEnabled)

				' Anything other than exactly one set flag is treated as a runtime error. For
				' example, both False gives 0 and the "no valid action" message, and both True
				' gives 2 and the "more than one" message. The message is logged, shown to the
				' user, and the handler returns without acting.
				If iValidActions <> 1 Then

					Dim oMessage As String = String.Empty

					If iValidActions = 0 Then
						oMessage = "There is no valid action for this button"
					End If

					If iValidActions > 1 Then
						oMessage = "There is more than one valid action for this button"
					End If

					MainForm.LogScreenRuntimeError(oMessage)
					MessageBoxHelper.ShowOK(oMessage)
					Exit Sub

				End If

				' Both checks are plain Ifs, but the count above is exactly 1 at this point, so
				' only one of the two calls runs.
				If isCancelButtonEnabled Then
					_cfg.BusinessLogic.Stocktake_Cancel()
				End If

				If isUndoCancelButtonEnabled Then
					_cfg.BusinessLogic.Stocktake_UndoCancel()
				End If

			End With

		End Sub

		Sub StocktakeItem_ExportStocktakeItemToExcelButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				' A CacheItemException shows its user message. Any other exception is logged, and
				' its message is shown. A False result from OpenAsExcel shows the helper's own
				' error message instead.
				Try
					' The report takes the StocktakeItem tab's location filter, its status filter
					' and the StocktakeID, so the export matches what that tab is filtered to.
					Dim oReportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New Reports.StocktakeItem.Excel.Report(.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue, .StocktakeItem_StocktakeItemStatusIDFilterComboBox.SelectedValue, .StocktakeID))
					If Not oReportHelper.OpenAsExcel Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(oReportHelper.ErrorMessage)
					End If
				Catch cacheException As CacheItemException
					MainForm.LogCustomMethodException(cacheException)
					MessageBoxHelper.ShowOK(cacheException.UserErrorMessage)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.Message)
				End Try

			End With

		End Sub

		Sub StocktakeAsset_ExportStocktakeAssetToExcelButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Try
					' Follows the same pattern as the item export, but reads the StocktakeAsset
					' tab's own location and status filter combos. The two tabs filter
					' independently.
					Dim oReportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New Reports.StocktakeAsset.Excel.Report(.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue, .StocktakeAsset_StocktakeItemStatusIDFilterComboBox.SelectedValue, .StocktakeID))
					If Not oReportHelper.OpenAsExcel Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(oReportHelper.ErrorMessage)
					End If
				Catch cacheException As CacheItemException
					MainForm.LogCustomMethodException(cacheException)
					MessageBoxHelper.ShowOK(cacheException.UserErrorMessage)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.Message)
				End Try

			End With

		End Sub

		Sub Movement_ExportMovementToExcelButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Try
					' The movement report takes only the tab's location filter and the
					' StocktakeID. There is no status filter on this tab.
					Dim oReportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New Reports.Movement.Excel.Report(.Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue, .StocktakeID))
					If Not oReportHelper.OpenAsExcel Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(oReportHelper.ErrorMessage)
					End If
				Catch cacheException As CacheItemException
					MainForm.LogCustomMethodException(cacheException)
					MessageBoxHelper.ShowOK(cacheException.UserErrorMessage)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.Message)
				End Try

			End With

		End Sub

		Sub StockLocationMovement_ExportStockLocationMovementToExcelButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Try
					' Takes the stock location movement tab's location filter and the StocktakeID.
					' Errors are handled the same way as in the other exports.
					Dim oReportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New Reports.StockLocationMovement.Excel.Report(.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue, .StocktakeID))
					If Not oReportHelper.OpenAsExcel Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(oReportHelper.ErrorMessage)
					End If
				Catch cacheException As CacheItemException
					MainForm.LogCustomMethodException(cacheException)
					MessageBoxHelper.ShowOK(cacheException.UserErrorMessage)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.Message)
				End Try

			End With

		End Sub

		#End Region

		#End Region

		#Region " State Handling "

		''' <summary>
		''' F7 and F8 call SelectNextControl from the active control with False and True. F11 and
		''' F10 only focus the selected tab's save or cancel button. Alt+S and Alt+C also click that
		''' button, but only when its permission is Enabled. Any exception marks the configuration
		''' for abort and close.
		''' </summary>
		Sub KeyDown(e As KeyEventArgs)

			Try

				With _cfg

					If e.KeyCode = Keys.F7 Then

						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

					ElseIf e.KeyCode = Keys.F8 Then

						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

					ElseIf e.KeyCode = Keys.F11 Then

						' The selected tab is compared by name string. At most one name matches,
						' so on any other tab F11 focuses nothing but still exits.
						If .Fields.Tabs.SelectedTab = "Main" Then
							_cfg.Fields.MainSaveButton.Select
						End If
						If .Fields.Tabs.SelectedTab = "StocktakeStockLocation" Then
							_cfg.Fields.StocktakeStockLocationSaveButton.Select
						End If
						If .Fields.Tabs.SelectedTab = "StocktakeStockLocation_StockCage" Then
							_cfg.Fields.StocktakeStockLocation_StockCageSaveButton.Select
						End If
						If .Fields.Tabs.SelectedTab = "StocktakeStockLocation_DispatchPallet" Then
							_cfg.Fields.StocktakeStockLocation_DispatchPalletSaveButton.Select
						End If

						Exit Sub

					ElseIf e.Alt And e.KeyCode = Keys.S Then

						' Each block checks that its button's permission is Enabled and that its
						' tab is selected. It selects the button and then calls the click handler
						' with Nothing for both arguments, so those save handlers must not use
						' sender or e.
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "Main" Then
								.Fields.MainSaveButton.Select
								.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
							End If
						End If

						If .Fields.StocktakeStockLocationSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "StocktakeStockLocation" Then
								.Fields.StocktakeStockLocationSaveButton.Select
								.BusinessLogic.StocktakeStockLocationSaveButton_Click(Nothing, Nothing)
							End If
						End If

						If .Fields.StocktakeStockLocation_StockCageSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "StocktakeStockLocation_StockCage" Then
								.Fields.StocktakeStockLocation_StockCageSaveButton.Select
								.BusinessLogic.StocktakeStockLocation_StockCageSaveButton_Click(Nothing, Nothing)
							End If
						End If

						If .Fields.StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "StocktakeStockLocation_DispatchPallet" Then
								.Fields.StocktakeStockLocation_DispatchPalletSaveButton.Select
								.BusinessLogic.StocktakeStockLocation_DispatchPalletSaveButton_Click(Nothing, Nothing)
							End If
						End If

						Exit Sub

					ElseIf e.KeyCode = Keys.F10 Then

						If .Fields.Tabs.SelectedTab = "Main" Then
							_cfg.Fields.MainCancelButton.Select
						End If
						If .Fields.Tabs.SelectedTab = "StocktakeStockLocation" Then
							_cfg.Fields.StocktakeStockLocationCancelButton.Select
						End If
						If .Fields.Tabs.SelectedTab = "StocktakeStockLocation_StockCage" Then
							_cfg.Fields.StocktakeStockLocation_StockCageCancelButton.Select
						End If
						If .Fields.Tabs.SelectedTab = "StocktakeStockLocation_DispatchPallet" Then
							_cfg.Fields.StocktakeStockLocation_DispatchPalletCancelButton.Select
						End If

						Exit Sub

					ElseIf e.Alt And e.KeyCode = Keys.C Then

						' All four Alt+C blocks call the same CancelButton_Click. The only thing
						' that differs by tab is which cancel button gets focus first.
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "Main" Then
								.Fields.MainCancelButton.Select
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
						End If

						If .Fields.StocktakeStockLocationCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "StocktakeStockLocation" Then
								.Fields.StocktakeStockLocationCancelButton.Select
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
						End If

						If .Fields.StocktakeStockLocation_StockCageCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "StocktakeStockLocation_StockCage" Then
								.Fields.StocktakeStockLocation_StockCageCancelButton.Select
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
						End If

						If .Fields.StocktakeStockLocation_DispatchPalletCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "StocktakeStockLocation_DispatchPallet" Then
								.Fields.StocktakeStockLocation_DispatchPalletCancelButton.Select
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
						End If

						Exit Sub

					End If

				End With

			Catch ex As ScreenDataException

				' A ScreenDataException passes its parameter text and user message into the abort
				' so they reach the critical error report. Any other exception aborts with the
				' exception alone.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				' Runs after every key, including one that raised no exception, so an abort flag
				' set inside a called save or cancel handler is also reported here.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

		#Region " Tab Changed Methods "

		''' <summary>
		''' Initialises the grid once on first display. It requeries only when the screen is not yet
		''' initialised, the grid is dirty, or the cached grid data is no longer valid, and only in
		''' that case sets the grid's dependency permission to Enabled.
		''' </summary>
		Sub RefreshGrids_StocktakeAssetAuditTab(sender As Object, e As EventArgs)
	
			If Not _cfg.Fields.StocktakeAssetAuditGrid.IsInitialised Then		
				_cfg.Fields.StocktakeAssetAuditGrid.Initialise()
			End If
	
			If Not _cfg.IsInitialised _
			OrElse _cfg.Fields.StocktakeAssetAuditGrid.IsDirty _
			OrElse Not StocktakeAssetAuditGrid_DATA.IsValid() Then
		
				_cfg.DataBinder.Refresh_StocktakeAssetAuditGrid
		
				'enable dependent control
				_cfg.Fields.StocktakeAssetAuditGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If

		End Sub
		
		''' <summary>
		''' Unlike the audit tab, this calls RefreshState before the requery check, so the state
		''' refresh runs on every tab change even when no data is reloaded.
		''' </summary>
		Sub RefreshGrids_StocktakeStockLocationTab(sender As Object, e As EventArgs)
	
			If Not _cfg.Fields.StocktakeStockLocationGrid.IsInitialised Then		
				_cfg.Fields.StocktakeStockLocationGrid.Initialise()
			End If
	
			'refresh basket visibility
			_cfg.BusinessLogic.RefreshState_StocktakeStockLocationGrid()
	
			If Not _cfg.IsInitialised _
			OrElse _cfg.Fields.StocktakeStockLocationGrid.IsDirty _
			OrElse Not StocktakeStockLocationGrid_DATA.IsValid() Then
		
				_cfg.DataBinder.Refresh_StocktakeStockLocationGrid
		
				'enable dependent control
				_cfg.Fields.StocktakeStockLocationGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If
		
		End Sub
		
		''' <summary>
		''' Uses the same initialise, state refresh and requery sequence as the stock location tab,
		''' but for the stock cage grid and its own dirty flag and cached data.
		''' </summary>
		Sub RefreshGrids_StocktakeStockLocation_StockCageTab(sender As Object, e As EventArgs)
	
			If Not _cfg.Fields.StocktakeStockLocation_StockCageGrid.IsInitialised Then		
				_cfg.Fields.StocktakeStockLocation_StockCageGrid.Initialise()
			End If
	
			'refresh basket visibility
			_cfg.BusinessLogic.RefreshState_StocktakeStockLocation_StockCageGrid()
	
			If Not _cfg.IsInitialised _
			OrElse _cfg.Fields.StocktakeStockLocation_StockCageGrid.IsDirty _
			OrElse Not StocktakeStockLocation_StockCageGrid_DATA.IsValid() Then
		
				_cfg.DataBinder.Refresh_StocktakeStockLocation_StockCageGrid
		
				'enable dependent control
				_cfg.Fields.StocktakeStockLocation_StockCageGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If
		
		End Sub
		
		''' <summary>
		''' Follows the audit tab's pattern with no state refresh step. The requery depends only on
		''' screen initialisation, the grid's dirty flag and its cached data.
		''' </summary>
		Sub RefreshGrids_StocktakeStockLocation_DispatchPalletTab(sender As Object, e As EventArgs)
	
			If Not _cfg.Fields.StocktakeStockLocation_DispatchPalletGrid.IsInitialised Then		
				_cfg.Fields.StocktakeStockLocation_DispatchPalletGrid.Initialise()
			End If
	
			If Not _cfg.IsInitialised _
			OrElse _cfg.Fields.StocktakeStockLocation_DispatchPalletGrid.IsDirty _
			OrElse Not StocktakeStockLocation_DispatchPalletGrid_DATA.IsValid() Then
		
				_cfg.DataBinder.Refresh_StocktakeStockLocation_DispatchPalletGrid
		
				'enable dependent control
				_cfg.Fields.StocktakeStockLocation_DispatchPalletGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If
		
		End Sub
		
		''' <summary>
		''' Differs from the tabs above in two ways: it has the two early exits, and its grid is
		''' only queried when the tab's own filters are valid.
		''' </summary>
		Sub RefreshGrids_StocktakeItemTab(sender As Object, e As EventArgs)

			'use this as a screen wide flag to stop tab filter updates during a screen refresh
			'the screen wide filters may need to refresh (and requery) the values in the tab filters which will fire events causing additional refreshes
			If _cfg.IsScreenTabFilterRefreshInProgress Then
				Exit Sub
			End If

			'use this as a screen wide flag to stop tab filter updates during a screen wide tab filter refresh process
			'the tab filter update process may fire more tab filter update events
			If _cfg.TabFilterEventTally.HasEvents() Then
				Exit Sub
			End If

			' Valid filters lead to the usual lazy initialise and conditional requery. Invalid
			' filters clear the grid and hide it instead of querying, and Enabled is set again
			' only inside the requery branch.
			If _cfg.DataBinder.StocktakeItemTabFilters_IsValid Then

				If Not _cfg.Fields.StocktakeItemGrid.IsInitialised Then
					_cfg.Fields.StocktakeItemGrid.Initialise()
				End If

				If Not _cfg.IsInitialised _
				OrElse _cfg.Fields.StocktakeItemGrid.IsDirty _
				OrElse Not StocktakeItemGrid_DATA.IsValid() Then

					_cfg.DataBinder.Refresh_StocktakeItemGrid

					'enable dependent control
					_cfg.Fields.StocktakeItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				End If

			Else

				_cfg.Fields.StocktakeItemGrid.Clear

				'disable dependent control
				_cfg.Fields.StocktakeItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden

			End If

		End Sub
		''' <summary>
		''' Same guards as the item tab. The state refresh runs only on the valid-filter path, after
		''' initialisation and before the requery check, so a hidden grid is not refreshed.
		''' </summary>
		Sub RefreshGrids_StocktakeAssetTab(sender As Object, e As EventArgs)

			'use this as a screen wide flag to stop tab filter updates during a screen refresh
			'the screen wide filters may need to refresh (and requery) the values in the tab filters which will fire events causing additional refreshes
			If _cfg.IsScreenTabFilterRefreshInProgress Then
				Exit Sub
			End If

			'use this as a screen wide flag to stop tab filter updates during a screen wide tab filter refresh process
			'the tab filter update process may fire more tab filter update events
			If _cfg.TabFilterEventTally.HasEvents() Then
				Exit Sub
			End If

			If _cfg.DataBinder.StocktakeAssetTabFilters_IsValid Then

				If Not _cfg.Fields.StocktakeAssetGrid.IsInitialised Then
					_cfg.Fields.StocktakeAssetGrid.Initialise()
				End If

				'refresh basket visibility
				_cfg.BusinessLogic.RefreshState_StocktakeAssetGrid()

				If Not _cfg.IsInitialised _
				OrElse _cfg.Fields.StocktakeAssetGrid.IsDirty _
				OrElse Not StocktakeAssetGrid_DATA.IsValid() Then

					_cfg.DataBinder.Refresh_StocktakeAssetGrid

					'enable dependent control
					_cfg.Fields.StocktakeAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				End If

			Else

				_cfg.Fields.StocktakeAssetGrid.Clear

				'disable dependent control
				_cfg.Fields.StocktakeAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden

			End If

		End Sub

		''' <summary>
		''' Same guarded, filter-driven pattern as the item tab, applied to the movement grid and
		''' its tab filters.
		''' </summary>
		Sub RefreshGrids_MovementTab(sender As Object, e As EventArgs)

			'use this as a screen wide flag to stop tab filter updates during a screen refresh
			'the screen wide filters may need to refresh (and requery) the values in the tab filters which will fire events causing additional refreshes
			If _cfg.IsScreenTabFilterRefreshInProgress Then
				Exit Sub
			End If

			'use this as a screen wide flag to stop tab filter updates during a screen wide tab filter refresh process
			'the tab filter update process may fire more tab filter update events
			If _cfg.TabFilterEventTally.HasEvents() Then
				Exit Sub
			End If

			If _cfg.DataBinder.MovementTabFilters_IsValid Then

				If Not _cfg.Fields.MovementGrid.IsInitialised Then
					_cfg.Fields.MovementGrid.Initialise()
				End If

				If Not _cfg.IsInitialised _
				OrElse _cfg.Fields.MovementGrid.IsDirty _
				OrElse Not MovementGrid_DATA.IsValid() Then

					_cfg.DataBinder.Refresh_MovementGrid

					'enable dependent control
					_cfg.Fields.MovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				End If

			Else

				_cfg.Fields.MovementGrid.Clear

				'disable dependent control
				_cfg.Fields.MovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden

			End If

		End Sub

		#End Region

		#End Region

	End Class

End Namespace
