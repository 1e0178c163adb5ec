' Runs a list screen of sales order lines and their destruction data. It handles the add button,
' key shortcuts, filter edits, filter panel buttons and grid row actions, all through the shared
' configuration object passed to the constructor. Filter edits and the filter and clear buttons
' drop the cached grid data (Grid_DATA.CacheItem), and most of them then call the configuration's
' Refresh. RefreshState builds a State from whether that cache is empty and disables the add
' button while it is. The undo grid action calls two data-layer procedures in turn and then
' refreshes the screen.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures

Imports GALROREN.Main.DBTypes
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace SalesOrderLine_Destruction.List

	Public Class BusinessLogic


		''' <summary>
		''' Screen configuration given to the constructor; every handler reaches fields, the data
		''' binder, flags and the custom method hooks through it, and being ReadOnly it stays the
		''' same instance for the life of this object.
		''' </summary>
		Private ReadOnly _cfg As Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.List.Configuration
		''' <summary>
		''' Returns the State last built by RefreshState; it stays Nothing until RefreshState has
		''' run once.
		''' </summary>
		Friend ReadOnly Property CurrentState() As Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.List.State
			Get
				Return _currentState
			End Get
		End Property
		Private _currentState As Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.List.State

		Public Sub New(ByVal config As Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.List.Configuration)

			_cfg = config

		End Sub


		''' <summary>
		''' Opens the editor as a dialog, seeded with the current location filter text as
		''' StockCageStockLocationName. On any result other than Cancel, the PostNav custom hook
		''' gets the editor's fields and its message, if any, is shown; the list itself is not
		''' refreshed here.
		''' </summary>
		Public Sub ADDSALESORDERLINE_DESTRUCTIONBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Dim fields As Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.List.Fields = _cfg.Fields

			Dim screenSpawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters

			screenSpawnParameters = New Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.Editor.SpawnParameters With {
				.StockCageStockLocationName = CType(_cfg.Fields.StockCageStockLocationNameFilterTextBox.Value, System.String)
			}

			Dim screenResult As Global.RalnoRo.WinForms.Layout.Screens.ScreenResult

			screenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.Editor.Configuration), screenSpawnParameters)

			If screenResult.Result <> DialogResult.Cancel Then

				Try

					' Call CustomMethod
					_cfg.CustomMethodResult = _cfg.CustomMethods.ADDSALESORDERLINE_DESTRUCTIONBUTTON_PostNav(sender, e, CType(screenResult.Fields, Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.Editor.Fields ))
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If

				Catch ex As Exception

					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "ADDSALESORDERLINE_DESTRUCTIONBUTTON_Click")

					' Leaving after the logged exception skips the cancel check below, which could
					' not match anyway because this branch runs only for non-cancel results.
					Return

				End Try

			End If

			' On cancel, focus goes back to the first filter so the user can keep filtering.
			If screenResult.Result = DialogResult.Cancel Then
				_cfg.SelectFirstFilter()
			End If

		End Sub


		''' <summary>
		''' Each key handled below ends with Return inside the Try block, which leaves the Sub after
		''' the Finally block runs. So F11, Alt+C, F4, Alt+F and Alt+L never reach the KeyDown
		''' custom hook at the end; only other keys do.
		''' </summary>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

			Try

				With _cfg

					' Check for global Keys like Help Key etc
					If e.KeyCode = Keys.F11 Then Return

					If e.Alt And e.KeyCode = Keys.C Then Return

					If e.KeyCode = Keys.F4 Then

						' A zero width on the expanded filter panel column means the panel is
						' collapsed, so F4 highlights the expand button; any other width
						' highlights the collapse button.
						If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0 Then
							' Expand Filter Panel Button
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							' Collapse Filter Panel Button
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If

						Return

					End If

					If e.Alt And e.KeyCode = Keys.F Then

						' Filter Button
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If

						Return

					End If

					If e.Alt And e.KeyCode = Keys.L Then

						' Clear Button
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
							.Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If

						Return

					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "KeyDown")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "KeyDown")

			Finally
				' Runs whether or not an exception was caught here, so an abort flag set earlier
				' also leads to the critical-error handling.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

			' Call CustomMethod
				Try
					' Exceptions from the custom hook are logged and not rethrown, so a faulty
					' hook cannot abort the screen.
					_cfg.CustomMethods.KeyDown(e)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "KeyDown")
				End Try

		End Sub


		''' <summary>
		''' Initialises the grid on first use. Data is reloaded only when the screen is not yet
		''' initialised, the grid is dirty, or Grid_DATA is no longer valid. OrElse stops at the
		''' first true condition.
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)

			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If

			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not GALROREN.Main.Screens.SalesOrderLine_Destruction.List.Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Visible
			End If
		End Sub


		''' <summary>
		''' Dispatches grid row buttons by name; a name not listed here is ignored.
		''' </summary>
		Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As System.String, ByVal row As Global.RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				Select Case buttonName

					Case "GRID_EDITASSETBUTTON"

						' Both edit buttons require a SalesOrderLineID in the row. They then open
						' a detail screen keyed by the row's AssetID or SalesOrderID, through
						' OpenScreen rather than OpenDialog, so no result is awaited.
						If Not row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then

							RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Global.GALROREN.Main.Screens.Asset.Details.Configuration), New Global.GALROREN.Main.Screens.Asset.Details.SpawnParameters() With {
								.AssetID = DirectCast(row.Value(Fields.Grid_Columns.AssetID), System.Nullable(Of Global.System.Int32))
							}, False)

						End If

					Case "GRID_EDITSALESORDERBUTTON"

						If Not row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then
							RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Global.GALROREN.Main.Screens.SalesOrder.Details.Configuration), New Global.GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters() With {
								.SalesOrderID = DirectCast(row.Value(Fields.Grid_Columns.SalesOrderID), System.Nullable(Of Global.System.Int32))
							}, False)
						End If

					Case "GRID_UNDODESTRUCTIONBUTTON"

						' Undo runs without the ID check used above, and the Boolean it returns is
						' discarded.
						_cfg.BusinessLogic.UndoDestruction(row)

				End Select

			End With

		End Sub

		''' <summary>
		''' A double-click acts as the edit-asset button only when the first dropdown menu item is
		''' Visible, or is Enabled and is neither a data action nor modal; otherwise it does
		''' nothing.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As Global.RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Visible OrElse (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then
					Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
				End If
			End With
		End Sub


		''' <summary>
		''' Clearing the cache forces the following Refresh to load fresh data for the current
		''' filter values.
		''' </summary>
		Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With _cfg.Fields

				' Reset Grid Datasource
				Grid_DATA.CacheItem = Nothing

				_cfg.IsFilterButtonClicked = True

				_cfg.Refresh()
			End With
		End Sub


		''' <summary>
		''' Resets everything the filter depends on before refreshing: the cached data, the spawn
		''' parameters (replaced with a default instance), the filter text and the filter-clicked
		''' flag.
		''' </summary>
		Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With _cfg.Fields

				' Reset Grid Datasource
				Grid_DATA.CacheItem = Nothing

				_cfg.SpawnParameters = New SpawnParameters

				.StockCageStockLocationNameFilterTextBox.Value = Nothing

				_cfg.IsFilterButtonClicked = False

				_cfg.Refresh()

			End With

		End Sub


		Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			' Moves focus to the first control in the content panel; an empty panel would make
			' index 0 throw.
			_cfg.SelectNextControl(CType(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls, System.Windows.Forms.Control.ControlCollection)(0), True)
		End Sub


		Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
		End Sub


		''' <summary>
		''' Any edit to the location filter enables the Filter button only while the filters
		''' validate, and drops the cached grid data. On an initialised screen it also hides the
		''' content panel, so results that no longer match the filter are not shown. RefreshState
		''' then sees an empty cache and disables the add button until the filter is run again.
		''' </summary>
		Public Sub StockCageStockLocationNameFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Visible
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					' Reset Grid Datasource
					Grid_DATA.CacheItem = Nothing

					' Make sure the buttons are enabled if data has been change or entered
					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False

						_cfg.SetContentPanelVisibility(False)

					End If

					' Reset the state of the screen
					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "StockCageStockLocationNameFilterTextBox_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "StockCageStockLocationNameFilterTextBox_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		Protected Function GetState() As Global.GALROREN.Main.Screens.SalesOrderLine_Destruction.List.State

			With _cfg.Fields

				' The single flag is True when Grid_DATA holds no cached item, as it does right
				' after a filter edit or a filter or clear click sets CacheItem to Nothing.
				Return New State(Grid_DATA.CacheItem Is Nothing)

			End With

		End Function

		Public Sub RefreshState()

			Try

				With _cfg.Fields

					' Reset Current State
					_currentState = GetState()

					' Reset all Controls to Visible/Enabled
					.GridTab.ControlPermissions.ResetState()
					' Permissions are reset first so that a Disabled state from an earlier call
					' does not persist once the grid has data again.
					.AddSalesOrderLine_DestructionButton.ControlPermissions.ResetState()

					' -------------------------------------------------------------------------------------------------------------------------
					' Reset State based on Grid
					' -------------------------------------------------------------------------------------------------------------------------
					If _currentState.HasInvalidGrid Then
						.AddSalesOrderLine_DestructionButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If


					' Apply Control State Security Permission Type
					.AddSalesOrderLine_DestructionButton.ControlPermissions.ApplyPermissionType()
					' Applied only after every state rule above has set its permission type;
					' applying earlier would show an incomplete state.
					.GridTab.ControlPermissions.ApplyPermissionType()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "RefreshState")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "RefreshState")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Destroys the row's line through SalesOrderLine_Destroy and, on success, recalculates the
		''' order totals. Each failure shows its message, and errors that are not validation errors
		''' are also logged. A failed first call refreshes and returns False without touching the
		''' totals. Every path refreshes exactly once; for example, a successful destroy followed by
		''' a failed totals call shows one message, refreshes once and returns False.
		''' </summary>
		Friend Function UndoDestruction(row As Global.RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

			With _cfg.Fields

				Dim success As Boolean = True

				Dim result = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroy.Execute(DirectCast(row.Value(Fields.Grid_Columns.SalesOrderLineID), System.Nullable(Of Global.System.Int32)), True, Nothing, False, Nothing, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "UndoDestruction")
					MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
					_cfg.Refresh()
					Return False
				End If

				result = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(DirectCast(row.Value(Fields.Grid_Columns.SalesOrderID), System.Nullable(Of Global.System.Int32)), Nothing, Nothing, Nothing, False, Nothing)
				If Not result.Success Then
					success = False
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Destruction\SalesOrderLine_Destruction.List\BusinessLogic.vb", "UndoDestruction")
					MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
				End If

				_cfg.Refresh()
				Return success

			End With

		End Function

	End Class

End Namespace
