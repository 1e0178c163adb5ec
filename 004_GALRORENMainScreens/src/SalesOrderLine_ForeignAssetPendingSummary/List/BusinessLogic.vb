' Drives the pending foreign-asset summary list screen. It loads the grid and enables or disables
' the all-clients email button depending on whether grid data exists. It also routes grid button
' clicks either to other screens or to the emailer. Each emailer action first runs its
' pre-navigation check in CustomMethods, and only a successful result lets it go on to a business
' rule that queues process 638 through DBSchedule_Immediate. RefreshState reflects whatever
' Grid_DATA's cache item holds when it runs.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Extensions
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports Newtonsoft.Json

Namespace SalesOrderLine_ForeignAssetPendingSummary.List
	Partial Public Class BusinessLogic

		''' <summary>
		''' Shared screen configuration through which fields, custom methods, the data binder and
		''' the abort flags are reached.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Snapshot set only by RefreshState, so CurrentState returns Nothing until RefreshState
		''' has run once.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#Region "Pre-Defined Methods"

#Region "Screen"

		''' <summary>
		''' Runs the pre-navigation check first. A failed result shows its message if it has one and
		''' stops. An exception there is logged and also stops. So the email is queued only after a
		''' successful check, which includes the user's confirmation.
		''' </summary>
		Public Sub ForeignAssetConsignmentClientEmailer_AllClientsButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Try
					_cfg.CustomMethodResult = _cfg.CustomMethods.FOREIGNASSETCONSIGNMENTCLIENTEMAILER_ALLCLIENTSBUTTON_PreNav(sender, e)
					If Not _cfg.CustomMethodResult.Success Then
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						Exit Sub
					End If
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					Exit Sub

				End Try

				_cfg.BusinessLogic.ForeignAssetConsignmentClientEmailer_AllClients()
			End With

		End Sub

#End Region


#End Region

#Region "Post-Defined Methods"

		''' <summary>
		''' F11 and Alt+C both return without doing anything. Any exception marks the screen for
		''' abort, and the Finally block reports that through ScreenCriticalError.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F11 Then
						Exit Sub
					End If
					If e.Alt And e.KeyCode = Keys.C Then
						Exit Sub
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#Region "Screen"

		''' <summary>
		''' Initialises the grid once, then reloads data only when the screen is not yet
		''' initialised, the grid's sort, filter or data has changed, or the cached data is no
		''' longer valid. After a reload the grid's dependency permission is set to Full.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

			'*** Set up initial grid configuration.
			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If

			'*** Do not retrieve data on reload when focus returns to form unless sort config, filter config or data has been modified
			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
			End If
		End Sub

#Region "Grid Data"

#End Region

#Region "Grid Data Buttons"

#End Region

#Region "Grid Buttons"

		''' <summary>
		''' Dispatches on the button name. Every navigation case does nothing for a row whose
		''' ConsignmentClientID is Nothing, and an unknown name does nothing.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case "GRID_FOREIGNASSETCONSIGNMENTCLIENTEMAILERBUTTON"
						Try
							' Same check-then-act pattern as the all-clients button, but scoped to
							' this row's client.
							_cfg.CustomMethodResult = _cfg.CustomMethods.Grid_ForeignAssetConsignmentClientEmailerButton_PreNav(sender, row)
							If Not _cfg.CustomMethodResult.Success Then
								If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
								Exit Sub
							End If
						Catch ex As Exception
							MainForm.LogCustomMethodException(ex)
							Exit Sub

						End Try

						_cfg.BusinessLogic.ForeignAssetConsignmentClientEmailer(row)

					Case "GRID_EDITEXCELIMPORT_FOREIGNASSETACTIONBUTTON"
						If row.Value(Fields.Grid_Columns.ConsignmentClientID) IsNot Nothing Then
							' The import details screen opens only if the dialog was not cancelled
							' and its returned fields carry a ClientID. That returned ID is passed
							' on, not the row's.
							Dim resp = App.MainForm.OpenDialog(GetType(Screens.ExcelImport_ForeignAssetAction.Editor.Configuration), New Screens.ExcelImport_ForeignAssetAction.Editor.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID)})
							If resp.Result <> DialogResult.Cancel And CType(resp.Fields, Screens.ExcelImport_ForeignAssetAction.Editor.Fields)?.ClientID.HasValue Then
								App.MainForm.OpenScreen(GetType(Screens.ForeignAssetActionImport.Details.Configuration), New Screens.ForeignAssetActionImport.Details.SpawnParameters With {.ClientID = CType(resp.Fields, Screens.ExcelImport_ForeignAssetAction.Editor.Fields).ClientID})
							End If
						End If


					Case "GRID_EDITFOREIGNASSETACTIONIMPORTBUTTON"
						If row.Value(Fields.Grid_Columns.ConsignmentClientID) IsNot Nothing Then
							App.MainForm.OpenScreen(GetType(Screens.ForeignAssetActionImport.Details.Configuration), New Screens.ForeignAssetActionImport.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID)})
						End If

					Case "GRID_EDITSALESORDERLINE_FOREIGNASSETDECISIONINPROGRESSBUTTON"
						If row.Value(Fields.Grid_Columns.ConsignmentClientID) IsNot Nothing Then
							App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_ForeignAssetDecisionInProgress.Details.Configuration), New Screens.SalesOrderLine_ForeignAssetDecisionInProgress.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID)})
						End If

					Case "GRID_VIEWSALESORDERLINE_FOREIGNASSETPENDINGBREAKDOWNBUTTON"
						If row.Value(Fields.Grid_Columns.ConsignmentClientID) IsNot Nothing Then
							App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_ForeignAssetPendingBreakdown.List.Configuration), New Screens.SalesOrderLine_ForeignAssetPendingBreakdown.List.SpawnParameters With {.ConsignmentClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID)})
						End If

					Case "GRID_EDITCLIENTBUTTON"
						If row.Value(Fields.Grid_Columns.ConsignmentClientID) IsNot Nothing Then
							App.MainForm.OpenScreen(GetType(Screens.Client.Details.Configuration), New Screens.Client.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID)})
						End If


					Case Else

				End Select
			End With

		End Sub

		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			With _cfg.Fields

				' AndAlso binds tighter than OrElse, so this reads as Full permission, or View
				' permission on a menu item that is neither a data action nor modal. For example,
				' View on a modal item does not open the breakdown.
				If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.CurrentPermissionType = PermissionType.View AndAlso Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).IsDataAction = False AndAlso Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.IsModal = False Then
					'*** Execute the button click 
					Grid_ButtonClick(sender, "GRID_VIEWSALESORDERLINE_FOREIGNASSETPENDINGBREAKDOWNBUTTON", row)
				End If

			End With

		End Sub

#End Region

#End Region

#End Region

#Region "State"

		''' <summary>
		''' HasNoGridData is True when there is no cache item or its data is empty.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
			End With
		End Function
		''' <summary>
		''' Resets both controls' permissions before applying state, so a Disabled set on an earlier
		''' call is cleared once data returns. The all-clients button is disabled while the grid is
		''' empty.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					.GridTab.ControlPermissions.ResetState()

					.ForeignAssetConsignmentClientEmailer_AllClientsButton.ControlPermissions.ResetState()

					If _currentState.HasNoGridData Then
						.ForeignAssetConsignmentClientEmailer_AllClientsButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If

					.ForeignAssetConsignmentClientEmailer_AllClientsButton.ControlPermissions.ApplyPermissionType()

					.GridTab.ControlPermissions.ApplyPermissionType()

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "Business Rule Methods"


		''' <summary>
		''' Asks for confirmation, then queues the process for one client with a JSON payload such
		''' as {"ConsignmentClientID":42}. Returns False when the user answers No or the call fails.
		''' </summary>
		Friend Function ForeignAssetConsignmentClientEmailer(row As GridRow) As Boolean
			With _cfg.Fields

				'*** Asks the User to confirm sending the email.
				Dim message As String = $"Are you sure you want to send the Foreign Assets Consignment Email to '{row.Value(Fields.Grid_Columns.ConsignmentClientName)}'?"
				If Not String.IsNullOrEmpty(message) Then
					Dim answer = MessageBoxHelper.ShowYesNo(message, False)
					If answer = DialogResult.No Then
						Return False
					End If
				End If

				'*** Process to be set up in the DBSchedule table
				Const processId As Integer = 638

				Dim response As ProcResult

				Dim success As Boolean = True

				response = DataLayer.DBSchedule_Immediate.Execute(processId, JsonConvert.SerializeObject(New With {.ConsignmentClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID)}))
				' Non-validation failures are logged before the error text is shown; validation
				' failures are only shown.
				If Not response.Success Then
					success = False
					If response.IsNotValidation Then
						MainForm.LogScreenProcResultError(response)
					End If
					MessageBoxHelper.ShowOK(response.UserErrorMessage, False)
				End If


				If success Then
					MessageBoxHelper.ShowOK($"The 'Foreign Asset Consignment Client Emailer' process has been added to the execution queue.", False)
				End If


				Return success
			End With
		End Function

		''' <summary>
		''' Queues the same process with no parameter instead of a client ID. There is no
		''' confirmation here because the pre-navigation check has already asked.
		''' </summary>
		Friend Function ForeignAssetConsignmentClientEmailer_AllClients() As Boolean
			With _cfg.Fields

				'*** Process to be set up in the DBSchedule table
				Const processId As Integer = 638

				Dim response As ProcResult

				Dim success As Boolean = True

				response = DataLayer.DBSchedule_Immediate.Execute(processId, Nothing)
				If Not response.Success Then
					success = False
					If response.IsNotValidation Then MainForm.LogScreenProcResultError(response)
					MessageBoxHelper.ShowOK(response.UserErrorMessage, False)
				End If


				If success Then
					MessageBoxHelper.ShowOK($"The 'Foreign Asset Consignment Client Emailer' process has been added to the execution queue.", False)
				End If


				Return success
			End With
		End Function

#End Region

	End Class

End Namespace
