' Runs a details screen that shows an import as two grids, valid rows and invalid rows, and lets
' the user commit, cancel, discard the invalid rows or export them to Excel. Every handler works
' through the shared Configuration in _cfg, which supplies Fields for the ClientID and controls,
' along with the DataBinder, the CustomMethods hooks and Refresh. Commit and cancel first run a
' custom pre-navigation hook and open the follow-on details screen only when that hook succeeds.
' RefreshState turns the import flags into a State, hides buttons and the invalid-rows tab based
' on it, and keeps that State for CurrentState. ApplyTabCount puts the cached row counts into the
' tab captions.
Option Explicit On

Imports RalnoRo
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.ClientSIMIMEI_InvalidImport
Imports GALROREN.Common.Structures

Namespace ClientSIMIMEI.Details

	Public Class BusinessLogic

		''' <summary>
		''' The shared screen configuration: it supplies Fields, the data binder, the custom method
		''' hooks and the abort-and-close flag that every handler relies on.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set only by RefreshState from GetState, so it reflects the import flags as they were at
		''' the last refresh, not the live field values.
		''' </summary>
		Private _currentState As State
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Tab change handler; it refreshes through the whole configuration rather than refreshing
		''' only the newly selected grid.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub

#Region "Control Events"

		Public Sub COMMITIMPORTBUTTON_Click(sender As Object, e As EventArgs)
			Dim fields As Fields = _cfg.Fields

			Try
				' The custom hook decides whether navigation goes ahead. A failed result returns
				' here and shows its message only when one is supplied. An exception is logged and
				' also blocks navigation.
				_cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)
				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage Then
						WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
					Return
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				Return
			End Try

			' Opens the ClientSIMIMEINo details screen for the same ClientID once the hook has
			' passed.
			WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientSIMIMEINo.Details.Configuration), New GALROREN.Main.Screens.ClientSIMIMEINo.Details.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
		End Sub

		Public Sub CANCELIMPORTBUTTON_Click(sender As Object, e As EventArgs)
			Dim fields As Fields = _cfg.Fields

			Try
				' Same gate as commit: cancel navigates only when its own pre-navigation hook
				' succeeds without throwing.
				_cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)
				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage Then
						WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
					Return
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				Return
			End Try

			WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientSIMIMEINo.Details.Configuration), New GALROREN.Main.Screens.ClientSIMIMEINo.Details.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
		End Sub

		Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)
			Dim fields As Fields = _cfg.Fields

			' Calls the delete through the configuration's BusinessLogic instance and ignores the
			' Boolean it returns. The delete method already shows its own messages and triggers
			' the refresh.
			_cfg.BusinessLogic.ClientSIMIMEIImport_DeleteInvalid()
		End Sub

		Public Sub ExportClientSIMIMEI_InvalidImportButton_Click(sender As Object, e As EventArgs)
			Dim fields As Fields = _cfg.Fields

			Try
				' Builds the invalid-rows Excel report for the current ClientID. OpenAsExcel
				' returning False is reported by showing the helper's ErrorMessage instead of
				' throwing.
				Dim helper As RalnoRo.Reporting.Helpers.ReportHelper = New RalnoRo.Reporting.Helpers.ReportHelper(New Reports.ClientSIMIMEI_InvalidImport.Excel.Report(fields.ClientID))
				If Not helper.OpenAsExcel Then
					WinForms.Helpers.MessageBoxHelper.ShowOK(helper.ErrorMessage)
				End If
			Catch cie As CacheItemException
				MainForm.LogCustomMethodException(cie)
				WinForms.Helpers.MessageBoxHelper.ShowOK(cie.UserErrorMessage)
				Return
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(ex.Message)
				Return
			End Try
		End Sub

		Public Sub KeyDown(e As KeyEventArgs)
			Dim fields As Fields = _cfg.Fields

			' Any exception while handling a key marks the screen for abort-and-close. The Finally
			' block then takes the critical-error path whenever that flag is set, including when
			' it was set before this call.
			Try
				Select Case True
					Case e.KeyCode = Keys.F11
					Case e.Alt And e.KeyCode = Keys.C
				End Select
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Initialises the grid on first use. It then rebinds only when the screen is not yet
		''' initialised, the grid is dirty or the grid's cached data is no longer valid, and it
		''' reapplies the Edit dependency permission after every rebind.
		''' </summary>
		Public Sub RefreshGrids_ClientSIMIMEI_ValidImportTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.ClientSIMIMEI_ValidImportGrid.IsInitialised Then
				_cfg.Fields.ClientSIMIMEI_ValidImportGrid.Initialise()
			End If
			If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientSIMIMEI_ValidImportGrid.IsDirty OrElse Not ClientSIMIMEI_ValidImportGrid_DATA.IsValid() Then
				_cfg.DataBinder.Refresh_ClientSIMIMEI_ValidImportGrid()
				_cfg.Fields.ClientSIMIMEI_ValidImportGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Edit
			End If
		End Sub

		''' <summary>
		''' Mirrors the valid-rows refresh, using the invalid-rows grid and its own data cache.
		''' </summary>
		Public Sub RefreshGrids_ClientSIMIMEI_InvalidImportTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.ClientSIMIMEI_InvalidImportGrid.IsInitialised Then
				_cfg.Fields.ClientSIMIMEI_InvalidImportGrid.Initialise()
			End If
			If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientSIMIMEI_InvalidImportGrid.IsDirty OrElse Not ClientSIMIMEI_InvalidImportGrid_DATA.IsValid() Then
				_cfg.DataBinder.Refresh_ClientSIMIMEI_InvalidImportGrid()
				_cfg.Fields.ClientSIMIMEI_InvalidImportGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Edit
			End If
		End Sub

		Public Sub ClientSIMIMEI_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)
			Dim fields As Fields = _cfg.Fields

			' Dispatches on the clicked button's name; only the edit button is handled. Its custom
			' method's message is shown whether or not the result reports success.
			Select Case buttonName
				Case fields.ClientSIMIMEI_InvalidImportGrid_Columns.EditClientSIMIMEIButton.ButtonName
					Try
						_cfg.CustomMethodResult = _cfg.CustomMethods.ClientSIMIMEI_InvalidImportGrid_EditClientSIMIMEIButton_Click(sender, row)
						If _cfg.CustomMethodResult.HasMessage Then
							WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
						End If
					Catch ex As Exception
						' Exceptions from the custom method are logged and not rethrown.
						MainForm.LogCustomMethodException(ex)
						Return
					End Try

			End Select
		End Sub

		Friend Sub ClientSIMIMEI_InvalidImportGrid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)
			Dim fields As Fields = _cfg.Fields

			' A double-click acts like the edit button when that button is editable, or when it is
			' read-only but neither a data action nor modal. For any other permission the
			' double-click does nothing.
			If (fields.ClientSIMIMEI_InvalidImportGrid_Columns.EditClientSIMIMEIButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Edit OrElse (fields.ClientSIMIMEI_InvalidImportGrid_Columns.EditClientSIMIMEIButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.ReadOnly AndAlso Not fields.ClientSIMIMEI_InvalidImportGrid_Columns.EditClientSIMIMEIButton.IsDataAction AndAlso Not fields.ClientSIMIMEI_InvalidImportGrid_Columns.EditClientSIMIMEIButton.ControlPermissions.IsModal)) Then
				ClientSIMIMEI_InvalidImportGrid_ButtonClick(sender, fields.ClientSIMIMEI_InvalidImportGrid_Columns.EditClientSIMIMEIButton.ButtonName, row)
				Return
			End If

		End Sub

#End Region

		Protected Function GetState() As State
			Dim fields As Fields = _cfg.Fields

			' The first three values are flags tested with ExactMatch against True or False. The
			' fourth uses the invalid flag when the valid flag is not an exact False, and is True
			' otherwise. For example, valid True with invalid True gives True, valid True with
			' invalid False gives False, and valid False gives True whatever the invalid flag is.
			Return New State(GeneralHelpers.ExactMatch(fields.HasNoClientSIMIMEIImport, True),
											 GeneralHelpers.ExactMatch(fields.HasClientSIMIMEIImport_InvalidImport, False),
											 GeneralHelpers.ExactMatch(fields.HasClientSIMIMEIImport_ValidImport, False),
											 If(Not GeneralHelpers.ExactMatch(fields.HasClientSIMIMEIImport_ValidImport, False), fields.HasClientSIMIMEIImport_InvalidImport, True))
		End Function

		Public Sub RefreshState()
			'* STATE PresentationType="CONTROL" ScreenControl="CommitImportButton" HasNoValidImportOrInvalidImport="1" PermissionType="Hidden" *
			'* STATE PresentationType="CONTROL" ScreenControl="CancelImportButton" HasNoClientSIMIMEIImport="1" PermissionType="Hidden" *
			'* STATE PresentationType="CONTROL" ScreenControl="DiscardInvalidRowsButton" HasNoClientSIMIMEIImport_InvalidImport="1" PermissionType="Hidden" *
			'* STATE PresentationType="CONTROL" ScreenControl="DiscardInvalidRowsButton" HasNoClientSIMIMEIImport_ValidImport="1" PermissionType="Hidden" *
			'* STATE PresentationType="CONTROL" ScreenControl="ExportClientSIMIMEI_InvalidImportButton" HasNoClientSIMIMEIImport_InvalidImport="1" PermissionType="Hidden" *
			'*!STACK *

			Dim fields As Fields = _cfg.Fields

			Try
				' The State is rebuilt first because every hiding rule below reads _currentState.
				_currentState = GetState()

				' Reset comes before the rules below, and ApplyPermissionType comes after all of
				' them. The rules only ever set Hidden, so without the reset nothing here would
				' clear a Hidden left over from an earlier state.
				fields.ClientSIMIMEI_ValidImportTab.ControlPermissions.ResetState()
				fields.ClientSIMIMEI_InvalidImportTab.ControlPermissions.ResetState()
				If fields.Tabs.SelectedTab = fields.ClientSIMIMEI_InvalidImportTab.Name Then
					fields.ClientSIMIMEI_InvalidImportTab.ControlPermissions.ResetState()
				End If

				fields.CommitImportButton.ControlPermissions.ResetState()
				fields.CancelImportButton.ControlPermissions.ResetState()
				fields.DiscardInvalidRowsButton.ControlPermissions.ResetState()
				fields.ExportClientSIMIMEI_InvalidImportButton.ControlPermissions.ResetState()

				' Hides the invalid-rows tab when there are no invalid rows, and moves the
				' selection to the default tab if that tab was showing.
				If _currentState.HasNoClientSIMIMEIImport_InvalidImport Then
					fields.ClientSIMIMEI_InvalidImportTab.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
					If fields.Tabs.SelectedTab = fields.ClientSIMIMEI_InvalidImportTab.Name Then
						fields.Tabs.SelectDefaultTab()
					End If
				End If

				If _currentState.HasNoValidImportOrInvalidImport Then
					fields.CommitImportButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
				End If
				If _currentState.HasNoClientSIMIMEIImport Then
					fields.CancelImportButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
				End If
				' Together with the next rule, this hides Discard when either the invalid set or
				' the valid set is empty, so Discard shows only when both kinds of rows exist.
				If _currentState.HasNoClientSIMIMEIImport_InvalidImport Then
					fields.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
				End If
				If _currentState.HasNoClientSIMIMEIImport_ValidImport Then
					fields.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
				End If
				If _currentState.HasNoClientSIMIMEIImport_InvalidImport Then
					fields.ExportClientSIMIMEI_InvalidImportButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Hidden
				End If

				fields.CommitImportButton.ControlPermissions.ApplyPermissionType()
				fields.CancelImportButton.ControlPermissions.ApplyPermissionType()
				fields.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
				fields.ExportClientSIMIMEI_InvalidImportButton.ControlPermissions.ApplyPermissionType()

				fields.ClientSIMIMEI_ValidImportTab.ControlPermissions.ApplyPermissionType()
				fields.ClientSIMIMEI_InvalidImportTab.ControlPermissions.ApplyPermissionType()
				If fields.Tabs.SelectedTab = fields.ClientSIMIMEI_InvalidImportTab.Name Then
					fields.ClientSIMIMEI_InvalidImportTab.ControlPermissions.ApplyPermissionType()
				End If

			Catch ex As ScreenDataException
				' As in KeyDown, a failure flags abort-and-close and the Finally block escalates
				' it to a screen critical error.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub


		Friend Sub ApplyTabCount()
			Dim fields As Fields = _cfg.Fields

			' With a ClientID, the captions show the cached valid and invalid counts; a cached
			' valid count of 12 gives "Valid Rows (12)". A Nothing count concatenates as an empty
			' string, giving "Valid Rows ()". Without a ClientID the plain captions are used.
			If fields.ClientID IsNot Nothing Then
				fields.Tabs.SetCaption("ClientSIMIMEI_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Client_ImportCount.Fields.CLIENTSIMIMEIIMPORT_VALIDCOUNT) & ")")
				fields.Tabs.SetCaption("ClientSIMIMEI_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Client_ImportCount.Fields.CLIENTSIMIMEIIMPORT_INVALIDCOUNT) & ")")
			Else
				fields.Tabs.SetCaption("ClientSIMIMEI_ValidImport", "Valid Rows")
				fields.Tabs.SetCaption("ClientSIMIMEI_InvalidImport", "Invalid Rows")
			End If
		End Sub

		Friend Function ClientSIMIMEIImport_DeleteInvalid() As Boolean
			Dim fields As Fields = _cfg.Fields
			' Returns False when the user declines the confirmation or the delete fails, and True
			' otherwise.
			Dim message = String.Format("Are you sure you want to discard all invalid row(s)?{0}" & _
																	"All discarded invalid rows will not be included in the final import. Alternatively you could cancel the import, correct the Excel file and try importing again.", vbNewLine & vbNewLine)

			' Answering No returns here, before any data call or refresh.
			If Not String.IsNullOrEmpty(message) AndAlso WinForms.Helpers.MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then
				Return False
			End If
			Dim res As GALROREN.Common.DAL.Framework.ProcResult

			Dim success As Boolean = True

			res = GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEIImport_DeleteInvalid.Execute(fields.ClientID)

			' Only non-validation failures are logged, but every failure shows the procedure's
			' user message.
			If Not res.Success Then
				success = False
				If res.IsNotValidation Then
					MainForm.LogScreenProcResultError(res)
				End If
				WinForms.Helpers.MessageBoxHelper.ShowOK(res.UserErrorMessage())
			End If

			' Refresh runs after a success and a failure alike, before the result is returned.
			_cfg.Refresh()
			Return success

		End Function
	End Class

End Namespace
