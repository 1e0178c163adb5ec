' Drives a details screen that applies one chosen foreign-asset decision to a filtered set of
' sales order lines. Filter combos narrow a grid of lines. Header combos pick the decision,
' service contract and suggested owner, and Apply All sends the filters and header choices to a
' single data-layer call. Each handler that changes a value feeds GetState into RefreshState or
' RefreshState_Grid to set control permissions, and Main_RefreshControlPermissions locks or
' unlocks the application while edits are unsaved. All working data lives on the shared
' Configuration (_cfg), its Fields, DataBinder and CustomMethods, and on the screen caches
' Grid_DATA, FILTER_PANEL_DATA and SCREENDATA.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants.View
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Telerik.WinControls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details
	''' <summary>
	''' Holds only two pieces of its own state: the last computed State and the last modal flag.
	''' Every other value is read from or written to the Configuration passed to the constructor, so
	''' several handlers here may act on the same controls and caches in turn.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' Shared screen configuration. It is assigned once in the constructor and read by every
		''' method, so a Nothing config fails on the first handler that runs.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Written only by RefreshState, and it stays Nothing until RefreshState first runs.
		''' RefreshState_Grid builds its own local State and does not update this field.
		''' </summary>
		Private _currentState As State
		''' <summary>
		''' Returns the State from the most recent RefreshState, or Nothing before the first one, to
		''' code in the same assembly.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property


		''' <summary>
		''' Only stores the configuration. No state or permissions are computed here, so callers
		''' must run RefreshState (directly or through a handler) before CurrentState is meaningful.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Opens the review list screen pre-filtered from the live asset model and asset type
		''' filter combos (not the values the filter was last run with), the header consignment
		''' client, the current user and the system date, limited to last decisions. If a filter
		''' combo is empty, Nothing is passed for that parameter.
		''' </summary>
		Public Sub VIEWSALESORDERLINE_FOREIGNASSETDECISIONREVIEWBUTTON_Click(sender As Object, e As EventArgs)
			Dim frm As Fields = _cfg.Fields
			App.MainForm.OpenScreen(GetType(SalesOrderLine_ForeignAssetDecisionReview.List.Configuration), New SalesOrderLine_ForeignAssetDecisionReview.List.SpawnParameters With {
				 .AssetModelID = _cfg.Fields.AssetModelIDFilterComboBox.SelectedValue,
				 .AssetTypeID = _cfg.Fields.AssetTypeIDFilterComboBox.SelectedValue,
				 .ConsignmentClientID = _cfg.Fields.ConsignmentClientID,
				 .ForeignAssetDecisionByUID = WinForms.Settings.WFSV.CurrentUser.UserID,
				 .ForeignAssetDecisionDate = APSV.SysDate,
				 .IsLastForeignAssetDecision = True
				}, False)
		End Sub

		''' <summary>
		''' Routes through _cfg.BusinessLogic rather than Me. The Boolean result of ApplyAll is
		''' discarded, so the user learns of a failure only from the message boxes ApplyAll shows
		''' itself.
		''' </summary>
		Public Sub Main_ApplyAllButton_Click(sender As Object, e As EventArgs)
			Dim frm As Fields = _cfg.Fields
			_cfg.BusinessLogic.ApplyAll()
		End Sub
		''' <summary>
		''' Maps keyboard shortcuts for the screen. Select Case True picks the first matching case
		''' from top to bottom. The plain F-key cases ignore modifiers, so for example Alt+F7 still
		''' moves focus. F12 and F11 only focus Save or Cancel on the Main tab, while Alt+S and
		''' Alt+C also invoke the handler, and only when that button's current permission is
		''' Enabled.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					Select Case True
						' F7 moves focus backward and F8 forward from whichever control is active
						' on the screen.
						Case e.KeyCode = Keys.F7
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
						Case e.KeyCode = Keys.F8
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
						Case e.KeyCode = Keys.F12
							If .Fields.Tabs.SelectedTab = "Main" Then
								_cfg.Fields.MainSaveButton.Select()
							End If
						' The comparison binds tighter than And, so this reads as Alt held and key
						' is S. Alt+S does nothing when Save is hidden or disabled, and that is
						' the case whenever the screen is clean or invalid.
						Case e.Alt And e.KeyCode = Keys.S
							If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
								If .Fields.Tabs.SelectedTab = "Main" Then
									.Fields.MainSaveButton.Select()
									' MainSaveButton_Click checks the same Enabled permission
									' again itself, so it is also safe to call directly with
									' Nothing arguments.
									.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
								End If
							End If
						Case e.KeyCode = Keys.F11
							If .Fields.Tabs.SelectedTab = "Main" Then
								_cfg.Fields.MainCancelButton.Select()
							End If
						Case e.Alt And e.KeyCode = Keys.C
							If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
								If .Fields.Tabs.SelectedTab = "Main" Then
									.Fields.MainCancelButton.Select()
									' Cancel with no ClientID closes the screen entirely; see
									' CancelButton_Click.
									.BusinessLogic.CancelButton_Click(Nothing, Nothing)
								End If
							End If
						Case e.KeyCode = Keys.F4
							' A column width of 0 means the filter panel is collapsed, so F4
							' highlights Expand. Otherwise it highlights Collapse. Either way the
							' button is only highlighted, not clicked.
							If App.MainForm.ScreenDock.GetColumnByLayoutPanel(EXPANDED_FILTER_PANEL).Width = 0 Then
								_cfg.Fields.FilterPanelExpandButton.Highlight()
							Else
								_cfg.Fields.FilterPanelCollapseButton.Highlight()
							End If
						Case e.Alt And e.KeyCode = Keys.F
							If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
								.Fields.FilterPanelFilterButton.Select()
								' Alt+F behaves like pressing Filter: the grid cache is dropped
								' and the screen is refreshed.
								.BusinessLogic.FilterButton_Click(Nothing, Nothing)
							End If
						Case e.Alt And e.KeyCode = Keys.L
							If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
								.Fields.FilterPanelClearButton.Select()
								' Alt+L behaves like pressing Clear, which resets the spawn
								' parameters and all four filter combos.
								.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
							End If
					End Select
				End With
			Catch ex As Common.Structures.ScreenDataException
				' A ScreenDataException carries its own message, parameter text and user message
				' into the abort. Any other exception passes Nothing for these and relies on the
				' exception object alone.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "KeyDown")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "KeyDown")
			Finally
				' The critical-error path runs whenever the abort flag is set on the
				' configuration. That includes a flag set earlier by another handler, not only one
				' set by this method's catch blocks.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Brings the Main tab grid up to date in a fixed order: first-time initialisation, then
		''' row permissions from current state, then a data reload. The reload happens only when the
		''' screen is not yet initialised, the grid has unsaved edits, or the grid data reports
		''' itself invalid, so a clean, valid, already-loaded grid keeps its rows.
		''' </summary>
		Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
			With _cfg
				If Not .Fields.Grid.IsInitialised Then
					.Fields.Grid.Initialise()
				End If
				' Runs before any reload, so column permissions come from the combos and cache as
				' they stand now. For example, right after FilterButton_Click the cache is
				' Nothing, so the state reports no grid data.
				.BusinessLogic.RefreshState_Grid()
				If Not .IsInitialised OrElse
					 .Fields.Grid.IsDirty OrElse
					 Not Grid_DATA.IsValid() Then
					.DataBinder.Refresh_Grid()
					' After a reload, the grid's dependency permission is forced to Enabled. Its
					' state permission set by RefreshState_Grid still applies on top of that.
					.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				End If
			End With
		End Sub

		''' <summary>
		''' Resets, sets and then applies grid permissions. Later assignments overwrite earlier ones
		''' for the ServiceContractID column. With a decision selected that is not owned by the
		''' consignment client, the column is Invisible. With no decision, the not-owned flag is
		''' also true, but the later Disabled wins, so the column shows disabled. A header service
		''' contract that is chosen then hides it regardless.
		''' </summary>
		Public Sub RefreshState_Grid()
			Try
				With _cfg.Fields
					Dim state As State = GetState()
					' Only the grid and its two columns are reset and applied here. The grid's own
					' state permission takes effect when Grid.ApplyPermissionType runs, which in
					' this class happens in Main_RefreshControlPermissions.
					.Grid.ControlPermissions.ResetState()
					Fields.Grid_Columns.ServiceContractID.ControlPermissions.ResetState()
					Fields.Grid_Columns.IsSelected.ControlPermissions.ResetState()
					' With no decision chosen, the whole grid and its IsSelected column are
					' disabled, so rows cannot be ticked until a decision exists.
					If state.HasNoForeignAssetDecisionID Then
						.Grid.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If state.ForeignAssetHandlingDecisionID_IsNotOwnedByConsignmentClient Then
						Fields.Grid_Columns.ServiceContractID.ControlPermissions.StatePermissionType = PermissionType.Invisible
					End If
					If state.HasNoForeignAssetDecisionID Then
						Fields.Grid_Columns.ServiceContractID.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If state.HasNoForeignAssetDecisionID Then
						Fields.Grid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					' A contract chosen in the header hides the per-row contract column, because
					' the header choice is what ApplyAll sends.
					If state.HasServiceContractID Then
						Fields.Grid_Columns.ServiceContractID.ControlPermissions.StatePermissionType = PermissionType.Invisible
					End If
					Fields.Grid_Columns.ServiceContractID.ControlPermissions.ApplyPermissionType()
					Fields.Grid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "RefreshState_Grid")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "RefreshState_Grid")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Writes each changed row's validity into the hidden ISVALID column so that Grid_IsValid
		''' can aggregate over all rows. Grid_RowIsValid only checks for Nothing, so any real row is
		''' stored as valid. Then it recomputes the modal lock and Save and Cancel visibility for
		''' grid activity.
		''' </summary>
		Public Sub Grid_GridChanged(sender As Object, row As WinForms.Controls.Grids.GridRow)
			If row IsNot Nothing Then
				row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Me.Grid_RowIsValid(row)
			End If
			Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.GridActivity, _cfg.Fields.Grid.Name)
		End Sub

		''' <summary>
		''' Editing any column other than IsSelected ticks IsSelected on that row. Unticking
		''' IsSelected clears the row's changed flag. Grid_GridChanged runs first, so its permission
		''' pass sees the selection before this adjustment.
		''' </summary>
		Public Sub Grid_CellValueChanged(sender As Object, column As WinForms.Controls.Grids.GridColumn, row As WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				Grid_GridChanged(sender, row)
				If column Is Fields.Grid_Columns.IsSelected Then
					If row.Value(Fields.Grid_Columns.IsSelected) = False Then
						row.Value(Fields.Grid_Columns.COLUMN_HASCHANGED) = False
					End If

				Else
					row.Value(Fields.Grid_Columns.IsSelected) = True
				End If
				' When no rows remain ticked, the grid is marked clean and permissions are
				' recomputed, which can release the application lock. Example: the user edits the
				' contract on one row, which ticks that row, then unticks it. The filter then
				' returns nothing, IsDirty becomes False, and menus re-enable if the DataBinder is
				' also clean.
				If Common.Helpers.GeneralHelpers.IsEmpty(Common.Helpers.GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True)) Then
					.Grid.IsDirty = False
					_cfg.BusinessLogic.Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.GridActivity, .Grid.Name)
				End If
				' The custom hook runs after the built-in handling. A ScreenDataException thrown
				' here is caught by this same Try and only logged, so unlike the filter handlers
				' it does not abort and close the screen.
				Try
					_cfg.CustomMethodResult = _cfg.CustomMethods.Grid_CellValueChanged(sender, column, row)
					If _cfg.CustomMethodResult.IsScreenDataException Then
						Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
					End If
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "Grid_CellValueChanged")
				End Try
			End With
		End Sub
		''' <summary>
		''' When a ServiceContractID cell editor opens, its drop-down is rebound to the contracts
		''' for that row's asset type and the header consignment client. A row without an asset type
		''' gets an empty list. A failed lookup throws ScreenDataException, which is not caught in
		''' this method and goes to the caller.
		''' </summary>
		Public Sub Grid_CellEditorInitialised(sender As Object, column As WinForms.Controls.Grids.GridColumn, row As WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				If column.ColumnName = Fields.Grid_Columns.ServiceContractID.ColumnName Then
					If row.Value(Fields.Grid_Columns.AssetTypeID) IsNot Nothing Then
						' Uses the same lookup arguments as the header contract combo in
						' ConsignmentClientID_TextChanged and AssetTypeID_TextChanged, except that
						' the asset type comes from the row, not from the header.
						Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, row.Value(Fields.Grid_Columns.AssetTypeID), Nothing, .ConsignmentClientID, True, False, True, True)
						If Not cacheItem.Success Then
							Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
						End If
						.Grid.RebindCombo(cacheItem.Data)
					Else
						.Grid.RebindCombo(Nothing)
					End If
				End If
			End With
		End Sub

		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)
			Dim frm As Fields = _cfg.Fields
			' Dispatches on the grid button's name. Only the view-action-text button is handled,
			' and any other name falls through with no effect.
			Select Case buttonName
				Case "GRID_VIEWACTIONTEXTBUTTON" 'ViewActionTextButton
					Try
						' Exceptions from the custom hook are logged and swallowed, so a failing
						' view action leaves the screen open and unchanged.
						_cfg.CustomMethodResult = _cfg.CustomMethods.Grid_ViewActionTextButton_Click(sender, row)
						If _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
					Catch ex As Exception
						MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "Grid_ButtonClick")
					End Try

			End Select
		End Sub

		Friend Sub Grid_RowClick(sender As Object, column As WinForms.Controls.Grids.GridColumn, row As WinForms.Controls.Grids.GridRow)
			Dim frm As Fields = _cfg.Fields
			' Acts only on clicks in the error-button column of rows whose error flag is set.
			' CBool turns a Nothing flag into False, so rows never saved with an error show
			' nothing.
			If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
				' Rows flagged as failed but with no stored text get a fixed fallback message
				' instead of an empty box.
				If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
					MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
				Else
					MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
				End If
			End If
		End Sub

		Friend Sub Grid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)
			Dim frm As Fields = _cfg.Fields
			' Double-click runs the view action when its column is Enabled. It also runs when the
			' column is Disabled, provided the action is not a data action and the disable did not
			' come from the modal lock. While the screen is dirty, the column's modal permission
			' is Disabled (see Main_RefreshControlPermissions).
			If Fields.Grid_Columns.ViewActionTextButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
				 (Fields.Grid_Columns.ViewActionTextButton.ControlPermissions.CurrentPermissionType = PermissionType.Disabled _
				  AndAlso Not Fields.Grid_Columns.ViewActionTextButton.IsDataAction AndAlso
				  Not Fields.Grid_Columns.ViewActionTextButton.ControlPermissions.IsModal) Then
				Grid_ButtonClick(sender, "GRID_VIEWACTIONTEXTBUTTON", row)
			End If
		End Sub

		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			Dim frm As Fields = _cfg.Fields
			' Dropping the grid cache before Refresh means the old rows are not kept as cached
			' data. GetState also reports no grid data while the cache is Nothing, which keeps the
			' decision combo and Apply All off until rows load.
			Grid_DATA.CacheItem = Nothing
			_cfg.IsFilterButtonClicked = True
			_cfg.Refresh()
		End Sub

		''' <summary>
		''' Returns the filters to blank. Fresh SpawnParameters replace whatever the screen was
		''' opened with. Events are not suppressed here, so setting each filter combo to Nothing may
		''' run its SelectedValueChanged handler and the cascades there before the final Refresh.
		''' </summary>
		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing
				_cfg.SpawnParameters = New SpawnParameters
				.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				.AssetModelIDFilterComboBox.SelectedValue = Nothing
				.ForeignAssetActionTextIDFilterComboBox.SelectedValue = Nothing
				.CompositeBadgeLabelClientIDFilterComboBox.SelectedValue = Nothing
				' Resetting the flag records that the grid now reflects no explicit filter run.
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()
			End With
		End Sub

		''' <summary>
		''' Collapses the filter panel, then moves focus to the first control inside the content
		''' panel. This requires FindPanelById to return a TableLayoutPanel that holds at least one
		''' control; otherwise the cast or the index throws.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
		End Sub

		''' <summary>
		''' Expands the filter panel and puts focus on the first filter so the user can type
		''' straight away.
		''' </summary>
		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub

		''' <summary>
		''' Cascade for the top-level filter. It shows Filter only while the filters are valid, then
		''' reloads the model list for the new type and client and the action-text list for type and
		''' model. Next it drops grid results, runs the custom hook, and finally recomputes
		''' permissions. A failed lookup or hook error aborts the screen through the catch blocks.
		''' </summary>
		Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
					End If
					' Cleared first so that a model belonging to the previous asset type cannot
					' stay selected against the new one.
					.AssetModelIDFilterComboBox.SelectedValue = Nothing
					If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
						FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.Get(.AssetTypeIDFilterComboBox.SelectedValue, .ClientID)
						If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
						End If
						' Suppression is switched on around Initialize so that filling the combo
						' does not fire its own change handlers. The flag lives on shared
						' settings, so it must be turned off straight afterwards for other
						' screens.
						WinForms.Settings.WFSV.IsSuppressEvents = True
						.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress.Fields.ASSETMODELID, Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress.Fields.ASSETMODELFULLNAME)
						WinForms.Settings.WFSV.IsSuppressEvents = False
						.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					Else
						' With no asset type, the model combo is emptied and disabled, because its
						' list is keyed on the type.
						.AssetModelIDFilterComboBox.Clear()
						.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
					End If
					.ForeignAssetActionTextIDFilterComboBox.SelectedValue = Nothing
					If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
						' The action-text list depends on both type and model. The model passed
						' here is whatever the combo holds after the clear and reload above,
						' normally none, so the list covers the whole type.
						FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM = APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.Get(.AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, .ClientID)
						If Not FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM, False, False)
						End If
						WinForms.Settings.WFSV.IsSuppressEvents = True
						.ForeignAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM.Data, Common.DAL.Silos.SalesOrderLine_ForeignAssetActionText.Fields.FOREIGNASSETACTIONTEXTID, Common.DAL.Silos.SalesOrderLine_ForeignAssetActionText.Fields.FOREIGNASSETACTIONFULLTEXT)
						WinForms.Settings.WFSV.IsSuppressEvents = False
						.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					Else
						.ForeignAssetActionTextIDFilterComboBox.Clear()
						.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
					End If
					' Any filter change makes the displayed rows stale, so the cache is dropped
					' and the content hidden until Filter is pressed again. While the screen is
					' still initialising, the filter flag and content visibility are left as they
					' are.
					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					' The custom hook runs after the built-in cascade. Here a ScreenDataException
					' from it is thrown inside the outer Try and does abort the screen.
					' RefreshState comes last so that permissions see the final combo values.
					_cfg.CustomMethodResult = _cfg.CustomMethods.AssetTypeIDFilterComboBox_SelectedValueChanged(sender, e)
					If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Same pattern as the asset type handler, but only the action-text list depends on the
		''' model. The guard checks the asset type, not the model, so clearing the model reloads the
		''' action texts for the type alone, with a Nothing model.
		''' </summary>
		Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
					End If
					.ForeignAssetActionTextIDFilterComboBox.SelectedValue = Nothing
					If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
						FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM = APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.Get(.AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, .ClientID)
						If Not FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM, False, False)
						End If
						WinForms.Settings.WFSV.IsSuppressEvents = True
						.ForeignAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM.Data, Common.DAL.Silos.SalesOrderLine_ForeignAssetActionText.Fields.FOREIGNASSETACTIONTEXTID, Common.DAL.Silos.SalesOrderLine_ForeignAssetActionText.Fields.FOREIGNASSETACTIONFULLTEXT)
						WinForms.Settings.WFSV.IsSuppressEvents = False
						.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					Else
						.ForeignAssetActionTextIDFilterComboBox.Clear()
						.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
					End If
					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					_cfg.CustomMethodResult = _cfg.CustomMethods.AssetModelIDFilterComboBox_SelectedValueChanged(sender, e)
					If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Action text has no dependent filters. A change only toggles Filter, invalidates the
		''' shown rows, runs the hook and recomputes permissions.
		''' </summary>
		Public Sub ForeignAssetActionTextIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
					End If
					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					_cfg.CustomMethodResult = _cfg.CustomMethods.ForeignAssetActionTextIDFilterComboBox_SelectedValueChanged(sender, e)
					If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ForeignAssetActionTextIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ForeignAssetActionTextIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Same as the action-text handler. This filter is not read by GetState, but it is the last
		''' argument sent to the ApplyAll data call.
		''' </summary>
		Public Sub CompositeBadgeLabelClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
					End If
					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					_cfg.CustomMethodResult = _cfg.CustomMethods.CompositeBadgeLabelClientIDFilterComboBox_SelectedValueChanged(sender, e)
					If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "CompositeBadgeLabelClientIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "CompositeBadgeLabelClientIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Runs when the header consignment client changes. The contract list is reloaded only when
		''' both asset type and consignment client are set. The suggested-owner list needs only the
		''' consignment client. Unlike the filter handlers, it calls neither the hook nor
		''' RefreshState.
		''' </summary>
		Public Sub ConsignmentClientID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' The contract is cleared before the list is rebuilt, so a contract from
					' another client cannot remain selected. In the Else branch the combo is
					' disabled but its old list is left in place.
					.ServiceContractIDComboBox.SelectedValue = Nothing
					If .AssetTypeID.HasValue And .ConsignmentClientID.HasValue Then
						.ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
						SCREENDATA.ServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID, True, False, True, True)
						If Not SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(SCREENDATA.ServiceContractIDComboBox_CACHEITEM, False, False)
						End If
						WinForms.Settings.WFSV.IsSuppressEvents = True
						.ServiceContractIDComboBox.Initialize(SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAMEWITHDEFAULT)
						WinForms.Settings.WFSV.IsSuppressEvents = False
					Else
						.ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
					End If
					.SuggestedOwnerClientIDComboBox.SelectedValue = Nothing
					If .ConsignmentClientID.HasValue Then
						.SuggestedOwnerClientIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
						' The first argument is true when the header has no ClientID. The
						' consignment client is passed so the owner list is scoped to it.
						SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(Not .ClientID.HasValue, True, .ConsignmentClientID, Nothing)
						If Not SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM, False, False)
						End If
						WinForms.Settings.WFSV.IsSuppressEvents = True
						.SuggestedOwnerClientIDComboBox.Initialize(SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)
						WinForms.Settings.WFSV.IsSuppressEvents = False
					Else
						.SuggestedOwnerClientIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
					End If
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ConsignmentClientID_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ConsignmentClientID_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Both branches clear the decision combo, so any change to the asset model clears it. If
		''' its change event fires, the service contract and suggested owner are cleared in turn.
		''' </summary>
		Public Sub AssetModelID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If Not .AssetModelID.HasValue Then
						.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
					End If
					If .AssetModelID.HasValue Then
						.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
					End If
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetModelID_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetModelID_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Combines the contract reload from ConsignmentClientID_TextChanged with the decision
		''' clear used by the other header fields. Both asset type and consignment client must be
		''' set for the contract list to load; otherwise the combo is disabled.
		''' </summary>
		Public Sub AssetTypeID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					.ServiceContractIDComboBox.SelectedValue = Nothing
					If .AssetTypeID.HasValue And .ConsignmentClientID.HasValue Then
						.ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
						SCREENDATA.ServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID, True, False, True, True)
						If Not SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(SCREENDATA.ServiceContractIDComboBox_CACHEITEM, False, False)
						End If
						WinForms.Settings.WFSV.IsSuppressEvents = True
						.ServiceContractIDComboBox.Initialize(SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAMEWITHDEFAULT)
						WinForms.Settings.WFSV.IsSuppressEvents = False
					Else
						.ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
					End If
					' Either way the decision is cleared, so a new asset type never keeps a
					' decision chosen under the old one.
					If Not .AssetTypeID.HasValue Then
						.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
					End If
					If .AssetTypeID.HasValue Then
						.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
					End If
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetTypeID_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetTypeID_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Any change to this header client clears the decision, whether the new value is set or
		''' empty.
		''' </summary>
		Public Sub CompositeBadgeLabelClientID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If Not .CompositeBadgeLabelClientID.HasValue Then
						.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
					End If
					If .CompositeBadgeLabelClientID.HasValue Then
						.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
					End If
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "CompositeBadgeLabelClientID_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "CompositeBadgeLabelClientID_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Any change to the action text clears the decision, whether the new value is set or
		''' empty.
		''' </summary>
		Public Sub ForeignAssetActionTextID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If Not .ForeignAssetActionTextID.HasValue Then
						.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
					End If
					If .ForeignAssetActionTextID.HasValue Then
						.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
					End If
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ForeignAssetActionTextID_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ForeignAssetActionTextID_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Picking or clearing a decision always clears the contract and suggested owner, because
		''' which of them may be edited depends on the decision. The lock refresh then re-evaluates
		''' Save, since Main_IsValid needs a decision. RefreshState enables the contract combo only
		''' for decisions owned by the consignment client, and the owner combo only for
		''' repatriations. The hook runs last here, after permissions.
		''' </summary>
		Public Sub ForeignAssetDecisionIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If Not .ForeignAssetDecisionIDComboBox.SelectedValue.HasValue Then
						.ServiceContractIDComboBox.SelectedValue = Nothing
					End If
					If .ForeignAssetDecisionIDComboBox.SelectedValue.HasValue Then
						.ServiceContractIDComboBox.SelectedValue = Nothing
					End If
					If Not .ForeignAssetDecisionIDComboBox.SelectedValue.HasValue Then
						.SuggestedOwnerClientIDComboBox.SelectedValue = Nothing
					End If
					If .ForeignAssetDecisionIDComboBox.SelectedValue.HasValue Then
						.SuggestedOwnerClientIDComboBox.SelectedValue = Nothing
					End If
					Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Normal)
					RefreshState()
					_cfg.CustomMethodResult = _cfg.CustomMethods.ForeignAssetDecisionIDComboBox_SelectedValueChanged(sender, e)
					If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ForeignAssetDecisionIDComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ForeignAssetDecisionIDComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' A header contract only changes permissions. HasServiceContractID, which hides the grid's
		''' contract column, is read by RefreshState_Grid, and that runs on the next grid refresh,
		''' not here.
		''' </summary>
		Public Sub ServiceContractIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Normal)
					RefreshState()
					_cfg.CustomMethodResult = _cfg.CustomMethods.ServiceContractIDComboBox_SelectedValueChanged(sender, e)
					If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ServiceContractIDComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ServiceContractIDComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' The owner choice feeds no state flag, so only the lock and Save/Cancel visibility are
		''' recomputed.
		''' </summary>
		Public Sub SuggestedOwnerClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Normal)
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "SuggestedOwnerClientIDComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "SuggestedOwnerClientIDComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Last modal value pushed to the main form. It starts False, so on a clean screen the
		''' first call leaves every modal permission untouched. The Enabled values are written only
		''' on a change from dirty to clean.
		''' </summary>
		Private _LastModal As Boolean
		''' <summary>
		''' Locks the whole application while the screen or the grid holds unsaved changes. Dirty
		''' means DataBinder.IsDirty or Grid.IsDirty. While locked, other windows, both menus, the
		''' filter combos and the view-action-text column go Disabled, and Filter, Clear, Review and
		''' Apply All go Invisible. Once the screen is clean again, all of them return to Enabled.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			With _cfg.Fields
				Dim newPermissionTypeModal As PermissionType
				Dim newPermissionTypeDisabled As PermissionType
				' Dirty header data or a dirty grid both count as unsaved work.
				Dim isModal As Boolean = _cfg.DataBinder.IsDirty
				If _cfg.Fields.Grid.IsDirty Then isModal = True
				Dim isVisibleShouldBeEnabled As Boolean = True
				If Not Main_IsValid() Then isVisibleShouldBeEnabled = False
				If Not Grid_IsValid() Then isVisibleShouldBeEnabled = False
				' Menu, window and filter permissions are rewritten only when the modal flag
				' flips. Repeated calls while the screen stays dirty do not touch them.
				If isModal <> _LastModal Then
					_LastModal = isModal
					App.MainForm.IsModal = isModal
					If isModal Then
						newPermissionTypeModal = PermissionType.Disabled
						newPermissionTypeDisabled = PermissionType.Invisible
					Else
						newPermissionTypeModal = PermissionType.Enabled
						newPermissionTypeDisabled = PermissionType.Enabled
					End If
					App.MainForm.SetNonActiveWindows(newPermissionTypeModal)

					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = newPermissionTypeModal
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = newPermissionTypeModal

					.AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermissionTypeModal
					.AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermissionTypeModal
					.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermissionTypeModal
					.CompositeBadgeLabelClientIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermissionTypeModal
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = newPermissionTypeDisabled
					.FilterPanelClearButton.ControlPermissions.ModalPermissionType = newPermissionTypeDisabled
					.ViewSalesOrderLine_ForeignAssetDecisionReviewButton.ControlPermissions.ModalPermissionType = newPermissionTypeDisabled
					.Main_ApplyAllButton.ControlPermissions.ModalPermissionType = newPermissionTypeDisabled
					Fields.Grid_Columns.ViewActionTextButton.ControlPermissions.ModalPermissionType = newPermissionTypeModal
				End If
				' Example: with a dirty grid but no decision chosen, Main_IsValid fails, so Save
				' stays Invisible even though the application is locked. Save appears only when
				' the screen is dirty and both checks pass.
				If isModal AndAlso isVisibleShouldBeEnabled Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If
				' Cancel stays available on a clean screen with no ClientID, because there it is
				' the way to close the screen (see CancelButton_Click).
				If isModal OrElse Not .ClientID.HasValue Then
					.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
				End If
				' Applied on every call, not only on a flip, so grid permissions set by
				' RefreshState_Grid and the lock take effect together.
				.Grid.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' The header is valid exactly when a decision is selected. Contract and owner are optional
		''' here.
		''' </summary>
		Public Function Main_IsValid() As Boolean

			If Not _cfg.Fields.ForeignAssetDecisionIDComboBox.SelectedValue.HasValue Then
				Main_IsValid = False
			Else
				Main_IsValid = True
			End If
		End Function

		Public Function Grid_IsValid() As Boolean
			With _cfg.Fields
				' A hidden grid or a grid with no data does not block saving.
				If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Invisible OrElse
					.Grid.Data Is Nothing Then
					Grid_IsValid = True
				Else
					' Looks for any row whose ISVALID is False. A row with no ISVALID value yields
					' Nothing, which counts as no error.
					Dim hasError As Boolean = Aggregate row In .Grid.Data Into Any(Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
					' With no stored errors but unsaved edits, the row being edited decides. A
					' Nothing current row fails Grid_RowIsValid, so a dirty grid with no current
					' row is invalid.
					If Not hasError AndAlso .Grid.IsDirty Then
						Grid_IsValid = Grid_RowIsValid(.Grid.CurrentRow(True))
					Else
						Grid_IsValid = Not hasError
					End If
				End If
			End With
		End Function

		''' <summary>
		''' The only rule is presence: Nothing is invalid and any row object is valid.
		''' </summary>
		Public Function Grid_RowIsValid(row As WinForms.Controls.Grids.GridRow) As Boolean
			Dim frm As Fields = _cfg.Fields
			If row Is Nothing Then
				Return False
			Else
				Return True
			End If
		End Function


		''' <summary>
		''' Builds the State positionally, so the argument order must match the State constructor.
		''' Several flags test for no decision with OrElse, so SelectedDataRow is read only when a
		''' decision exists. The selected decision row must hold non-null ownership and repatriation
		''' values, because Field(Of Boolean) throws on DBNull. Grid data counts as absent when the
		''' cache is Nothing or its data is empty.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Not .ClientID.HasValue,
												 .ClientID.HasValue,
												 Not .ForeignAssetDecisionIDComboBox.SelectedValue.HasValue OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(.ForeignAssetDecisionIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.ForeignAssetDecision.Fields.ISOWNEDBYCONSIGNMENTCLIENT), True),
												 Not .AssetTypeIDFilterComboBox.SelectedValue.HasValue,
												 Not .ConsignmentClientID.HasValue,
												 Not .ForeignAssetActionTextIDFilterComboBox.SelectedValue.HasValue,
												 Not .ForeignAssetDecisionIDComboBox.SelectedValue.HasValue,
												 Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
												 .ServiceContractIDComboBox.SelectedValue.HasValue,
												 .Grid.IsDirty,
												 Not .ForeignAssetDecisionIDComboBox.SelectedValue.HasValue OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(.ForeignAssetDecisionIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.ForeignAssetDecision.Fields.ISREPATRIATION), True)
												)
			End With
		End Function

		''' <summary>
		''' Resets the listed controls, sets state permissions, then applies them. Several
		''' conditions assign the same value, so they combine as an OR. Example: with asset type and
		''' action-text filters set, a consignment client present and rows loaded, the decision
		''' combo is Disabled as soon as the grid turns dirty.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					' Stored in the field so that CurrentState reflects the permissions applied in
					' this pass.
					_currentState = GetState()
					.MainTab.ControlPermissions.ResetState()
					.ForeignAssetDecisionIDComboBox.ControlPermissions.ResetState()
					.ServiceContractIDComboBox.ControlPermissions.ResetState()
					.SuggestedOwnerClientIDComboBox.ControlPermissions.ResetState()
					.AssetTypeIDFilterComboBox.ControlPermissions.ResetState()
					.AssetModelIDFilterComboBox.ControlPermissions.ResetState()
					.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.ResetState()
					.ViewSalesOrderLine_ForeignAssetDecisionReviewButton.ControlPermissions.ResetState()
					.Main_ApplyAllButton.ControlPermissions.ResetState()
					If _currentState.HasNoAssetTypeIDFilter Then
						.ForeignAssetDecisionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If _currentState.HasNoConsignmentClientID Then
						.ForeignAssetDecisionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If _currentState.HasNoForeignAssetActionTextIDFilter Then
						.ForeignAssetDecisionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If _currentState.HasNoGridData Then
						.ForeignAssetDecisionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					' While grid edits are pending, the decision, contract and three of the filter
					' combos are frozen, so the rows being edited cannot change underneath. The
					' badge-label filter is not among the controls reset here.
					If _currentState.IsGridDirty Then
						.ForeignAssetDecisionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If _currentState.ForeignAssetHandlingDecisionID_IsNotOwnedByConsignmentClient Then
						.ServiceContractIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If _currentState.IsGridDirty Then
						.ServiceContractIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					' The suggested owner is editable only for a repatriation decision. The flag
					' is also true when no decision is selected.
					If _currentState.IsNotRepatriation Then
						.SuggestedOwnerClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If _currentState.IsGridDirty Then
						.AssetTypeIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If _currentState.IsGridDirty Then
						.AssetModelIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					If _currentState.IsGridDirty Then
						.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If
					' Add is a State flag computed by GetState from the ClientID fields. When it
					' is true, the review button is hidden.
					If _currentState.Add Then
						.ViewSalesOrderLine_ForeignAssetDecisionReviewButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					End If
					' Apply All needs both a decision and loaded rows; without either, it is
					' hidden.
					If _currentState.HasNoForeignAssetDecisionID Then
						.Main_ApplyAllButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					End If
					If _currentState.HasNoGridData Then
						.Main_ApplyAllButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					End If
					.ForeignAssetDecisionIDComboBox.ControlPermissions.ApplyPermissionType()
					.ServiceContractIDComboBox.ControlPermissions.ApplyPermissionType()
					.SuggestedOwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
					.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
					.AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
					.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.ApplyPermissionType()
					.ViewSalesOrderLine_ForeignAssetDecisionReviewButton.ControlPermissions.ApplyPermissionType()
					.Main_ApplyAllButton.ControlPermissions.ApplyPermissionType()
					.MainTab.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "RefreshState")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "RefreshState")
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Save runs only when its current permission is Enabled. The PreSave hook may veto by
		''' returning failure, or by throwing, which is logged. The grid is then saved through the
		''' DataBinder, the error summary is built, and PostSave runs. A full Refresh follows on
		''' success; on failure only the grid reloads and the error is shown.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim result As Boolean = True
			Dim isGridSaved As Boolean = True
			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
					Try
						_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
						If Not _cfg.CustomMethodResult.Success Then
							If _cfg.CustomMethodResult.HasMessage Then
								MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
							End If
							Exit Sub
						End If
					Catch ex As Exception
						MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "MainSaveButton_Click")
						Exit Sub
					End Try
					If result Then
						' Grid_Save returns whether every row was saved. When it returns False,
						' the screen keeps its header values and reloads only the grid below.
						If isGridSaved Then isGridSaved = _cfg.DataBinder.Grid_Save()
						If .Grid.IsPartialSuccess Then
						End If
						If .Grid.HasError Then
							' Example: if two rows fail, the message reads "2 record(s) could not
							' be saved..." and the red error icons lead to each row's text through
							' Grid_RowClick.
							.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
						Else
							.Grid.SaveErrorMessage = Nothing
						End If
					End If
					Try
						_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, result)
						If _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
					Catch ex As Exception
						' A PostSave exception is logged and ends the method before any refresh,
						' so the grid keeps its saved state without reloading.
						MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "MainSaveButton_Click")
						Exit Sub
					End Try
					' On full success, Refresh rebuilds the whole screen. The reload after a
					' partial save keeps failed rows visible together with their error flags.
					If result And isGridSaved Then
						_cfg.Refresh()
					Else
						If result Then
							_cfg.DataBinder.Refresh_Grid()
							If .Grid.HasError Then
								MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
							End If
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' With no ClientID, Cancel clears both dirty flags before recomputing the lock, so the
		''' main form leaves modal mode before the screen closes. Otherwise it would be left with
		''' IsModal set. With a ClientID, the grid counts are reset and Refresh discards unsaved
		''' edits instead.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not .ClientID.HasValue Then
					_cfg.DataBinder.IsDirty = False
					.Grid.IsDirty = False
					Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Save)
					WinForms.Base.MainForm.CloseScreen(_cfg)
				Else
					.Grid.ResetCounts()
					_cfg.Refresh()
				End If
			End With
		End Sub

		Friend Sub Grid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				' if something was selected but that new row is invalid then cancel the row.
				If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(False)) Then
					.Grid.DeleteCurrentRow()
				End If
			End With
		End Sub

		''' <summary>
		''' Applies the header decision to every line matched by the current filters through one
		''' data-layer call. PreSave can veto first. A failed call is logged only when it is not a
		''' validation failure, and the user message is always shown. The two follow-up hooks run
		''' whatever their outcome, and either can turn the result False. Exceptions from these
		''' hooks are not caught here.
		''' </summary>
		Friend Function ApplyAll() As Boolean
			With _cfg.Fields
				Dim procResult As ProcResult
				Dim customMethodResult As Common.Structures.ICustomMethodResult

				Dim result As Boolean = True
				customMethodResult = _cfg.CustomMethods.Main_PreSave(Nothing, Nothing)
				If Not customMethodResult.Success Then
					result = False
					If customMethodResult.HasMessage Then MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
					ApplyAll = False
					Exit Function
				End If

				' The lines are chosen by the filter values and header ClientID, not by the
				' IsSelected ticks in the grid. The header decision, contract and suggested owner
				' are what get applied.
				procResult = APSV.DataLayer.SalesOrderLine_ForeignAssetDecision.Execute(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientID, .ForeignAssetActionTextIDFilterComboBox.SelectedValue, .ForeignAssetDecisionIDComboBox.SelectedValue, Nothing, .ServiceContractIDComboBox.SelectedValue, .SuggestedOwnerClientIDComboBox.SelectedValue, .CompositeBadgeLabelClientIDFilterComboBox.SelectedValue)
				If Not procResult.Success Then
					result = False
					If procResult.IsNotValidation Then
						MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\BusinessLogic.vb", "ApplyAll")
					End If
					MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
					ApplyAll = False
					Exit Function
				End If

				' Runs even if the data call left nothing visible to change. A failure here does
				' not stop the view hook below from running.
				customMethodResult = _cfg.CustomMethods.HideScreenWindow(Nothing, Nothing)
				If Not customMethodResult.Success Then
					result = False
					If customMethodResult.HasMessage Then MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
				End If
				customMethodResult = _cfg.CustomMethods.ViewSalesOrderLine_ForeignAssetDecision(Nothing, Nothing)
				If Not customMethodResult.Success Then
					result = False
					If customMethodResult.HasMessage Then MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
				End If
				' True only when PreSave, the data call and both follow-up hooks all succeeded.
				ApplyAll = result
			End With
		End Function

	End Class

End Namespace
