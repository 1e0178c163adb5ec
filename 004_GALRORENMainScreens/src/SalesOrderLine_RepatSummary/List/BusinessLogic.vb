' Handles the user actions of a list screen that summarises sales order line repat data per
' composite owner client: toolbar buttons, grid row buttons, a row double-click and key presses.
' Most button handlers first run a matching PreNav custom method from the shared configuration,
' which can veto the action, and then either open another screen or queue a job through
' DBSchedule_Immediate. Some actions open an editor dialog first, and its result decides whether a
' details screen follows. RefreshGrids_GridTab reloads the grid only when needed. RefreshState
' builds a State from the grid's cached data and makes the all-clients emailer button label-only
' when the grid has no data. Failures in KeyDown and RefreshState are recorded on the
' configuration and escalated to a critical screen error.
Imports GALROREN.Common
Imports GALROREN.Common.Base
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Main.Helpers
Imports Newtonsoft.Json
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Searching
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Main.Helpers.APSV

Namespace SalesOrderLine_RepatSummary.List

	Public Class BusinessLogic

		''' <summary>
		''' Screen configuration shared by every handler here; it supplies the fields, custom
		''' methods, data binder, the abort flag and the BusinessLogic instance that the click
		''' handlers call into.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set only by RefreshState and exposed through CurrentState, so it holds whatever the last
		''' refresh computed.
		''' </summary>
		Private _currentState As State

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		
		Public Sub ADDREPATASSETACTIONBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
			  ' The editor dialog opens with empty spawn parameters, so no client is preset,
			  ' unlike the grid's file import button.
			  Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(RepatAssetAction.Editor.Configuration), New RepatAssetAction.Editor.SpawnParameters())
			  Dim fields As RepatAssetAction.Editor.Fields = CType(result.Fields, RepatAssetAction.Editor.Fields)
			  If result.Result = Windows.Forms.DialogResult.Cancel Then Exit Sub
						 ' The details screen opens only when the dialog was not cancelled and it
						 ' produced a RepatAssetActionID.
						 If Not fields.RepatAssetActionID Is Nothing Then
							 Dim sp As New RepatAssetAction.Details.SpawnParameters
							 sp.RepatAssetActionID = fields.RepatAssetActionID
							 MainForm.OpenScreen(GetType(RepatAssetAction.Details.Configuration), sp, False)
						 End If
			End With
		End Sub

		
		Public Sub VIEWCONTACT_REPATASSETALLOWNERRECIPIENTBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
			  App.MainForm.OpenScreen(GetType(Contact_RepatAssetAllOwnerRecipient.List.Configuration), New Contact_RepatAssetAllOwnerRecipient.List.SpawnParameters(), False)
			End With
		End Sub

		
		Public Sub RepatAssetSuggestedOwnerEmailer_AllClientsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields

			    ' The PreNav custom method can veto the action; a failed result shows its message,
			    ' if it has one, and stops before any job is queued.
			    Try
								_cfg.CustomMethodResult = _cfg.CustomMethods.REPATASSETSUGGESTEDOWNEREMAILER_ALLCLIENTSBUTTON_PreNav(sender, e)
								If Not _cfg.CustomMethodResult.Success Then
									If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
									Exit Sub
								End If

				    Catch ex As System.Exception
								' An exception thrown inside the custom method is logged and the
								' action is abandoned rather than allowed to continue.
								MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "RepatAssetSuggestedOwnerEmailer_AllClientsButton_Click")
								Exit Sub
				    End Try

				' This handler shows no confirmation prompt, unlike the row-level emailer, so the
				' PreNav check is the only gate before the job is queued.
				_cfg.BusinessLogic.RepatAssetSuggestedOwnerEmailer_AllClients()
			End With
		End Sub

		
		Public Sub EmailAllOwnersButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields

			    Try
								' Same veto pattern as the all-clients emailer button: the action
								' runs only when the custom method reports Success.
								_cfg.CustomMethodResult = _cfg.CustomMethods.EMAILALLOWNERSBUTTON_PreNav(sender, e)
								If Not _cfg.CustomMethodResult.Success Then
									If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
									Exit Sub
								End If

				    Catch ex As System.Exception
								MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "EmailAllOwnersButton_Click")
								Exit Sub
				    End Try

				_cfg.BusinessLogic.EmailAllOwners()
			End With
		End Sub

		''' <summary>
		''' F11 and Alt+C are matched explicitly, and no other key leads to further work here.
		''' </summary>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			Try
			  With _cfg

			    If e.KeyCode = Windows.Forms.Keys.F11 Then
			      Exit Sub
			    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
			      Exit Sub
			    End If

			  End With

			Catch ex As ScreenDataException
			  _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "KeyDown")
			Catch ex As System.Exception
			  _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "KeyDown")
			Finally
			  If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields

                    ' The grid is initialised lazily on first refresh, before the dirty and
                    ' validity checks read its state.
                    If Not .Grid.IsInitialised Then .Grid.Initialise()

				' Reload happens when the screen is not yet initialised, when the grid is dirty or
				' when the cached grid data is no longer valid; otherwise the existing rows are
				' kept.
				If Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then

					_cfg.DataBinder.Refresh_Grid()

					' Grid dependency permissions are set to Enabled only after a reload.
					.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				End If
			End With
		End Sub

		Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As Controls.Grids.GridRow)
			With _cfg.Fields

			    ' Buttons are matched by name; a name with no matching case falls through and
			    ' nothing happens.
			    Select Case buttonName
			      Case "GRID_REPATASSETSUGGESTEDOWNEREMAILERBUTTON"

						  Try
									_cfg.CustomMethodResult = _cfg.CustomMethods.Grid_RepatAssetSuggestedOwnerEmailerButton_PreNav(sender, row)
									If Not _cfg.CustomMethodResult.Success Then
										If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
										Exit Sub
									End If

						  Catch ex As System.Exception
									MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "Grid_ButtonClick")
									Exit Sub
						  End Try

							_cfg.BusinessLogic.RepatAssetSuggestedOwnerEmailer(row)

			      Case "GRID_EDITREPATASSETFILEIMPORTBUTTON"

			        ' Every case from here on stops when the row has no CompositeOwnerClientID,
			        ' because that value is what they pass to the next screen.
			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        ' The row's CompositeOwnerClientID is passed as both ClientID and
			        ' OwnerClientID of the editor.
			        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(RepatAssetAction.Editor.Configuration), New RepatAssetAction.Editor.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID), .OwnerClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)})

			        ' The null-conditional guards against the dialog returning no Fields, so a
			        ' missing result means no details screen opens.
			        If result.Result <> Windows.Forms.DialogResult.Cancel And CType(result.Fields, RepatAssetAction.Editor.Fields)?.RepatAssetActionID IsNot Nothing Then
			          App.MainForm.OpenScreen(GetType(RepatAssetAction.Details.Configuration), New RepatAssetAction.Details.SpawnParameters With {.RepatAssetActionID = CType(result.Fields, RepatAssetAction.Editor.Fields).RepatAssetActionID}, False)
			        End If

			      Case "GRID_EDITREPATASSETACTIONIMPORTBUTTON"

			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        ' The guard tests CompositeOwnerClientID, while the screen is opened with the
			        ' row's RepatAssetActionID.
			        App.MainForm.OpenScreen(GetType(RepatAssetAction.Details.Configuration), New RepatAssetAction.Details.SpawnParameters With {.RepatAssetActionID = row.Value(Fields.Grid_Columns.RepatAssetActionID)}, False)

			      Case "GRID_EDITSALESORDERLINE_REPATASSETDECISIONINPROGRESSBUTTON"

			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        App.MainForm.OpenScreen(GetType(SalesOrderLine_RepatAssetDecisionInProgress.Details.Configuration), New SalesOrderLine_RepatAssetDecisionInProgress.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)}, False)

			      Case "GRID_VIEWSALESORDERLINE_REPATASSETDISPATCHDESTRUCTIONBUTTON"

			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        App.MainForm.OpenScreen(GetType(SalesOrderLine_RepatAssetDispatchDestruction.List.Configuration), New SalesOrderLine_RepatAssetDispatchDestruction.List.SpawnParameters With {.CompositeOwnerClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)}, False)

			      Case "GRID_VIEWSALESORDERLINE_REPATBREAKDOWNBUTTON"

			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        App.MainForm.OpenScreen(GetType(SalesOrderLine_RepatBreakdown.List.Configuration), New SalesOrderLine_RepatBreakdown.List.SpawnParameters With {.CompositeOwnerClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)}, False)

			      Case "GRID_EDITCLIENTBUTTON"

			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        App.MainForm.OpenScreen(GetType(Client.Details.Configuration), New Client.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)}, False)

			      Case "GRID_EDITEXCELIMPORT_UNDOREPATASSETACTIONBUTTON"

			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        ' The undo editor is seeded with the row's client, and the ClientID it hands
			        ' back decides which undo import details screen opens.
			        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ExcelImport_UndoRepatAssetAction.Editor.Configuration), New ExcelImport_UndoRepatAssetAction.Editor.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)})

			        If result.Result <> Windows.Forms.DialogResult.Cancel And CType(result.Fields, ExcelImport_UndoRepatAssetAction.Editor.Fields)?.ClientID IsNot Nothing Then
			          App.MainForm.OpenScreen(GetType(UndoRepatAssetActionImport.Details.Configuration), New UndoRepatAssetActionImport.Details.SpawnParameters With {.ClientID = CType(result.Fields, ExcelImport_UndoRepatAssetAction.Editor.Fields).ClientID}, False)
			        End If

			      Case "GRID_EDITUNDOREPATASSETACTIONIMPORTBUTTON"

			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        App.MainForm.OpenScreen(GetType(UndoRepatAssetActionImport.Details.Configuration), New UndoRepatAssetActionImport.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)}, False)

			      Case "GRID_VIEWSALESORDERLINE_UPDATEOWNERCLIENTBUTTON"

			        If row.Value(.Grid_Columns.CompositeOwnerClientID) Is Nothing Then Exit Sub

			        App.MainForm.OpenScreen(GetType(SalesOrderLine_UpdateOwnerClient.Details.Configuration), New SalesOrderLine_UpdateOwnerClient.Details.SpawnParameters With {.OwnerClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)}, False)

			    End Select
			End With
		End Sub

		''' <summary>
		''' A double-click runs the breakdown button's action, but only if the sixth dropdown menu
		''' item (index 5) permits it.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As Controls.Grids.GridRow)
			With _cfg.Fields

			  ' That item passes when it is Enabled, or when it is View-only and neither a data
			  ' action nor modal.
			  If .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.CurrentPermissionType = PermissionType.View AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).IsDataAction AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.IsModal) Then
			    Grid_ButtonClick(sender, "GRID_VIEWSALESORDERLINE_REPATBREAKDOWNBUTTON", row)
			  End If

			End With
		End Sub

		#Region "State Management..."

		Protected Function GetState() As State
			With _cfg.Fields
			  ' The flag is true when the grid has no cache item or the cached data is empty, so a
			  ' grid that has never loaded counts as having no data.
			  Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
			End With
		End Function

		Public Sub RefreshState()
			Try
			  With _cfg.Fields
			    _currentState = GetState()

					' Permissions are reset before being reapplied, so a label-only state from an
					' earlier refresh does not persist after data arrives.
					.GridTab.ControlPermissions.ResetState()
					.RepatAssetSuggestedOwnerEmailer_AllClientsButton.ControlPermissions.ResetState()

					If _currentState.HasNoGridData Then
						' With no grid rows, the all-clients emailer button is shown as a label
						' only and cannot be clicked.
						.RepatAssetSuggestedOwnerEmailer_AllClientsButton.ControlPermissions.StatePermissionType = PermissionType.LabelOnly
					End If

					' The state permission takes effect only once ApplyPermissionType runs, so it
					' must follow the assignment above.
					.RepatAssetSuggestedOwnerEmailer_AllClientsButton.ControlPermissions.ApplyPermissionType()
					.GridTab.ControlPermissions.ApplyPermissionType()

			  End With

			Catch ex As ScreenDataException
			  _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "RefreshState")
			Catch ex As System.Exception
			  _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "RefreshState")
			Finally
			  If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Friend ReadOnly Property CurrentState() As State
			Get
			  Return _currentState
			End Get
		End Property
		#End Region

		#Region "All Screen BLs Placed In Region for Easy Collapse"
		
		''' <summary>
		''' Asks for confirmation, then queues schedule 643 with no payload; returns True only when
		''' the job was queued.
		''' </summary>
		Friend Function EmailAllOwners() As Boolean
			With _cfg.Fields

				Dim confirmationText As String = "Are you sure you want to email Repat Assets to all Industry List recipients?"

				' The confirmation text is a fixed non-empty string, so the prompt is always
				' shown; only a No answer cancels, and nothing is queued then.
				If Not String.IsNullOrEmpty(confirmationText) AndAlso MessageBoxHelper.ShowYesNo(confirmationText, False) = Windows.Forms.DialogResult.No Then
					Return False
				End If

				Dim confirmation As Boolean = True
				Dim result As Framework.ProcResult
				result = APSV.DataLayer.DBSchedule_Immediate.Execute(643, Nothing)
				If Not result.Success Then

					confirmation = False

					' Only failures that are not validation failures are logged; validation
					' failures are just shown to the user.
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "EmailAllOwners")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				' The success notice appears only when Execute succeeded, since any failure has
				' cleared the flag.
				If confirmation Then MessageBoxHelper.ShowOK("The 'Repat Assets Industry List Emailer' process has been added to the execution queue.", False)

				Return confirmation
			End With
		End Function
		Friend Function RepatAssetSuggestedOwnerEmailer(row As GridRow) As Boolean
			With _cfg.Fields
				
				' The prompt names the row's CompositeOwnerClientName so the user can see which
				' client will be emailed.
				Dim confirmationText As String = $"Are you sure you want to send the Repat Assets Suggested Owner Email to '{row.Value(.Grid_Columns.CompositeOwnerClientName)}'?"

				If Not String.IsNullOrEmpty(confirmationText) AndAlso MessageBoxHelper.ShowYesNo(confirmationText, False) = Windows.Forms.DialogResult.No Then
					Return False
				End If

				Dim confirmation As Boolean = True
				Dim result As Framework.ProcResult
				' Schedule 642 gets a JSON payload naming one client; for a row whose
				' CompositeOwnerClientID is 17, the payload is {"CompositeOwnerClientID":17}.
				result = APSV.DataLayer.DBSchedule_Immediate.Execute(642, JsonConvert.SerializeObject(New With {.CompositeOwnerClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID)}))
				If Not result.Success Then

					confirmation = False

					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "RepatAssetSuggestedOwnerEmailer")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				If confirmation Then MessageBoxHelper.ShowOK("The 'Repat Assets Suggested Owner Emailer' process has been added to the execution queue.", False)

				Return confirmation
			End With
		End Function

		''' <summary>
		''' Queues the same schedule, 642, as the row emailer but with no payload, and it does not
		''' prompt; the caller's PreNav check is the only gate before it.
		''' </summary>
		Friend Function RepatAssetSuggestedOwnerEmailer_AllClients() As Boolean
			With _cfg.Fields

				Dim confirmation As Boolean = True
				Dim result As Framework.ProcResult
				result = APSV.DataLayer.DBSchedule_Immediate.Execute(642, Nothing)
				If Not result.Success Then

					confirmation = False

					' As in the other job methods, an error is logged only when it is not a
					' validation failure, and the user sees the message either way.
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatSummary\SalesOrderLine_RepatSummary.List\BusinessLogic.vb", "RepatAssetSuggestedOwnerEmailer_AllClients")
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				If confirmation Then MessageBoxHelper.ShowOK("The 'Repat Assets Suggested Owner Emailer' process has been added to the execution queue.", False)

				Return confirmation
			End With
		End Function
		#End Region

	End Class

End Namespace
