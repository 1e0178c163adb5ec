#Region " Imports "

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout
Imports GALROREN.Common.DAL.Silos.StockLocation_StockCage

#End Region

Namespace StockLocation_StockCage.Details

''' <summary>
''' Screen logic for stock cage details. It handles button and grid actions, dirty tracking, modal
''' permissions and state-driven control permissions.
''' </summary>
Public Class BusinessLogic

	Private ReadOnly _cfg As Configuration

	Private _currentState As State

	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

	''' <summary>
	''' Class Constructor Method. Initialises the Configuration Object which is used extensively throughout the logic
	''' </summary>
	''' <param name="config">The Configuration Object</param>
	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

	Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
		' Every tab change reloads the whole screen.
		_cfg.Refresh()
	End Sub

#Region " Control Button Click "
	''' <summary>
	''' Invokes a Business Logic Method to Handle the ButtonClick
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub MAIN_EDITSTOCKLOCATION_MOVEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

		Dim fld = _cfg.Fields

		App.MainForm.OpenDialog(GetType(Screens.StockLocation_Move.Editor.Configuration), New Screens.StockLocation_Move.Editor.SpawnParameters() With {.StockLocationID = _cfg.Fields.StockLocationID})

		' The screen is reloaded after the move dialog only when there are no unsaved edits, so
		' pending changes are not overwritten.
		If Not _cfg.DataBinder.IsDirty Then
			_cfg.Refresh()
		End If

	End Sub
	''' <summary>
	''' Invokes a Business Logic Method to Handle the ButtonClick
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	''' <remarks>If the Custom Method Result has a UserMessage to display, then a Modal MessageBox will be displayed.</remarks>
	Public Sub PrintLabelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		Dim fld = _cfg.Fields


		Try

			' The custom method's message, if any, is shown. An exception is logged and swallowed,
			' and no message is shown.
			_cfg.CustomMethodResult = _cfg.CustomMethods.PrintLabelButton_Click(sender, e)

			If _cfg.CustomMethodResult.HasMessage Then
				MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
			End If

		Catch ex3 As Exception
			MainForm.LogCustomMethodException(ex3)
			Return
		End Try


	End Sub
	''' <summary>
	''' Invokes a Business Logic Method to Handle the ButtonClick
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub CloseStockCageButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields

			' Exactly one of IsNotClosed and IsClosed must be True. For example, IsNotClosed True
			' and IsClosed False closes the cage. Both False or both True is logged as a runtime
			' error and shown to the user, and nothing runs.
			Dim actionClose As Boolean = .IsNotClosed.Value
			Dim actionReOpen As Boolean = .IsClosed.Value
			Dim actCount As Integer = GeneralHelpers.BoolCount(actionClose, actionReOpen)

			If actCount <> 1 Then
				Dim msg As String = String.Empty
				If actCount = 0 Then msg = "There is no valid action for this button"
				If actCount > 1 Then msg = "There is more than one valid action for this button"
				MainForm.LogScreenRuntimeError(msg)
				MessageBoxHelper.ShowOK(msg)
				Exit Sub
			End If

			If actionClose Then _cfg.BusinessLogic.CloseStockCage()
			If actionReOpen Then _cfg.BusinessLogic.ReOpenStockCage()

		End With
	End Sub
	''' <summary>
	''' Invokes a Business Logic Method to Handle the ButtonClick
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub Main_StockLocation_CompleteStockCageButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields


			_cfg.BusinessLogic.StockLocation_CompleteStockCage()

		End With
	End Sub
	''' <summary>
	''' Invokes a Business Logic Method to Handle the ButtonClick
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	''' <remarks>If the Custom Method Result has a UserMessage to display, then a Modal MessageBox will be displayed.</remarks>
	Public Sub Asset_AssetStorage_EndButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		Dim fld = _cfg.Fields


		Try

			_cfg.CustomMethodResult = _cfg.CustomMethods.Asset_AssetStorage_EndButton_Click(sender, e)

			If _cfg.CustomMethodResult.HasMessage Then
				MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
			End If

		Catch ex3 As Exception
			MainForm.LogCustomMethodException(ex3)
			Return
		End Try


	End Sub
	''' <summary>
	''' Invokes a Business Logic Method to Handle the ButtonClick
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	''' <remarks>If the Custom Method Result has a UserMessage to display, then a Modal MessageBox will be displayed.</remarks>
	Public Sub Asset_AssetStorage_AddButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		Dim fld = _cfg.Fields


		Try

			_cfg.CustomMethodResult = _cfg.CustomMethods.Asset_AssetStorage_AddButton_Click(sender, e)

			If _cfg.CustomMethodResult.HasMessage Then
				MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
			End If

		Catch ex3 As Exception
			MainForm.LogCustomMethodException(ex3)
			Return
		End Try


	End Sub
	''' <summary>
	''' Invokes a Business Logic Method to Handle the ButtonClick
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub Asset_ExportAssetReportToExcelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields


			Try
				' The report is built from the layer filter's selected value and the cage's stock
				' location ID. A CacheItemException shows its user message. Any other exception is
				' logged and its message shown.
				Dim rh As New RalnoRo.Reporting.Helpers.ReportHelper(
								New GALROREN.Common.Reports.StockLocation_StockCageAsset.Excel.Report(
									.Asset_StockLayerStockLocationIDFilterComboBox.SelectedValue,
									.StockCageStockLocationID
								   )
							 )

				' A failed open shows the helper's error message instead of throwing.
				If Not rh.OpenAsExcel Then MessageBoxHelper.ShowOK(rh.ErrorMessage)

			Catch ex As CacheItemException
				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(ex.UserErrorMessage)
				Exit Sub
			Catch ex2 As Exception
				MainForm.LogCustomMethodException(ex2)
				MessageBoxHelper.ShowOK(ex2.Message)
				Exit Sub
			End Try

		End With
	End Sub
#End Region

#Region " Main Method Event Handlers "
	''' <summary>
	''' Form Key Down Event Handler.
	''' </summary>
	''' <param name="e">The KeyEventArgs</param>
	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

		Dim bc As Configuration = _cfg

		Try


			' F7 and F8 move focus backward and forward. F12 and F11 only focus Save and Cancel on
			' the Main tab. Alt+S and Alt+C also run the handler, but only on the Main tab and
			' when the button is enabled.
			If e.KeyCode = Keys.F7 Then
				_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
			ElseIf e.KeyCode = Keys.F8 Then
				_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
			ElseIf e.KeyCode = Keys.F12 Then
				If bc.Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
			ElseIf e.Alt And e.KeyCode = Keys.S Then
				If bc.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso bc.Fields.Tabs.SelectedTab = "Main" Then
					bc.Fields.MainSaveButton.Select()
					bc.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
				End If
			ElseIf e.KeyCode = Keys.F11 Then
				If bc.Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
			ElseIf e.Alt And e.KeyCode = Keys.C Then
				If bc.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso bc.Fields.Tabs.SelectedTab = "Main" Then
					bc.Fields.MainCancelButton.Select()
					bc.BusinessLogic.CancelButton_Click(Nothing, Nothing)
				End If
			End If

		Catch ex As ScreenDataException
			' Any exception marks the screen for abort and close. The Finally block then reports
			' it as a critical screen error.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Return
		Catch ex2 As Exception
			_cfg.SetAbortAndClose(ex2)
			Return
		Finally
			'Handle Any Errors
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region " RefreshGrids_* "
	''' <summary>
	''' Refresh the Grid Data applicable to this Tab
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)

		If Not _cfg.Fields.StockLocation_StockLayerGrid.IsInitialised Then _cfg.Fields.StockLocation_StockLayerGrid.Initialise()
		' The layer grid's menu permissions are refreshed on every call, even when the data is not
		' reloaded.
		_cfg.BusinessLogic.RefreshState_StockLocation_StockLayerGrid()
		' The grid is reloaded only on first load, when it is dirty or when its cached data is no
		' longer valid. Otherwise the cached rows are kept.
		If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocation_StockLayerGrid.IsDirty OrElse Not StockLocation_StockLayerGrid_DATA.IsValid() Then
			_cfg.DataBinder.Refresh_StockLocation_StockLayerGrid()
			_cfg.Fields.StockLocation_StockLayerGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
		End If

	End Sub
	''' <summary>
	''' Refresh the Grid Data applicable to this Tab
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub RefreshGrids_AssetTab(ByVal sender As Object, ByVal e As EventArgs)

		' Asset grid refreshes are ignored during a tab filter refresh or while filter events are
		' pending. Invalid filters clear the grid and deny it rather than loading it.
		If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then
			If _cfg.DataBinder.AssetTabFilters_IsValid() Then
				If Not _cfg.Fields.Asset_StockCageGrid.IsInitialised Then _cfg.Fields.Asset_StockCageGrid.Initialise()
				If Not _cfg.IsInitialised OrElse _cfg.Fields.Asset_StockCageGrid.IsDirty OrElse Not Asset_StockCageGrid_DATA.IsValid() Then
					_cfg.DataBinder.Refresh_Asset_StockCageGrid()
					_cfg.Fields.Asset_StockCageGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				End If
			Else
				_cfg.Fields.Asset_StockCageGrid.Clear()
				_cfg.Fields.Asset_StockCageGrid.ControlPermissions.DependencyPermissionType = PermissionType.Denied
			End If
		End If

	End Sub
	''' <summary>
	''' Refresh the Grid Data applicable to this Tab
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub RefreshGrids_Movement_StockCageAssetTab(ByVal sender As Object, ByVal e As EventArgs)

		If Not _cfg.Fields.Movement_StockCageAssetGrid.IsInitialised Then _cfg.Fields.Movement_StockCageAssetGrid.Initialise()
		If Not _cfg.IsInitialised OrElse _cfg.Fields.Movement_StockCageAssetGrid.IsDirty OrElse Not Movement_StockCageAssetGrid_DATA.IsValid() Then
			_cfg.DataBinder.Refresh_Movement_StockCageAssetGrid()
			_cfg.Fields.Movement_StockCageAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
		End If

	End Sub
	''' <summary>
	''' Refresh the Grid Data applicable to this Tab
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub RefreshGrids_StockLocationMovement_StockCageTab(ByVal sender As Object, ByVal e As EventArgs)

		If Not _cfg.Fields.StockLocationMovementGrid.IsInitialised Then _cfg.Fields.StockLocationMovementGrid.Initialise()
		If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocationMovementGrid.IsDirty OrElse Not StockLocationMovementGrid_DATA.IsValid() Then
			_cfg.DataBinder.Refresh_StockLocationMovementGrid()
			_cfg.Fields.StockLocationMovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
		End If

	End Sub
	''' <summary>
	''' Refresh the applicable state logic for this Grid.
	''' </summary>
	''' <remarks>ResetState is called to clear the current state.  The relevant state is then set.  
	''' If any Grid Actions are to be Denied, then they are set here.  
	''' Grid Permissions for this Grid are applied from the relevant <see cref="RalnoRo.WinForms.Security.ControlPermission.ControlPermissionType"/></remarks>
	Public Sub RefreshState_StockLocation_StockLayerGrid()

		Try

			With _cfg.Fields

				Dim gridState As State = GetState()

				'RESET
				'UI State Permissions
				.StockLocation_StockLayerGrid.ControlPermissions.ResetState()

				'Action State Permissions
				Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.ResetState()
				Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ResetState()

				'APPLY
				If gridState.NotPrevIsActive Then Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
				If gridState.NotPrevIsActive Then Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Denied

				Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.ApplyPermissionType()
				Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ApplyPermissionType()

			End With

		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
			Return
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
			Return
		Finally
			'Handle Any Errors
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub
	''' <summary>
	''' Handles button click events for the StockLocation_StockLayerGrid.
	''' </summary>
	''' <param name="sender">The Control Object.</param>
	''' <param name="buttonName">The Name of the Grid Button.</param>
	''' <param name="row">The selected row object.</param>
	''' <remarks>
	''' The Visibility of each menuitem(button) in the DropDownButton is controlled in the RefreshState sub.
	''' </remarks>
	Public Sub StockLocation_StockLayerGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

		With _cfg.Fields

			Select Case buttonName

				Case "STOCKLOCATION_STOCKLAYERGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

					' Rows without a stock location ID are ignored.
					If row.Value(Fields.StockLocation_StockLayerGrid_Columns.StockLocationID) Is Nothing Then Exit Sub

					' Opens another instance of this screen on the Asset tab, filtered to the
					' clicked layer.
					App.MainForm.OpenScreen(GetType(Configuration),
						New SpawnParameters With {
							.Asset_StockLayerStockLocationID = row.Value(Fields.StockLocation_StockLayerGrid_Columns.StockLocationID),
							.IsAssetTab = True,
							.StockLocationID = _cfg.Fields.StockLocationID
						}, False
					)


				Case "STOCKLOCATION_STOCKLAYERGRID_STOCKLOCATION_COMPLETESTOCKLAYERBUTTON"

					Try
						' The PreNav custom method can veto completion. On failure its message, if
						' any, is shown. If it throws, the exception is logged and the layer is
						' not completed.
						_cfg.CustomMethodResult = _cfg.CustomMethods.StockLocation_StockLayerGrid_StockLocation_CompleteStockLayerButton_PreNav(sender, row)

						If Not _cfg.CustomMethodResult.Success Then
							If _cfg.CustomMethodResult.HasMessage Then
								MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
							End If
							Exit Sub
						End If

					Catch ex5 As Exception
						MainForm.LogCustomMethodException(ex5)
						Exit Sub
					End Try

					_cfg.BusinessLogic.StockLocation_CompleteStockLayer(row)


				Case "STOCKLOCATION_STOCKLAYERGRID_STOCKLOCATION_NOTCOMPLETESTOCKLAYERBUTTON"

					_cfg.BusinessLogic.StockLocation_UndoCompleteStockLayer(row)

			End Select
		End With

	End Sub
	''' <summary>
	''' Handles button click events for the Asset_StockCageGrid.
	''' </summary>
	''' <param name="sender">The Control Object.</param>
	''' <param name="buttonName">The Name of the Grid Button.</param>
	''' <param name="row">The selected row object.</param>
	Public Sub Asset_StockCageGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

		With _cfg.Fields

			Select Case buttonName

				Case "ASSET_STOCKCAGEGRID_EDITASSETBUTTON"

					If row.Value(Fields.Asset_StockCageGrid_Columns.AssetID) Is Nothing Then Exit Sub

					App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration),
						New Screens.Asset.Details.SpawnParameters With {
							.AssetID = row.Value(Fields.Asset_StockCageGrid_Columns.AssetID)
						}, False
					)


			End Select
		End With

	End Sub
	''' <summary>
	''' Handles button click events for the Movement_StockCageAssetGrid.
	''' </summary>
	''' <param name="sender">The Control Object.</param>
	''' <param name="buttonName">The Name of the Grid Button.</param>
	''' <param name="row">The selected row object.</param>
	Public Sub Movement_StockCageAssetGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

		With _cfg.Fields

			Select Case buttonName

				Case "MOVEMENT_STOCKCAGEASSETGRID_EDITSTOCKTAKEBUTTON"

					If row.Value(Fields.Movement_StockCageAssetGrid_Columns.MovementID) Is Nothing Then Exit Sub

					App.MainForm.OpenScreen(GetType(Screens.Stocktake.Details.Configuration),
						New Screens.Stocktake.Details.SpawnParameters With {
							.StocktakeID = row.Value(Fields.Movement_StockCageAssetGrid_Columns.StocktakeID)
						}, False
					)


			End Select
		End With

	End Sub
	''' <summary>
	''' Handles button click events for the StockLocationMovementGrid.
	''' </summary>
	''' <param name="sender">The Control Object.</param>
	''' <param name="buttonName">The Name of the Grid Button.</param>
	''' <param name="row">The selected row object.</param>
	Public Sub StockLocationMovementGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

		With _cfg.Fields

			Select Case buttonName

				Case "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON"

					If row.Value(Fields.StockLocationMovementGrid_Columns.MovementID) Is Nothing Then Exit Sub

					App.MainForm.OpenScreen(GetType(Screens.PickList.Details.Configuration),
						New Screens.PickList.Details.SpawnParameters With {
							.PickListID = row.Value(Fields.StockLocationMovementGrid_Columns.PickListID)
						}, False
					)

				Case "STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON"

					If row.Value(Fields.StockLocationMovementGrid_Columns.MovementID) Is Nothing Then Exit Sub

					App.MainForm.OpenScreen(GetType(Screens.Stocktake.Details.Configuration),
						New Screens.Stocktake.Details.SpawnParameters With {
							.StocktakeID = row.Value(Fields.StockLocationMovementGrid_Columns.StocktakeID)
						}, False
					)


			End Select
		End With

	End Sub
#End Region

#Region "RowDoubleClick "
	''' <summary>
	''' Row Double Click Event Handler.
	''' </summary>
	''' <param name="sender">The Control.</param>
	''' <param name="row">The selected GridRow.</param>
	''' <remarks>
	''' Checks the CurrentPermissionType on the first DataButton's permission.<br/>
	''' If the CurrentPermissionType is Enabled, then it invokes the ButtonClick Sub of the first Data Button <br/>
	''' If the CurrentPermissionType is Modal, then the Button is checked to ensure it is not the DataAction or a Modal Button.  If it is not, only then is the ButtonClick Sub of the first Data Button invoked <br/>
	''' </remarks>
	Friend Sub StockLocation_StockLayerGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

		With _cfg.Fields


			' A double click runs the edit action of menu item 0 only if that item is Enabled. It
			' also runs if the item is Modal and is neither a data action nor a modal button.
			If Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso (Not Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.StockLocation_StockLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) Then
				StockLocation_StockLayerGrid_ButtonClick(sender, "STOCKLOCATION_STOCKLAYERGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", row)
			End If

		End With
	End Sub
	''' <summary>
	''' Row Double Click Event Handler.
	''' </summary>
	''' <param name="sender">The Control.</param>
	''' <param name="row">The selected GridRow.</param>
	''' <remarks>
	''' Checks the CurrentPermissionType on the first DataButton's permission.<br/>
	''' If the CurrentPermissionType is Enabled, then it invokes the ButtonClick Sub of the first Data Button <br/>
	''' If the CurrentPermissionType is Modal, then the Button is checked to ensure it is not the DataAction or a Modal Button.  If it is not, only then is the ButtonClick Sub of the first Data Button invoked <br/>
	''' </remarks>
	Friend Sub Asset_StockCageGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

		With _cfg.Fields


			If Fields.Asset_StockCageGrid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Asset_StockCageGrid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso (Not Fields.Asset_StockCageGrid_Columns.EditAssetButton.IsDataAction AndAlso Not Fields.Asset_StockCageGrid_Columns.EditAssetButton.ControlPermissions.IsModal)) Then
				Asset_StockCageGrid_ButtonClick(sender, "ASSET_STOCKCAGEGRID_EDITASSETBUTTON", row)
			End If

		End With
	End Sub
	''' <summary>
	''' Row Double Click Event Handler.
	''' </summary>
	''' <param name="sender">The Control.</param>
	''' <param name="row">The selected GridRow.</param>
	''' <remarks>
	''' Checks the CurrentPermissionType on the first DataButton's permission.<br/>
	''' If the CurrentPermissionType is Enabled, then it invokes the ButtonClick Sub of the first Data Button <br/>
	''' If the CurrentPermissionType is Modal, then the Button is checked to ensure it is not the DataAction or a Modal Button.  If it is not, only then is the ButtonClick Sub of the first Data Button invoked <br/>
	''' </remarks>
	Friend Sub Movement_StockCageAssetGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

		With _cfg.Fields


			' Also requires the row to have a stocktake, so a double click on a movement without
			' one does nothing.
			If (Fields.Movement_StockCageAssetGrid_Columns.EditStocktakeButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Movement_StockCageAssetGrid_Columns.EditStocktakeButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso (Not Fields.Movement_StockCageAssetGrid_Columns.EditStocktakeButton.IsDataAction AndAlso Not Fields.Movement_StockCageAssetGrid_Columns.EditStocktakeButton.ControlPermissions.IsModal))) AndAlso row.Value(Fields.Movement_StockCageAssetGrid_Columns.HasStocktakeID) Then
				Movement_StockCageAssetGrid_ButtonClick(sender, "MOVEMENT_STOCKCAGEASSETGRID_EDITSTOCKTAKEBUTTON", row)
			End If

		End With
	End Sub
	''' <summary>
	''' Row Double Click Event Handler.
	''' </summary>
	''' <param name="sender">The Control.</param>
	''' <param name="row">The selected GridRow.</param>
	''' <remarks>
	''' Checks the CurrentPermissionType on the first DataButton's permission.<br/>
	''' If the CurrentPermissionType is Enabled, then it invokes the ButtonClick Sub of the first Data Button <br/>
	''' If the CurrentPermissionType is Modal, then the Button is checked to ensure it is not the DataAction or a Modal Button.  If it is not, only then is the ButtonClick Sub of the first Data Button invoked <br/>
	''' </remarks>
	Friend Sub StockLocationMovementGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

		With _cfg.Fields


			' Also requires the row to have a pick list. Stocktake rows are reached only through
			' the menu.
			If (Fields.StockLocationMovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.StockLocationMovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso (Not Fields.StockLocationMovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.StockLocationMovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal))) AndAlso row.Value(Fields.StockLocationMovementGrid_Columns.HasPickListID) Then
				StockLocationMovementGrid_ButtonClick(sender, "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON", row)
			End If

		End With
	End Sub
#End Region

#Region " UIControlEventChanged Handlers "
	''' <summary>
	''' UIControlEventChanged handler for Fields.Asset_StockLayerStockLocationIDFilterComboBox
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub Asset_StockLayerStockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try

			With _cfg.Fields


				' While the tally has events, RefreshGrids_AssetTab does nothing. It is lowered
				' again before the explicit refresh below, which would otherwise be skipped.
				_cfg.TabFilterEventTally.Increment()
				Asset_StockCageGrid_DATA.CacheItem = Nothing
				_cfg.TabFilterEventTally.Decrement()

				' The grid refresh must come before RefreshState. GetState reads
				' Asset_StockCageGrid_DATA.CacheItem, and read straight after the clear above it
				' reports HasNoAsset_StockCageGridData, which denies the asset buttons.
				_cfg.BusinessLogic.RefreshGrids_AssetTab(sender, e)
				Me.RefreshState()

			End With


		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
			Return
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
			Return
		Finally
			'Handle Any Errors
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub
	''' <summary>
	''' UIControlEventChanged handler for Fields.IsActiveCheckBox
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try

			With _cfg.Fields


				' Any toggle marks the record dirty. RefreshState follows because the IsNotActive
				' state depends on this checkbox.
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.None)
				Me.RefreshState()

			End With


		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
			Return
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
			Return
		Finally
			'Handle Any Errors
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub
	''' <summary>
	''' UIControlEventChanged handler for Fields.LayerCountTextBox
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub LayerCountTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

		Try

			With _cfg.Fields


				' The layer count feeds Main_IsValid, so the Save permission is recomputed on each
				' edit. No state rule depends on it, so RefreshState is not called.
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.None)
			End With


		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
			Return
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
			Return
		Finally
			'Handle Any Errors
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub
#End Region

#Region " RefreshControlPermissions Method(s) "
	''' <summary>
	''' Holds the dirty flag last acted on by Main_RefreshControlPermissions. It is compared with
	''' DataBinder.IsDirty to detect a change.
	''' </summary>
	Private main_IsDirty As Boolean

	''' <summary>
	''' Controls the Permission Types applied to Modal enabled controls based on the state of IsDirty.
	''' </summary>
	''' <param name="userInteractionType">Where null, the User Interaction is unknown.  Where passed: Called From Simple/ComplexControlEventChanged under a Dirty Condition.  Otherwise this value is passed by the Cancel Click Button Event.</param>
	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

		Dim fld = _cfg.Fields


		Dim dataIsDirty As Boolean = _cfg.DataBinder.IsDirty
		Dim mainIsValid As Boolean = True
		If Not Main_IsValid() Then
			mainIsValid = False
		End If


		' The block below runs only when the dirty flag has changed since the last call. Repeated
		' TextChanged events therefore do not reapply the modal permissions. The Save and Cancel
		' rules after the block are still recomputed on every call.
		If dataIsDirty <> main_IsDirty Then

			main_IsDirty = dataIsDirty

			' While there are unsaved edits the main form is modal, and other windows, the left
			' and top menus and the other tabs get a Modal permission. The Main tab is excluded.
			App.MainForm.IsModal = dataIsDirty

			Dim dirtyScreenTabPemissionType, isDirtyOrActionPermissionType As PermissionType

			'Dirty/NotActive Modal State Trigger
			If dataIsDirty Then

				dirtyScreenTabPemissionType = PermissionType.Modal
				isDirtyOrActionPermissionType = PermissionType.Denied

			Else

				dirtyScreenTabPemissionType = PermissionType.Enabled
				isDirtyOrActionPermissionType = PermissionType.Enabled

			End If

			App.MainForm.SetNonActiveWindows(dirtyScreenTabPemissionType)
			App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
			App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType

			'ScreenTab ModalPermissionTypes
			SetScreenTabModalPermissionType("Main", dirtyScreenTabPemissionType)

			'Action Button Modal PermissionTypes
			fld.PrintLabelButton.ControlPermissions.ModalPermissionType = isDirtyOrActionPermissionType
			fld.CloseStockCageButton.ControlPermissions.ModalPermissionType = isDirtyOrActionPermissionType

			' Only Add and Change set the field modal permissions. None, which the change handlers
			' pass, and All, Delete, View and Cancel leave the fields as they are.
			If userInteractionType = UserInteractionType.Add Then

				fld.AddedTextTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.AssetCountTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.ClosedTextTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.CompletedTextTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.ConsignmentClientNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.HandlingUnitStockLocationNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.IsActiveCheckBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.IsInternalCheckBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.IsStockCageForeignAssetCheckBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.IsStockCageRepatriationCheckBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.LayerCountTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.LocationNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageAssetModelNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageAssetStatusNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageAssetTypeNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageFailureCategoryNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageModelGroupNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageOwnerClientNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageReturnReasonNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageServiceContractNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockLocationNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockLocationStatusNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockLocationStockLocationNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType

			ElseIf userInteractionType = UserInteractionType.All Then

			ElseIf userInteractionType = UserInteractionType.Change Then

				fld.AddedTextTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.AssetCountTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.ClosedTextTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.CompletedTextTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.ConsignmentClientNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.HandlingUnitStockLocationNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.IsActiveCheckBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.IsInternalCheckBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.IsStockCageForeignAssetCheckBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.IsStockCageRepatriationCheckBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.LayerCountTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.LocationNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageAssetModelNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageAssetStatusNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageAssetTypeNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageFailureCategoryNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageModelGroupNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageOwnerClientNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageReturnReasonNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockCageServiceContractNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockLocationNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockLocationStatusNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType
				fld.StockLocationStockLocationNameTextBox.ControlPermissions.ModalPermissionType = dirtyScreenTabPemissionType

			ElseIf userInteractionType = UserInteractionType.Delete Then

			ElseIf userInteractionType = UserInteractionType.View Then

			End If

			fld.Main_EditStockLocation_MoveButton.ControlPermissions.ModalPermissionType = isDirtyOrActionPermissionType
			fld.Main_StockLocation_CompleteStockCageButton.ControlPermissions.ModalPermissionType = isDirtyOrActionPermissionType


		End If

		' Save is enabled only when there are unsaved edits and Main_IsValid passes. For example,
		' a cleared layer count with IsDirty True still denies Save.
		If dataIsDirty AndAlso mainIsValid Then
			fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
		Else
			fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
		End If

		' Cancel stays enabled on a new record even with no edits, so an unsaved Add screen can
		' always be closed.
		If dataIsDirty OrElse Not fld.StockLocationID.HasValue Then
			fld.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
		Else
			fld.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
		End If

	End Sub
	''' <summary>
	''' Sets the ScreenTab's ModalPermissionType to that provided for each tab except the excluded tab.
	''' </summary>
	''' <param name="excludeScreenTab">The Screen Tab's Name property to be excluded from having the pemissionType applied.</param>
	''' <param name="permissionType">The RalnoRo.WinForms.Security.PermissionType to be applied to the Screen Tab's ModalPermissionType.</param>
	Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)

		With _cfg.Fields

			' Tab names are compared literally. Every tab except the one named receives the
			' permission type.
			If excludeScreenTab <> "Main" Then
				.MainTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "Asset" Then
				.AssetTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "Movement_StockCageAsset" Then
				.Movement_StockCageAssetTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "StockLocationMovement_StockCage" Then
				.StockLocationMovement_StockCageTab.ControlPermissions.ModalPermissionType = permissionType
			End If

		End With
	End Sub

	Public Function Main_IsValid() As Boolean

		' The layer count is the only required value checked here. An empty box makes the record
		' invalid and denies Save.
		If _cfg.Fields.LayerCountTextBox.Value Is Nothing Then Return False

		Return True

	End Function

#End Region

#Region " Refresh "
	''' <summary>
	''' Returns the current <see cref="State"/>
	''' </summary>
	''' <returns>A <see cref="State"/> object</returns>
	''' <remarks>Used extensively by <see cref="RefreshState"/> to Enable/Disable Controls with <see cref="RalnoRo.WinForms.Security.ControlPermission.ControlPermissionType"/></remarks>
	Protected Function GetState() As State

		With _cfg.Fields
			' Arguments are positional and must stay in the order of the State constructor.
			' ExactMatch counts only an exact True or False, so a null IsClosed is not closed and
			' a null PrevIsActive does not set NotPrevIsActive. IsNotActive follows the checkbox
			' as currently edited, while NotPrevIsActive follows the stored PrevIsActive value.
			Return New State(
				Not .StockLocationID.HasValue,
				.StockLocationID.HasValue,
				Asset_StockCageGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Asset_StockCageGrid_DATA.CacheItem.Data),
				GeneralHelpers.ExactMatch(.IsClosed, True),
				GeneralHelpers.ExactMatch(.IsComplete, True),
				GeneralHelpers.ExactMatch(.IsEmpty, True),
				GeneralHelpers.ExactMatch(.IsGasRegulator, True),
				GeneralHelpers.ExactMatch(.IsActiveCheckBox.IsChecked, False),
				GeneralHelpers.ExactMatch(.PrevIsActive, False)
			   )
		End With

	End Function
	''' <summary>
	''' Refreshes the State and also ensures the ControlPermissions are reset and then applied based on the CurrentPermissionType and the applicable <see cref="State"/> .
	''' </summary>
	Public Sub RefreshState()

		Try
			' Skipped while a tab filter refresh is in progress. The Finally block below still
			' runs.
			If _cfg.IsScreenTabFilterRefreshInProgress Then Return
			Dim fld = _cfg.Fields

			'Get Current State
			_currentState = GetState()


			'RESET
			'UI State Permissions
			fld.MainTab.ControlPermissions.ResetState()
			fld.AssetTab.ControlPermissions.ResetState()
			fld.Movement_StockCageAssetTab.ControlPermissions.ResetState()
			fld.StockLocationMovement_StockCageTab.ControlPermissions.ResetState()


			'Relevant Tabs must also be reset individually.
			If fld.Tabs.SelectedTab = fld.AssetTab.Name Then
				fld.AssetTab.ControlPermissions.ResetState()
			End If
			If fld.Tabs.SelectedTab = fld.Movement_StockCageAssetTab.Name Then
				fld.Movement_StockCageAssetTab.ControlPermissions.ResetState()
			End If
			If fld.Tabs.SelectedTab = fld.StockLocationMovement_StockCageTab.Name Then
				fld.StockLocationMovement_StockCageTab.ControlPermissions.ResetState()
			End If
			fld.IsActiveCheckBox.ControlPermissions.ResetState()
			fld.LayerCountTextBox.ControlPermissions.ResetState()
			fld.PrintLabelButton.ControlPermissions.ResetState()
			fld.CloseStockCageButton.ControlPermissions.ResetState()
			fld.Main_EditStockLocation_MoveButton.ControlPermissions.ResetState()
			fld.Main_StockLocation_CompleteStockCageButton.ControlPermissions.ResetState()
			fld.Asset_AssetStorage_EndButton.ControlPermissions.ResetState()
			fld.Asset_AssetStorage_AddButton.ControlPermissions.ResetState()
			fld.Asset_ExportAssetReportToExcelButton.ControlPermissions.ResetState()

			'APPLY
			If _currentState.NotPrevIsActive Then fld.IsActiveCheckBox.ControlPermissions.StatePermissionType = PermissionType.Modal
			If _currentState.IsClosed Then fld.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Modal
			If _currentState.IsGasRegulator Then fld.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Modal
			If _currentState.NotPrevIsActive Then fld.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Modal
			' A new record has no stock location yet, so the dependent tabs are denied. If one is
			' selected, the default tab is selected instead.
			If _currentState.Add Then
				fld.AssetTab.ControlPermissions.StatePermissionType = PermissionType.Denied
				If fld.Tabs.SelectedTab = fld.AssetTab.Name Then fld.Tabs.SelectDefaultTab()
			End If
			If _currentState.Add Then
				fld.Movement_StockCageAssetTab.ControlPermissions.StatePermissionType = PermissionType.Denied
				If fld.Tabs.SelectedTab = fld.Movement_StockCageAssetTab.Name Then fld.Tabs.SelectDefaultTab()
			End If
			If _currentState.Add Then
				fld.StockLocationMovement_StockCageTab.ControlPermissions.StatePermissionType = PermissionType.Denied
				If fld.Tabs.SelectedTab = fld.StockLocationMovement_StockCageTab.Name Then fld.Tabs.SelectDefaultTab()
			End If
			If _currentState.Add Then fld.PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			If _currentState.Add Then fld.CloseStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			' Close/ReOpen is denied for a complete or empty cage and while the active box is
			' unchecked, as well as on Add.
			If _currentState.IsComplete Then fld.CloseStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			If _currentState.IsEmpty Then fld.CloseStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			If _currentState.IsNotActive Then fld.CloseStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			If _currentState.NotPrevIsActive Then fld.Main_EditStockLocation_MoveButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			If _currentState.IsComplete Then fld.Main_StockLocation_CompleteStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			If _currentState.IsNotActive Then fld.Main_StockLocation_CompleteStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			' All three asset buttons, including Add, are denied whenever the asset grid has no
			' data.
			If _currentState.HasNoAsset_StockCageGridData Then fld.Asset_AssetStorage_EndButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			If _currentState.HasNoAsset_StockCageGridData Then fld.Asset_AssetStorage_AddButton.ControlPermissions.StatePermissionType = PermissionType.Denied
			If _currentState.HasNoAsset_StockCageGridData Then fld.Asset_ExportAssetReportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Denied

			fld.IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
			fld.LayerCountTextBox.ControlPermissions.ApplyPermissionType()
			fld.PrintLabelButton.ControlPermissions.ApplyPermissionType()
			fld.CloseStockCageButton.ControlPermissions.ApplyPermissionType()
			fld.Main_EditStockLocation_MoveButton.ControlPermissions.ApplyPermissionType()
			fld.Main_StockLocation_CompleteStockCageButton.ControlPermissions.ApplyPermissionType()
			fld.Asset_AssetStorage_EndButton.ControlPermissions.ApplyPermissionType()
			fld.Asset_AssetStorage_AddButton.ControlPermissions.ApplyPermissionType()
			fld.Asset_ExportAssetReportToExcelButton.ControlPermissions.ApplyPermissionType()

			'Apply Tab Permissions
			fld.MainTab.ControlPermissions.ApplyPermissionType()
			fld.AssetTab.ControlPermissions.ApplyPermissionType()
			fld.Movement_StockCageAssetTab.ControlPermissions.ApplyPermissionType()
			fld.StockLocationMovement_StockCageTab.ControlPermissions.ApplyPermissionType()

			'Apply current Tab Permissions too.
			If fld.Tabs.SelectedTab = fld.AssetTab.Name Then
				fld.AssetTab.ControlPermissions.ApplyPermissionType()
			End If
			If fld.Tabs.SelectedTab = fld.Movement_StockCageAssetTab.Name Then
				fld.Movement_StockCageAssetTab.ControlPermissions.ApplyPermissionType()
			End If
			If fld.Tabs.SelectedTab = fld.StockLocationMovement_StockCageTab.Name Then
				fld.StockLocationMovement_StockCageTab.ControlPermissions.ApplyPermissionType()
			End If


		Catch sdEx As ScreenDataException
			_cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
			Return
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
			Return
		Finally
			'Handle Any Errors
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub
#End Region

#Region " Save "
	''' <summary>
	''' Handles the Save Business Logic
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		Dim success As Boolean = True

		' The permission check also covers calls from the keyboard shortcut. Main_Save runs only
		' when Main_PreSave returns True, and the screen reloads only after a successful save.
		If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave Then
			If _cfg.DataBinder.Main_Save And success Then _cfg.Refresh()
		End If

	End Sub
#End Region

#Region " Cancel "

	''' <summary>
	''' Handles the Cancel Button Click Event
	''' </summary>
	''' <param name="sender">The Control Object</param>
	''' <param name="e">The System EventArgs</param>
	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)


		If Not _cfg.Fields.StockLocationID.HasValue Then
			'If Cancel from an Add Operation then close the Screen
			_cfg.DataBinder.IsDirty = False
			Main_RefreshControlPermissions(UserInteractionType.Cancel)
			MainForm.CloseScreen(_cfg)
		Else
			' For an existing record, reloading discards the unsaved edits.
			_cfg.Refresh()
		End If


	End Sub

#End Region

#Region " Additional Methods "
	Friend Sub ApplyTrafficLight()
		With _cfg.Fields
			'StockCageAssetStatus
			.StockCageAssetStatusNameTextBox.ForeColor = Nothing
			' Colours are reset to the gray default first, so a status with no traffic light does
			' not keep the previous colours. Permissions are reapplied afterwards.
			.StockCageAssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Grey)
			If .StockCageAssetStatusTrafficLightID.HasValue Then
				.StockCageAssetStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.StockCageAssetStatusTrafficLightID.Value)
				.StockCageAssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.StockCageAssetStatusTrafficLightID.Value)
			End If
			.StockCageAssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
			'StockLocationStatus
			.StockLocationStatusNameTextBox.ForeColor = Nothing
			.StockLocationStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(DAL.Constants.Enums.TrafficLight.Grey)
			If .TrafficLightID.HasValue Then
				.StockLocationStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
				.StockLocationStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
			End If
			.StockLocationStatusNameTextBox.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

	Friend Sub ApplyTabCount()
		With _cfg.Fields

			' Counts appear in the captions only for an existing record. A null count concatenates
			' as an empty string, so the caption becomes "Assets ()". A count of 12 gives "Assets
			' (12)".
			If .StockLocationID IsNot Nothing Then

				.Tabs.SetCaption("Asset", "Assets (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_StockCage.Fields.ASSETCOUNT) & ")")
				.Tabs.SetCaption("Movement_StockCageAsset", "Asset Movements (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_StockCage.Fields.ASSETMOVEMENTCOUNT) & ")")
				.Tabs.SetCaption("StockLocationMovement_StockCage", "Stock Cage Movements (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_StockCage.Fields.STOCKCAGEMOVEMENTCOUNT) & ")")

			Else

				.Tabs.SetCaption("Asset", "Assets")
				.Tabs.SetCaption("Movement_StockCageAsset", "Asset Movements")
				.Tabs.SetCaption("StockLocationMovement_StockCage", "Stock Cage Movements")

			End If
		End With
	End Sub
	''' <summary>
	''' Close the StockCage
	''' </summary>
	Friend Function CloseStockCage() As Boolean

		With _cfg.Fields
			Dim success As Boolean = True

			' The same procedure closes and reopens the cage. The last argument is False here to
			' close and True in ReOpenStockCage.
			Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation_CloseStockCage.Execute(.LocationID, .StockLocationNameTextBox.Value, False)

			If Not result.Success Then
				success = False
				' Validation failures are only shown to the user. Any other failure is also
				' logged.
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If

			' The screen is refreshed whether or not the procedure succeeded, so it shows the
			' stored state after a failure too.
			_cfg.Refresh()


			Return success
		End With

	End Function
	''' <summary>
	''' ReOpen the StockCage
	''' </summary>
	Friend Function ReOpenStockCage() As Boolean

		With _cfg.Fields
			Dim success As Boolean = True

			Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation_CloseStockCage.Execute(.LocationID, .StockLocationNameTextBox.Value, True)

			If Not result.Success Then
				success = False
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If

			_cfg.Refresh()


			Return success
		End With

	End Function
	''' <summary>
	''' Completes all Stock Layer(s) for this Stock Cage.
	''' </summary>
	Friend Function StockLocation_CompleteStockCage() As Boolean

		With _cfg.Fields
			Dim msg As String = "Are you sure you want to mark all Stock Layer(s) as complete?"
			' The message is always set, so the confirmation always appears. Answering No returns
			' False without calling the procedure or refreshing.
			If Not String.IsNullOrEmpty(msg) AndAlso MessageBoxHelper.ShowYesNo(msg) = Windows.Forms.DialogResult.No Then Return False

			Dim success As Boolean = True

			Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation_CompleteStockCage.Execute(.LocationID, .StockLocationNameTextBox.Value)

			If Not result.Success Then
				success = False
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If

			_cfg.Refresh()


			Return success
		End With

	End Function
	''' <summary>
	''' Completes the Stock Layer for this Stock Cage.
	''' </summary>
	Friend Function StockLocation_CompleteStockLayer(ByVal row As GridRow) As Boolean

		With _cfg.Fields
			Dim success As Boolean = True

			' The first argument is False to complete the layer.
			' StockLocation_UndoCompleteStockLayer passes True to undo it. The cage and layer are
			' identified by name from the grid row.
			Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation_CompleteStockLayer.Execute(False, row.Value(Fields.StockLocation_StockLayerGrid_Columns.StockCageStockLocationName), row.Value(Fields.StockLocation_StockLayerGrid_Columns.StockLayerStockLocationName))

			If Not result.Success Then
				success = False
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If

			_cfg.Refresh()


			Return success
		End With

	End Function
	''' <summary>
	''' UnComplete the Stock Layer for this Stock Cage.
	''' </summary>
	Friend Function StockLocation_UndoCompleteStockLayer(ByVal row As GridRow) As Boolean

		With _cfg.Fields
			Dim success As Boolean = True

			Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation_CompleteStockLayer.Execute(True, row.Value(Fields.StockLocation_StockLayerGrid_Columns.StockCageStockLocationName), row.Value(Fields.StockLocation_StockLayerGrid_Columns.StockLayerStockLocationName))

			If Not result.Success Then
				success = False
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If

			_cfg.Refresh()


			Return success
		End With

	End Function

#End Region

End Class
End Namespace
