' Drives the destruction approval import screen, on which imported rows are split into valid and
' invalid grids before the import is committed, cancelled or trimmed. Every handler works through
' the shared Configuration held in _cfg, which supplies the fields, the data binder, the custom
' method hooks and the abort flag. RefreshState turns the screen's import flags into a State and
' then into button and tab permissions, always in the order reset, disable, then apply. Grid
' refreshes load each grid lazily and reload it only when it is stale, and discarding invalid rows
' ends with a full refresh of the configuration.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Methods
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Reports
Imports GALROREN.Common
Imports RalnoRo.Reporting

Namespace DestructionApprovalImport.Details


Public Class BusinessLogic

	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Replaced as a whole by each RefreshState call, so it reflects the import flags read at the
	''' last refresh.
	''' </summary>
	Private _currentState As State

	Friend ReadOnly Property CurrentState() As State
		Get
			Return _currentState
		End Get
	End Property

	Public Sub New(config As Configuration)
		_cfg = config	'Cache the configuration for this screen
	End Sub

	''' <summary>
	''' Any tab change reloads the whole configuration rather than only the newly shown grid.
	''' </summary>
	Friend Sub TabChanged(sender As Object, e As EventArgs)
		_cfg.Refresh()
	End Sub

	''' <summary>
	''' The custom hook's result is kept on _cfg.CustomMethodResult so other code can read it. An
	''' exception thrown by the hook is logged but not shown to the user.
	''' </summary>
	Public Sub CommitImportButton_Click(sender As Object, e As EventArgs)
		Dim F As Fields = _cfg.Fields

		' custom code
		Try
			_cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_Click(sender, e)
			If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
		Catch ex As Exception
			MainForm.LogCustomMethodException(ex)
		End Try

	End Sub

	Public Sub CancelImportButton_Click(sender As Object, e As EventArgs)
		Dim F As Fields = _cfg.Fields

		' custom code
		Try
			_cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_Click(sender, e)
			If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
		Catch ex As Exception
			MainForm.LogCustomMethodException(ex)
		End Try

	End Sub

	Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)
		Dim F As Fields = _cfg.Fields
		' The Boolean from DestructionApprovalImport_DeleteInvalid is ignored here, because that
		' method already shows its own messages and refreshes the screen.
		_cfg.BusinessLogic.DestructionApprovalImport_DeleteInvalid()
	End Sub

	Public Sub ExportDestructionApproved_InvalidImportButton_Click(sender As Object, e As EventArgs)
		Dim F As Fields = _cfg.Fields

		' reporting code
		'Report code
		Try
			Dim oHelper As New ReportHelper(New Common.Reports.DestructionApproval_InvalidImport.Excel.Report())
			If Not oHelper.OpenAsExcel(Nothing, Nothing) Then
				MessageBoxHelper.ShowOK(oHelper.ErrorMessage, False)
			End If
		Catch ex As Common.Structures.CacheItemException
			MainForm.LogCustomMethodException(ex)
			MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
		Catch ex As Exception
			MainForm.LogCustomMethodException(ex)
			MessageBoxHelper.ShowOK(ex.Message)
		End Try

	End Sub

	Public Sub KeyDown(e As KeyEventArgs)
		' Both key checks only return early. Any exception still reaches the Finally block, which
		' raises a critical screen error once the abort flag is set.
		Try
			' Intercept screen level keys (that are not captured as control keydowns)
			If e.KeyCode = Keys.F11 Then Exit Sub
			If e.Alt And e.KeyCode = Keys.C Then Exit Sub

		Catch ex As Structures.ScreenDataException
			' NOTE: an error in the processing of the keydown event is flagged, then allow 
			' the event to add itself as a ScreenError, which will raise the error immediately
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	Public Sub RefreshGrids_DestructionApproval_ValidImportTab(sender As Object, e As EventArgs)
		' If context is not selected, Or _cfg is dirty, Or data is not valid then refresh
		If Not _cfg.Fields.DestructionApproval_ValidImportGrid.IsInitialised Then _cfg.Fields.DestructionApproval_ValidImportGrid.Initialise()
		' The grid reloads when the configuration is not yet initialised, when the grid is dirty,
		' or when its cached data is invalid. Otherwise the existing rows are kept.
		If Not _cfg.IsInitialised OrElse _cfg.Fields.DestructionApproval_ValidImportGrid.IsDirty OrElse Not DestructionApproval_ValidImportGrid_DATA.IsValid() Then

			_cfg.DataBinder.Refresh_DestructionApproval_ValidImportGrid()
			' (E) Set _cfg tab default permissions
			_cfg.Fields.DestructionApproval_ValidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			' (E) Set _cfg tab default permissions
		End If
	End Sub

	Public Sub RefreshGrids_DestructionApproval_InvalidImportTab(sender As Object, e As EventArgs)
		' If context is not selected, Or _cfg is dirty, Or data is not valid then refresh
		If Not _cfg.Fields.DestructionApproval_InvalidImportGrid.IsInitialised Then _cfg.Fields.DestructionApproval_InvalidImportGrid.Initialise()
		' Uses the same reload rule as the valid grid, but applied to the invalid grid and its own
		' data.
		If Not _cfg.IsInitialised OrElse _cfg.Fields.DestructionApproval_InvalidImportGrid.IsDirty OrElse Not DestructionApproval_InvalidImportGrid_DATA.IsValid() Then

			_cfg.DataBinder.Refresh_DestructionApproval_InvalidImportGrid()
			' (E) Set _cfg tab default permissions
			_cfg.Fields.DestructionApproval_InvalidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			' (E) Set _cfg tab default permissions
		End If
	End Sub

	Public Sub DestructionApproval_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
		Dim F As Fields = _cfg.Fields
		' Only the edit button is handled. An unknown button name falls through and does nothing.
		Select Case buttonName
			Case "DESTRUCTIONAPPROVAL_INVALIDIMPORTGRID_EDITDESTRUCTIONAPPROVALBUTTON"

				' custom code
				Try
					_cfg.CustomMethodResult = _cfg.CustomMethods.DestructionApproval_InvalidImportGrid_EditDestructionApprovalButton_Click(sender, row)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					Exit Sub
				End Try


		End Select
	End Sub

	Friend Sub DestructionApproval_InvalidImportGrid_RowDoubleClick(sender As Object, row As GridRow)
		Dim F As Fields = _cfg.Fields
		' A double click acts as the edit button when that button is enabled, or when it is hidden
		' yet is neither a data action nor modal. For example, a hidden, non-modal, non-data
		' button still opens the edit, but a disabled one does not.
		If Fields.DestructionApproval_InvalidImportGrid_Columns.EditDestructionApprovalButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
		 OrElse (Fields.DestructionApproval_InvalidImportGrid_Columns.EditDestructionApprovalButton.ControlPermissions.CurrentPermissionType = PermissionType.Hidden _
		  AndAlso Not Fields.DestructionApproval_InvalidImportGrid_Columns.EditDestructionApprovalButton.IsDataAction _
		  AndAlso Not Fields.DestructionApproval_InvalidImportGrid_Columns.EditDestructionApprovalButton.ControlPermissions.IsModal) Then
			DestructionApproval_InvalidImportGrid_ButtonClick(sender, "DESTRUCTIONAPPROVAL_INVALIDIMPORTGRID_EDITDESTRUCTIONAPPROVALBUTTON", row)
		End If
	End Sub

	Protected Function GetState() As State

		Dim F As Fields = _cfg.Fields
		' Each flag is compared with an exact expected value through ExactMatch. The fourth
		' argument combines the valid and invalid import flags with OrElse.
		Return New State(
		 GeneralHelpers.ExactMatch(F.HasNoDestructionApprovalImport, True),
		 GeneralHelpers.ExactMatch(F.HasDestructionApprovalImport_InvalidImport, False),
		 GeneralHelpers.ExactMatch(F.HasDestructionApprovalImport_ValidImport, False),
		 GeneralHelpers.ExactMatch(F.HasDestructionApprovalImport_ValidImport, False) _
		 OrElse GeneralHelpers.ExactMatch(F.HasDestructionApprovalImport_InvalidImport, True))

	End Function

	''' <summary>
	''' Runs in three fixed phases: (A) reset every control to its default, evaluate the state
	''' conditions, then (Z) apply the result. Applying before the reset would carry over Disabled
	''' settings from an earlier state.
	''' </summary>
	Public Sub RefreshState()

		Dim F As Fields
		Try
			F = _cfg.Fields

			' Get State
			_currentState = GetState()

			' (A) Clear existing state to default of Enabled
			F.DestructionApproval_ValidImportTab.ControlPermissions.ResetState()
			F.DestructionApproval_InvalidImportTab.ControlPermissions.ResetState()
			If F.Tabs.SelectedTab = F.DestructionApproval_InvalidImportTab.Name Then F.DestructionApproval_InvalidImportTab.ControlPermissions.ResetState()
			F.CommitImportButton.ControlPermissions.ResetState()
			F.CancelImportButton.ControlPermissions.ResetState()
			F.DiscardInvalidRowsButton.ControlPermissions.ResetState()
			F.ExportDestructionApproved_InvalidImportButton.ControlPermissions.ResetState()
			' (A) Clear existing state to default of Enabled

			' Evaluate state condition (strongest to weakest)
			If _currentState.HasNoDestructionApprovalImport_InvalidImport Then
				F.DestructionApproval_InvalidImportTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
				' Leaving a disabled tab selected would strand the user on it, so the default tab
				' is selected instead.
				If F.Tabs.SelectedTab = F.DestructionApproval_InvalidImportTab.Name Then F.Tabs.SelectDefaultTab(False) ' select default tab
			End If
			If _currentState.HasNoValidImportOrInvalidImport Then
				F.CommitImportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			End If
			If _currentState.HasNoDestructionApprovalImport Then
				F.CancelImportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			End If
			If _currentState.HasNoDestructionApprovalImport_InvalidImport Then
				F.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			End If
			' The Discard Invalid Rows button is disabled when either the invalid import flag or
			' the valid import flag of the state is set.
			If _currentState.HasNoDestructionApprovalImport_ValidImport Then
				F.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			End If
			If _currentState.HasNoDestructionApprovalImport_InvalidImport Then
				F.ExportDestructionApproved_InvalidImportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			End If

			' (Z) Resolve permission type, to be processed by RefreshPermissions() as and when required
			F.CommitImportButton.ControlPermissions.ApplyPermissionType()
			F.CancelImportButton.ControlPermissions.ApplyPermissionType()
			F.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
			F.ExportDestructionApproved_InvalidImportButton.ControlPermissions.ApplyPermissionType()
			' (Z) Resolve permission type, to be processed by RefreshPermissions() as and when required

			' Process grid tab's permissions
			F.DestructionApproval_ValidImportTab.ControlPermissions.ApplyPermissionType()
			F.DestructionApproval_InvalidImportTab.ControlPermissions.ApplyPermissionType()
			If F.Tabs.SelectedTab = F.DestructionApproval_InvalidImportTab.Name Then F.DestructionApproval_InvalidImportTab.ControlPermissions.ApplyPermissionType()
			' Process grid tab's permissions

		Catch sdex As ScreenDataException
			_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' With a client present, the captions show cached counts, for example "Valid Rows (12)". A
	''' count of Nothing concatenates as an empty string and gives "Valid Rows ()". With no client,
	''' the plain captions are shown.
	''' </summary>
	Friend Sub ApplyTabCount()
		Dim F As Fields = _cfg.Fields

		Dim iClientID As Integer? = F.ClientID
		If iClientID IsNot Nothing Then
			F.Tabs.SetCaption("DestructionApproval_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Client_ImportCount.Fields.DESTRUCTIONAPPROVALIMPORT_VALIDCOUNT, True) & ")")
			F.Tabs.SetCaption("DestructionApproval_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Client_ImportCount.Fields.DESTRUCTIONAPPROVALIMPORT_INVALIDCOUNT, True) & ")")
		Else
			F.Tabs.SetCaption("DestructionApproval_ValidImport", "Valid Rows")
			F.Tabs.SetCaption("DestructionApproval_InvalidImport", "Invalid Rows")
		End If
	End Sub

	Friend Function DestructionApprovalImport_DeleteInvalid() As Boolean

		Dim F As Fields = _cfg.Fields

		' 1. Confirm that the user wants to delete all invalid destruction approval import
		Dim sMessage As String = $"Are you sure you want to discard all invalid row(s)?{vbNewLine & vbNewLine}The discarded rows will not be Approved for Destruction. " &
		 "Alternatively you could cancel the import, correct the Excel file and try importing again."

		If sMessage <> "" Then
			' Answering No returns False before the proc runs, so no data changes and no refresh
			' happens.
			If MessageBoxHelper.ShowYesNo(sMessage, False) = Windows.Forms.DialogResult.No Then
				Return False
			End If
		End If

		' 2. Execute the proc
		Dim sResult As Boolean = True
		' Deletes the invalid rows for the current client only.
		Dim Result As ProcResult = APSV.DataLayer.DestructionApprovalImport_DeleteInvalid.Execute(F.ClientID)

		If Not Result.Success Then
			sResult = False
			' Only non-validation failures are logged. Every failure, validation or not, shows the
			' user message.
			If Result.IsNotValidation Then
				MainForm.LogScreenProcResultError(Result)
			End If
			MessageBoxHelper.ShowOK(Result.UserErrorMessage(Nothing, Nothing), False)
		End If

		' 3. Refresh Screen Data
		_cfg.Refresh()

		' Returns True only when the proc succeeded.
		Return sResult

	End Function

End Class

End Namespace
