' Drives the client asset list screen: handlers for the filter combo boxes, the filter, clear,
' collapse and expand buttons, keyboard shortcuts, and two buttons that open either an Excel
' import dialog or an import details screen for the chosen client. Every handler works through the
' shared Configuration, reading controls from its Fields and reloading through its DataBinder or
' Refresh. Handlers clear the shared Grid_DATA cache so that the next load fetches fresh rows.
' Each filter change ends in RefreshState, which builds a State snapshot from the selected
' client's flags and the grid cache and uses it to show or hide the two navigation buttons. On an
' error, most handlers mark the screen for abort, and their Finally block reports it as critical.
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures
Imports GALROREN.Common.ENUMS
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace ClientAsset_Summary.List

	''' <summary>
	''' Holds no data of its own apart from the last State snapshot; every control, cache and flag
	''' it touches belongs to the Configuration passed in.
	''' </summary>
	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration

#Region " Constructors "

		''' <summary>
		''' The configuration is kept for the object's lifetime, and every handler reads the
		''' screen's controls through _cfg.Fields.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#End Region

		''' <summary>
		''' Snapshot taken by the last RefreshState call; it stays Nothing until RefreshState first
		''' runs.
		''' </summary>
		Private _currentState As State
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

#Region " Overrides and Custom Methods "

		''' <summary>
		''' Runs the PreNav custom hook first, so the hook can veto the navigation. It then opens
		''' the import dialog for the client chosen in the filter. The details screen opens only if
		''' the dialog was not cancelled and handed back a ClientID.
		''' </summary>
		Public Sub EDITEXCELIMPORT_CLIENTASSETIMPORT_TORVINOBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim frmFields As Fields = _cfg.Fields
			Dim popFields As GALROREN.Main.Screens.ExcelImport_ClientAssetImport_TorviNo.Editor.Fields

			Try
				' A failed result cancels navigation and shows its user message if it has one. An
				' exception from the hook is logged and also cancels navigation.
				_cfg.CustomMethodResult = _cfg.CustomMethods.EDITEXCELIMPORT_CLIENTASSETIMPORT_TORVINOBUTTON_PreNav(sender, e)
				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					Exit Sub
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "EDITEXCELIMPORT_CLIENTASSETIMPORT_TORVINOBUTTON_Click")
				Exit Sub
			End Try

			' The filter's current client is passed in as the dialog's starting ClientID; the
			' dialog's own Fields are read back afterwards.
			Dim res = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ExcelImport_ClientAssetImport_TorviNo.Editor.Configuration), New GALROREN.Main.Screens.ExcelImport_ClientAssetImport_TorviNo.Editor.SpawnParameters() With {
		 .ClientID = frmFields.ClientIDFilterComboBox.SelectedValue
		})
			popFields = res.Fields
			If Not res.Result = System.Windows.Forms.DialogResult.Cancel Then
				' Any result other than Cancel counts as accepted, but without a ClientID from the
				' popup there is no client to open details for.
				If popFields.ClientID.HasValue Then
					My.Forms.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientAssetImport_TorviNo.Details.Configuration), New GALROREN.Main.Screens.ClientAssetImport_TorviNo.Details.SpawnParameters() With {
					.ClientID = popFields.ClientID
				}, False)
				End If
			End If
		End Sub

		''' <summary>
		''' Has the same PreNav veto as the import button, but goes straight to the details screen
		''' for the client selected in the filter, with no dialog in between.
		''' </summary>
		Public Sub EDITCLIENTASSETIMPORT_TORVINOBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim frmFields As Fields = _cfg.Fields

			Try
				_cfg.CustomMethodResult = _cfg.CustomMethods.EDITCLIENTASSETIMPORT_TORVINOBUTTON_PreNav(sender, e)
				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					Exit Sub
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "EDITCLIENTASSETIMPORT_TORVINOBUTTON_Click")
				Exit Sub
			End Try

			App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientAssetImport_TorviNo.Details.Configuration), New GALROREN.Main.Screens.ClientAssetImport_TorviNo.Details.SpawnParameters() With {
		 .ClientID = frmFields.ClientIDFilterComboBox.SelectedValue
		}, False)

		End Sub

		''' <summary>
		''' Maps screen shortcuts: F4 highlights whichever filter panel button applies, and Alt+F
		''' and Alt+L run the filter and clear actions. F11 and Alt+C return with no action here.
		''' With Alt held, the And compares KeyCode first and then combines the result with e.Alt.
		''' </summary>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

			Try
				Dim frmConfig As Configuration = _cfg
				If e.KeyCode = Keys.F11 Then
					Return

				ElseIf e.Alt And e.KeyCode = Keys.C Then
					Return

					' F4 shortcut to show your filter pane
				ElseIf e.KeyCode = Keys.F4 Then
					' A filter panel column width of 0 means the panel is collapsed, so the expand
					' button is highlighted; any other width highlights the collapse button.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If

				ElseIf e.Alt And e.KeyCode = Keys.F Then
					With frmConfig
						' The shortcut honours the button's permissions: it does nothing unless
						' the Filter button is currently writable. This keeps the shortcut from
						' running a filter that the screen has hidden.
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
					End With

				ElseIf e.Alt And e.KeyCode = Keys.L Then
					With frmConfig
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
					End With

				End If

			Catch ex As ScreenDataException
				' A ScreenDataException carries its own parameter text and user message into the
				' abort. Any other exception passes Nothing for these, and the Finally block turns
				' the abort flag into a critical screen error.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "KeyDown")
				Exit Sub

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "KeyDown")
				Exit Sub

			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		''' <summary>
		''' Initialises the grid on first use. It reloads only when the screen is not yet
		''' initialised, the grid is dirty, or Grid_DATA is no longer valid, and then makes the grid
		''' writable through its dependency permission.
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
			If Not _cfg.IsInitialised OrElse _
	 (_cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid) Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Write
			End If
		End Sub
		''' <summary>
		''' Clearing the cache before Refresh makes the reload fetch rows again. The clicked flag
		''' tells the screen that the current filters were applied on purpose.
		''' </summary>
		Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim frmFields As Fields = _cfg.Fields

			Grid_DATA.CacheItem = Nothing
			_cfg.IsFilterButtonClicked = True
			_cfg.Refresh()

		End Sub
		''' <summary>
		''' Resets the spawn parameters so that values the screen was opened with are not applied
		''' again. It then empties the four filters: three are set to Nothing, while the asset type
		''' is set to 0.
		''' </summary>
		Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim frmFields As Fields = _cfg.Fields

			Grid_DATA.CacheItem = Nothing

			'' Clear out your spawn parameters
			_cfg.SpawnParameters = New SpawnParameters()

			frmFields.ClientIDFilterComboBox.SelectedValue = Nothing
			frmFields.AssetTypeIDFilterComboBox.SelectedValue = 0
			frmFields.AssetModelIDFilterComboBox.SelectedValue = Nothing
			frmFields.ManufacturerIDFilterComboBox.SelectedValue = Nothing

			_cfg.IsFilterButtonClicked = False
			_cfg.Refresh()
		End Sub

		''' <summary>
		''' After collapsing, focus moves to the first control of the content panel. The panel found
		''' by id is cast to a TableLayoutPanel, so it must have at least one child control.
		''' </summary>
		Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub

		''' <summary>
		''' Each filter handler follows the same steps: set Filter button visibility from
		''' Filters_IsValid, drop the cached grid data, and, once the screen is initialised, hide
		''' the content panel so the old results are not shown. This handler also loads three
		''' Boolean flags for the selected client, which GetState reads.
		''' </summary>
		Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
					End If

					' Events are suppressed while each flag is written, so the assignment does not
					' fire change handlers. With no client selected, each flag is set to False
					' rather than looked up.
					WFSV.IsSuppressEvents = True
					If .ClientIDFilterComboBox.SelectedValue.HasValue Then
						.HasClientAssetImport_TorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.Client.Fields.HASCLIENTASSETIMPORT_TORVINO, True)
					Else
						.HasClientAssetImport_TorviNo = False
					End If
					WFSV.IsSuppressEvents = False

					WFSV.IsSuppressEvents = True
					If .ClientIDFilterComboBox.SelectedValue.HasValue Then
						.HasNoClientAssetImport_TorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.Client.Fields.HASNOCLIENTASSETIMPORT_TORVINO, True)
					Else
						.HasNoClientAssetImport_TorviNo = False
					End If
					WFSV.IsSuppressEvents = False

					WFSV.IsSuppressEvents = True
					If .ClientIDFilterComboBox.SelectedValue.HasValue Then
						.IsTorviNo = APSV.DataLayer.Client.Get(.ClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.Client.Fields.ISTORVINO, True)
					Else
						.IsTorviNo = False
					End If
					WFSV.IsSuppressEvents = False

					' Since the IsInitialised check guards this step, the initial load with spawn
					' values keeps its content. Only later user changes clear the clicked flag and
					' hide the grid until Filter is pressed again.
					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "ClientIDFilterComboBox_SelectedValueChanged")
				Exit Sub

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "ClientIDFilterComboBox_SelectedValueChanged")
				Exit Sub

			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Asset model depends on asset type: every change empties the model selection first. With
		''' a type selected, the model list is reloaded and made writable; with no type, the list is
		''' cleared and made read-only.
		''' </summary>
		Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
					End If

					.AssetModelIDFilterComboBox.SelectedValue = Nothing
					If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
						FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
						' A failed lookup is raised as a ScreenDataException, so the catch below
						' aborts and closes the screen instead of leaving the model list
						' half-filled.
						If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
						' Events are suppressed while the model list is filled, so populating it
						' does not fire the model combo box's own SelectedValueChanged handler.
						WFSV.IsSuppressEvents = True
						.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
						WFSV.IsSuppressEvents = False
						.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Write
					Else
						.AssetModelIDFilterComboBox.Clear()
						.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
				Exit Sub

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
				Exit Sub

			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Has no dependent controls, so it only refreshes Filter button visibility, invalidates
		''' the cached grid, and recomputes button state.
		''' </summary>
		Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
				Exit Sub

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
				Exit Sub

			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Handled the same way as the asset model filter; no other combo box depends on the
		''' manufacturer.
		''' </summary>
		Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")
				Exit Sub

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")
				Exit Sub

			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Flag order must match the State constructor: has import, invalid grid, has no import,
		''' not TorviNo. With no client selected every flag except the grid one is False, so only an
		''' unloaded grid hides the buttons.
		''' </summary>
		Protected Function GetState() As State
			Dim frmFields As Fields = _cfg.Fields
			Return New State(frmFields.ClientIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(frmFields.HasClientAssetImport_TorviNo, True),
							 Grid_DATA.CacheItem Is Nothing,
							 frmFields.ClientIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(frmFields.HasNoClientAssetImport_TorviNo, True),
							 frmFields.ClientIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(frmFields.IsTorviNo, False))
		End Function

		''' <summary>
		''' Rebuilds button visibility from a new State snapshot. The reset is required because each
		''' rule below can only set Invisible: without it, a button hidden once would stay hidden.
		''' Example: a TorviNo client with no import and a loaded grid gives the flags False, False,
		''' True, False, so the import button stays visible and the details button is hidden.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					.GridTab.ControlPermissions.ResetState()
					.EditExcelImport_ClientAssetImport_TorviNoButton.ControlPermissions.ResetState()
					.EditClientAssetImport_TorviNoButton.ControlPermissions.ResetState()

					' The import button shows only for a TorviNo client that has no import yet and
					' whose list is loaded.
					If _currentState.HasClientAssetImport_TorviNo Then .EditExcelImport_ClientAssetImport_TorviNoButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If _currentState.HasInvalidGrid Then .EditExcelImport_ClientAssetImport_TorviNoButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If _currentState.IsNotTorviNo Then .EditExcelImport_ClientAssetImport_TorviNoButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					' The details button shows only for a TorviNo client that has an import and
					' whose list is loaded.
					If _currentState.HasInvalidGrid Then .EditClientAssetImport_TorviNoButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If _currentState.HasNoClientAssetImport_TorviNo Then .EditClientAssetImport_TorviNoButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
					If _currentState.IsNotTorviNo Then .EditClientAssetImport_TorviNoButton.ControlPermissions.StatePermissionType = PermissionType.Invisible

					' Setting StatePermissionType has no effect on the controls until Apply runs.
					' The grid tab is reset and applied so that its other permission layers are
					' re-evaluated, even though no state rule targets it here.
					.EditExcelImport_ClientAssetImport_TorviNoButton.ControlPermissions.ApplyPermissionType()
					.EditClientAssetImport_TorviNoButton.ControlPermissions.ApplyPermissionType()
					.GridTab.ControlPermissions.ApplyPermissionType()
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "RefreshState")
				Exit Sub

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAsset_Summary\ClientAsset_Summary.List\BusinessLogic.vb", "RefreshState")
				Exit Sub

			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

	End Class

End Namespace
