' Runs the import-review screen's event handlers for an undo repat asset action import, with every
' action reading the screen's shared configuration. Commit and cancel first run a custom
' pre-navigation hook and open the repat summary list only if that hook succeeds. Discarding
' invalid rows asks for confirmation, runs a data-layer delete for the owning client and then
' refreshes the screen. RefreshState rebuilds a State snapshot from the screen's flags and turns
' it into hidden tabs and buttons; refresh, state and tab-caption logic all read the same
' configuration fields.
Imports RalnoRo.WinForms.Base.Components
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Reports.UndoRepatAssetActionImport.Excel
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Components.Cache
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Main.Screens.SalesOrderLine_RepatSummary.List
Imports GALROREN.Common.Structures

Namespace UndoRepatAssetActionImport.Details

	Public Class BusinessLogic

#Region " Constructor "

		' we need the configuration instance to be passed in on construction
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Every handler reads and writes screen data through the configuration given here, so it
		''' must be set before any event is wired to this instance.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#End Region

		' STATE REFLECTION SUPPORT
		Private _currentState As State
		''' <summary>
		''' Stays Nothing until RefreshState has run once; each later RefreshState call replaces it
		''' with a fresh snapshot.
		''' </summary>
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub

		''' <summary>
		''' The pre-navigation hook decides whether the flow continues. A failed result stops the
		''' flow, and its message is shown only when it has one. A thrown exception is logged and
		''' also stops the flow.
		''' </summary>
		Public Sub COMMITIMPORTBUTTON_Click(sender As Object, e As EventArgs)

			Dim screenFields = _cfg.Fields

			Try
				_cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)

				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
					Exit Sub
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				Exit Sub
			End Try

			' Commit and cancel open the same list screen with new spawn parameters; only the hook
			' they call differs.
			App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_RepatSummary.List.Configuration), New Screens.SalesOrderLine_RepatSummary.List.SpawnParameters(), False)

		End Sub

		Public Sub CANCELIMPORTBUTTON_Click(sender As Object, e As EventArgs)

			Dim screenFields = _cfg.Fields

			Try
				_cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)

				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
					Exit Sub
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				Exit Sub
			End Try

			App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_RepatSummary.List.Configuration), New Screens.SalesOrderLine_RepatSummary.List.SpawnParameters(), False)

		End Sub

		Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)
			Dim screenFields = _cfg.Fields

			' The call goes through the configuration's BusinessLogic instance, and its Boolean
			' result is not used here.
			_cfg.BusinessLogic.UndoRepatAssetActionImport_DeleteInvalid()

		End Sub

		Public Sub ExportUndoRepatAssetActionImportButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Try
					' The report title joins the client name with the system date, formatted as a
					' two-digit day, the full month name and a four-digit year.
					Dim helper As ReportHelper = New ReportHelper(New Report(String.Format("Invalid Undo Repat Asset Actions Report - {0} - {1:dd MMMM yyyy}", .ClientName, APSV.SysDate), .OwnerClientID))
					If Not helper.OpenAsExcel() Then
						MessageBoxHelper.ShowOK(helper.ErrorMessage)
					End If
				Catch ex As GALROREN.Common.Structures.CacheItemException
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.UserErrorMessage)
					Exit Sub
				Catch ex1 As Exception
					MainForm.LogCustomMethodException(ex1)
					MessageBoxHelper.ShowOK(ex1.Message)
					Exit Sub
				End Try
			End With
		End Sub

		Public Sub KeyDown(e As KeyEventArgs)

			Try
				Dim screenFields = _cfg.Fields

				' F11 and Alt+C are swallowed here, and no other key is handled.
				If e.KeyCode = Keys.F11 Then
					Exit Sub
				End If

				If e.Alt And e.KeyCode = Keys.C Then
					Exit Sub
				End If

			Catch ex As GALROREN.Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' The check runs in Finally, so a critical-error report follows whenever the abort
				' flag is set, whatever set it.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		Public Sub RefreshGrids_UndoRepatAssetAction_ValidImportTab(sender As Object, e As EventArgs)
			With _cfg.Fields
				' The grid is initialised only once, on its first visit to the tab.
				If Not .UndoRepatAssetAction_ValidImportGrid.IsInitialised Then
					.UndoRepatAssetAction_ValidImportGrid.Initialise()
				End If

				' Data is reloaded only when the screen is not yet initialised, the grid has
				' unsaved changes, or the cached grid data is no longer valid; otherwise the bound
				' rows are kept.
				If Not _cfg.IsInitialised OrElse .UndoRepatAssetAction_ValidImportGrid.IsDirty OrElse _
						 Not UndoRepatAssetAction_ValidImportGrid_DATA.IsValid Then
					_cfg.DataBinder.Refresh_UndoRepatAssetAction_ValidImportGrid()
					.UndoRepatAssetAction_ValidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Normal
				End If
			End With
		End Sub

		Public Sub RefreshGrids_UndoRepatAssetAction_InvalidImportTab(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not .UndoRepatAssetAction_InvalidImportGrid.IsInitialised Then
					.UndoRepatAssetAction_InvalidImportGrid.Initialise()
				End If

				If Not _cfg.IsInitialised OrElse .UndoRepatAssetAction_InvalidImportGrid.IsDirty OrElse _
						 Not UndoRepatAssetAction_InvalidImportGrid_DATA.IsValid Then
					_cfg.DataBinder.Refresh_UndoRepatAssetAction_InvalidImportGrid()
					.UndoRepatAssetAction_InvalidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Normal
				End If
			End With
		End Sub

		Public Sub UndoRepatAssetAction_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

			Dim screenFields = _cfg.Fields
			' Only the edit button is handled, and other button names fall through with no effect.
			Select Case buttonName

				Case "UNDOREPATASSETACTION_INVALIDIMPORTGRID_EDITUNDOREPATASSETACTIONBUTTON"
					Try
						_cfg.CustomMethodResult = _cfg.CustomMethods.UndoRepatAssetAction_InvalidImportGrid_EditUndoRepatAssetActionButton_Click(sender, row)
						' Unlike the commit and cancel hooks, Success is not checked here, so any
						' message is shown whether the hook succeeded or not.
						If _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
						End If
					Catch ex As Exception
						MainForm.LogCustomMethodException(ex)
						Exit Sub
					End Try

			End Select

		End Sub

		Friend Sub UndoRepatAssetAction_InvalidImportGrid_RowDoubleClick(sender As Object, row As GridRow)

			Dim screenFields = _cfg.Fields
			' A double-click acts as an edit click when the button has Normal permission. It also
			' does so when the button is ReadOnly but is neither a data action nor modal.
			If Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.EditUndoRepatAssetActionButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal OrElse _
			(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.EditUndoRepatAssetActionButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso _
			Not Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.EditUndoRepatAssetActionButton.IsDataAction AndAlso _
			Not Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.EditUndoRepatAssetActionButton.ControlPermissions.IsModal) Then

				UndoRepatAssetAction_InvalidImportGrid_ButtonClick(sender, "UNDOREPATASSETACTION_INVALIDIMPORTGRID_EDITUNDOREPATASSETACTIONBUTTON", row)
			End If
		End Sub

		Protected Function GetState() As State

			Dim screenFields = _cfg.Fields

			' Each argument's position matches the State member that RefreshState reads. The
			' second and third arguments become "has no invalid rows" and "has no valid rows"
			' because they test their flag against False.
			Dim HasNoUndoRepatAssetActionImport = GeneralHelpers.ExactMatch(screenFields.HasNoUndoRepatAssetActionImport, True)
			Dim HasUndoRepatAssetActionImport_InvalidImport = GeneralHelpers.ExactMatch(screenFields.HasUndoRepatAssetActionImport_InvalidImport, False)
			Dim HasUndoRepatAssetActionImport_ValidImport = GeneralHelpers.ExactMatch(screenFields.HasUndoRepatAssetActionImport_ValidImport, False)
			' When the valid flag is exactly False, the result is True. Otherwise the
			' invalid-import flag's value is used as is.
			Dim HasNoValidImportOrInvalidImport As Boolean? = If(Not GeneralHelpers.ExactMatch(screenFields.HasUndoRepatAssetActionImport_ValidImport, False), screenFields.HasUndoRepatAssetActionImport_InvalidImport, True)

			Return New State(
				HasNoUndoRepatAssetActionImport,
				HasUndoRepatAssetActionImport_InvalidImport,
				HasUndoRepatAssetActionImport_ValidImport,
				HasNoValidImportOrInvalidImport.Value
			)
		End Function

		Public Sub RefreshState()
			Try
				Dim screenFields = _cfg.Fields
				' Set the GetState
				_currentState = GetState()

				' Every permission is reset before the state rules run, so a Hidden set on an
				' earlier refresh does not carry over once the state changes.
				screenFields.UndoRepatAssetAction_ValidImportTab.ControlPermissions.ResetState()
				screenFields.UndoRepatAssetAction_InvalidImportTab.ControlPermissions.ResetState()
				If screenFields.Tabs.SelectedTab = screenFields.UndoRepatAssetAction_InvalidImportTab.Name Then
					screenFields.UndoRepatAssetAction_InvalidImportTab.ControlPermissions.ResetState()
				End If
				screenFields.CommitImportButton.ControlPermissions.ResetState()
				screenFields.CancelImportButton.ControlPermissions.ResetState()
				screenFields.DiscardInvalidRowsButton.ControlPermissions.ResetState()
				screenFields.ExportUndoRepatAssetActionImportButton.ControlPermissions.ResetState()

				' Initial state permissions.

				If _currentState.HasNoUndoRepatAssetActionImport_InvalidImport Then
					screenFields.UndoRepatAssetAction_InvalidImportTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
					' A selected tab that is about to be hidden is swapped for the default tab, so
					' the user is never left on a hidden tab.
					If screenFields.Tabs.SelectedTab = screenFields.UndoRepatAssetAction_InvalidImportTab.Name Then
						screenFields.Tabs.SelectDefaultTab()
					End If
				End If
				If _currentState.HasNoValidImportOrInvalidImport Then
					screenFields.CommitImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If
				If _currentState.HasNoUndoRepatAssetActionImport Then
					screenFields.CancelImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If
				' Discard is hidden when either invalid rows or valid rows are missing, so it
				' shows only when both kinds exist.
				If _currentState.HasNoUndoRepatAssetActionImport_InvalidImport Then
					screenFields.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If
				If _currentState.HasNoUndoRepatAssetActionImport_ValidImport Then
					screenFields.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If
				If _currentState.HasNoUndoRepatAssetActionImport_InvalidImport Then
					screenFields.ExportUndoRepatAssetActionImportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If

				' apply calculated PermissionTypes.
				screenFields.CommitImportButton.ControlPermissions.ApplyPermissionType()
				screenFields.CancelImportButton.ControlPermissions.ApplyPermissionType()
				screenFields.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
				screenFields.ExportUndoRepatAssetActionImportButton.ControlPermissions.ApplyPermissionType()
				screenFields.UndoRepatAssetAction_ValidImportTab.ControlPermissions.ApplyPermissionType()
				screenFields.UndoRepatAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()
				If screenFields.Tabs.SelectedTab = screenFields.UndoRepatAssetAction_InvalidImportTab.Name Then
					screenFields.UndoRepatAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()
				End If

			Catch ex As GALROREN.Common.Structures.ScreenDataException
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
			With _cfg.Fields
				If .ClientID.HasValue Then
					' The counts come from the cached client import-count item; with 12 valid rows
					' the caption reads "Valid Rows (12)". A Nothing count concatenates as an
					' empty string, giving "Valid Rows ()".
					.Tabs.SetCaption("UndoRepatAssetAction_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.UNDOREPATASSETACTIONIMPORT_VALIDCOUNT, True) & ")")
					.Tabs.SetCaption("UndoRepatAssetAction_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.UNDOREPATASSETACTIONIMPORT_INVALIDCOUNT, True) & ")")
				Else
					' Without a client there is nothing to count, so plain captions are used.
					.Tabs.SetCaption("UndoRepatAssetAction_ValidImport", "Valid Rows")
					.Tabs.SetCaption("UndoRepatAssetAction_InvalidImport", "Invalid Rows")
				End If
			End With
		End Sub

		Friend Function UndoRepatAssetActionImport_DeleteInvalid() As Boolean
			With _cfg.Fields

				Const DISCARD_INVALID_ROWS = "Are you sure you want to discard all invalid row(s)?"
				Const ALTERNATIVE_ACTION = "All discarded invalid rows will not be included in the final import. Alternatively you could cancel the import, correct the Excel file and try importing again."
				Dim message As String = DISCARD_INVALID_ROWS + vbCrLf + vbCrLf + ALTERNATIVE_ACTION
				Dim successful As Boolean = True
				' The message is always non-empty, so the confirmation is always shown. Answering
				' No returns False before anything is deleted or refreshed.
				If (Not String.IsNullOrEmpty(message)) AndAlso (MessageBoxHelper.ShowYesNo(message)) = DialogResult.No Then Return False

				Dim result As ProcResult = APSV.DataLayer.UndoRepatAssetActionImport_DeleteInvalid.Execute(.OwnerClientID)
				If Not result.Success Then
					successful = False
					' Only non-validation failures are logged, and every failure shows its user
					' message.
					If result.IsNotValidation Then
						MainForm.LogScreenProcResultError(result)
					End If
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				' The refresh runs after both success and failure, so the grids, counts and state
				' reflect whatever the delete left in place.
				_cfg.Refresh()

				Return successful

			End With
		End Function
	End Class

End Namespace
