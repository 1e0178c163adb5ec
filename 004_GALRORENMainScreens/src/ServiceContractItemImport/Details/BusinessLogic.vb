' Drives a review screen for imported service contract items. Tab changes, grid refreshes and
' button handlers all read and write screen data through the Configuration passed to the
' constructor. RefreshState derives a State from the Fields flags, resets control permissions,
' disables the tabs and buttons that the state rules out, and then re-applies the permissions. The
' tab captions show valid and invalid row counts taken from the screen cache. Commit and cancel
' first run a pre-navigation step in CustomMethods and reopen the service contract screen on its
' item tab only when that step reports success. Discarding invalid rows deletes them through a
' stored procedure and then refreshes the whole screen.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports
Imports GALROREN.Common.Reports.ServiceContractItem_InvaldImport
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Style.Colours
Namespace ServiceContractItemImport.Details
	Public Class BusinessLogic
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set only by RefreshState and read through CurrentState, so it reflects the Fields flags
		''' as of the last refresh.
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


#Region " Tabstrip Events "

		''' <summary>
		''' Any tab switch triggers a full refresh through the shared configuration rather than a
		''' reload of just that tab.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub

#End Region 'Tabstrip Events

#Region " Button click events "

		''' <summary>
		''' The commit itself happens inside CommitImportButton_PreNav; this handler only decides
		''' whether to navigate afterwards. A failed or declined result shows its message, if it has
		''' one, and keeps the user on this screen. An exception is logged and also stops
		''' navigation.
		''' </summary>
		Public Sub COMMITIMPORTBUTTON_Click(sender As System.Object, e As System.EventArgs)
			Dim Fields As Fields = _cfg.Fields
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

			' Reached only when the pre-navigation step succeeded; it reopens the parent service
			' contract on its item tab.
			App.MainForm.OpenScreen(GetType(ServiceContract.Details.Configuration), New ServiceContract.Details.SpawnParameters With {.IsServiceContractItemTab = True, .ServiceContractID = _cfg.Fields.ServiceContractID})

		End Sub

		''' <summary>
		''' Same flow as the commit handler, but the pre-navigation step deletes the pending import
		''' instead of committing it.
		''' </summary>
		Public Sub CANCELIMPORTBUTTON_Click(sender As System.Object, e As System.EventArgs)
			Dim Fields As Fields = _cfg.Fields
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

			App.MainForm.OpenScreen(GetType(ServiceContract.Details.Configuration), New ServiceContract.Details.SpawnParameters With {.IsServiceContractItemTab = True, .ServiceContractID = _cfg.Fields.ServiceContractID})

		End Sub

		''' <summary>
		''' Navigates straight to the service contract item tab with no confirmation or custom step,
		''' leaving the import as it is.
		''' </summary>
		Public Sub EDITSERVICECONTRACTBUTTON_Click(sender As System.Object, e As System.EventArgs)
			Dim Fields As Fields = _cfg.Fields

			App.MainForm.OpenScreen(GetType(ServiceContract.Details.Configuration), New ServiceContract.Details.SpawnParameters With {.IsServiceContractItemTab = True, .ServiceContractID = _cfg.Fields.ServiceContractID})

		End Sub


		''' <summary>
		''' The Boolean result is ignored here because ServiceContractItemImport_DeleteInvalid
		''' already shows its own errors and refreshes the screen.
		''' </summary>
		Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)
			Dim Fields As Fields = _cfg.Fields
			'delete the invalid rows record in the DB then reload the tabs if the record was deleted
			_cfg.BusinessLogic.ServiceContractItemImport_DeleteInvalid()

		End Sub


		Public Sub ExportServiceContractItem_InvalidRowsButton_Click(sender As Object, e As EventArgs)
			Dim Fields As Fields = _cfg.Fields
			Try

				' The report title is the contract's full name plus a fixed suffix, and the
				' contract ID selects which invalid rows are exported.
				Dim report As RalnoRo.Reporting.Helpers.ReportHelper = New RalnoRo.Reporting.Helpers.ReportHelper(New ServiceContractItem_InvaldImport.Excel.Report($"{Fields.ServiceContractFullName} Invalid Rows Report", Fields.ServiceContractID))
				' When OpenAsExcel returns False, the helper's ErrorMessage is shown to the user
				' in place of the workbook.
				If Not report.OpenAsExcel Then
					MessageBoxHelper.ShowOK(report.ErrorMessage)
				End If

			Catch ex As CacheItemException
				' Cache failures carry a user-facing message. Other exceptions are logged and shown.
				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(ex.UserErrorMessage)
				Return
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(ex.Message)
				Return
			End Try

		End Sub

#End Region 'Button click events

#Region "KeyDown"
		''' <summary>
		''' F11 and Alt+C return early. Any exception raised during key handling marks the screen
		''' for abort and close.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)
			Dim Fields As Fields
			Try
				Fields = _cfg.Fields


				Select Case e.KeyCode
					Case Keys.F11
						'Case Return from here if not needed i.e.
						Return

					Case Keys.C
						If e.Alt Then
							Return
						End If

				End Select


			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Checked in Finally so that an abort flagged by either catch block sends the
				' screen down the critical-error path.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region


#Region " Grid Events "

		''' <summary>
		''' Initialises the grid lazily on first display. It then rebinds the grid only when the
		''' screen has not finished initialising, the grid is marked dirty, or its cached data is no
		''' longer valid; otherwise the existing rows are kept.
		''' </summary>
		Public Sub RefreshGrids_ServiceContractItem_ValidImportTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.ServiceContractItem_ValidImportGrid.IsInitialised Then
				_cfg.Fields.ServiceContractItem_ValidImportGrid.Initialise()
			End If
			If Not _cfg.IsInitialised OrElse _cfg.Fields.ServiceContractItem_ValidImportGrid.IsDirty OrElse Not ServiceContractItem_ValidImportGrid_DATA.IsValid Then : _cfg.DataBinder.Refresh_ServiceContractItem_ValidImportGrid()
				' The dependency permission is raised to Write only after a rebind, inside the
				' same branch.
				_cfg.Fields.ServiceContractItem_ValidImportGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Write
			End If
		End Sub
		''' <summary>
		''' Mirrors the valid-rows refresh for the invalid-rows grid, using that grid's own data
		''' cache and binder method.
		''' </summary>
		Public Sub RefreshGrids_ServiceContractItem_InvalidImportTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.ServiceContractItem_InvalidImportGrid.IsInitialised Then
				_cfg.Fields.ServiceContractItem_InvalidImportGrid.Initialise()
			End If
			If Not _cfg.IsInitialised OrElse _cfg.Fields.ServiceContractItem_InvalidImportGrid.IsDirty OrElse Not ServiceContractItem_InvalidImportGrid_DATA.IsValid Then : _cfg.DataBinder.Refresh_ServiceContractItem_InvalidImportGrid()
				_cfg.Fields.ServiceContractItem_InvalidImportGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Write
			End If
		End Sub

#End Region 'Grid Events

		''' <summary>
		''' Dispatches grid button clicks by button name. Only the edit button is handled; any other
		''' name falls through and does nothing.
		''' </summary>
		Public Sub ServiceContractItem_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			Dim Fields As Fields = _cfg.Fields
			Select Case buttonName
				Case "SERVICECONTRACTITEM_INVALIDIMPORTGRID_EDITSERVICECONTRACTITEMIMPORTBUTTON"
					Try
						_cfg.CustomMethodResult = _cfg.CustomMethods.ServiceContractItem_InvalidImportGrid_EditServiceContractItemImportButton_Click(sender, row)
						' The message is shown whether or not the custom method succeeded. An
						' exception is logged and the click is dropped.
						If _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
						End If
					Catch ex As Exception
						MainForm.LogCustomMethodException(ex)
						Exit Sub
					End Try

			End Select
		End Sub

		''' <summary>
		''' Double-clicking a row acts as a click on the edit button, but only when that column
		''' would be clickable. That means it has Write permission, or it has Read permission and is
		''' neither a data action nor modal.
		''' </summary>
		Friend Sub ServiceContractItem_InvalidImportGrid_RowDoubleClick(sender As Object, row As GridRow)
			Dim Fields As Fields = _cfg.Fields
			'ServiceContractItem_InvalidImport: system hyperlink field to Edit Service Contract Item Import 
			With Fields.ServiceContractItem_InvalidImportGrid_Columns.EditServiceContractItemImportButton
				If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Write OrElse (.ControlPermissions.CurrentPermissionType = Security.PermissionType.Read AndAlso Not .IsDataAction AndAlso Not .ControlPermissions.IsModal) Then
					ServiceContractItem_InvalidImportGrid_ButtonClick(sender, "SERVICECONTRACTITEM_INVALIDIMPORTGRID_EDITSERVICECONTRACTITEMIMPORTBUTTON", row)
				End If
			End With
		End Sub

#Region " State "

		''' <summary>
		''' Builds a State from the Fields flags, each tested with ExactMatch against a fixed value.
		''' The last argument is True when HasValidImport matches False; otherwise it takes
		''' HasInvalidImport as it is. For example, valid=True with invalid=False gives False, and
		''' valid=True with invalid=True gives True.
		''' </summary>
		Protected Function GetState() As State
			Dim Fields As Fields = _cfg.Fields
			Return New State(ExactMatch(Fields.HasInvalidImport, False),
							ExactMatch(Fields.HasNoServiceContractItemImport, True),
							ExactMatch(Fields.HasValidImport, False),
							If(Not ExactMatch(Fields.HasValidImport, False), Fields.HasInvalidImport, True))
		End Function

		''' <summary>
		''' The order of steps matters. The state is captured first, every permission is reset, the
		''' state rules then lower chosen controls to Disabled, and only after that are the
		''' permissions applied. Without the reset, controls disabled under an earlier state would
		''' stay disabled after the data changes. Any error marks the screen for abort and close.
		''' </summary>
		Public Sub RefreshState()
			Try

				Dim Fields As Fields = _cfg.Fields


				' set the current state
				_currentState = GetState()

				' ensure everything is on Write first
				Fields.ServiceContractItem_ValidImportTab.ControlPermissions.ResetState()
				Fields.ServiceContractItem_InvalidImportTab.ControlPermissions.ResetState()
				If Fields.Tabs.SelectedTab = Fields.ServiceContractItem_InvalidImportTab.Name Then Fields.ServiceContractItem_InvalidImportTab.ControlPermissions.ResetState()
				Fields.CommitImportButton.ControlPermissions.ResetState()
				Fields.CancelImportButton.ControlPermissions.ResetState()
				Fields.DiscardInvalidRowsButton.ControlPermissions.ResetState()
				Fields.ExportServiceContractItem_InvalidRowsButton.ControlPermissions.ResetState()

				'--The tab strip and all tab pages
				'if there are no ServiceContractItem then disable the Invalid tab page.
				If CurrentState.HasNoInvalidImport Then
					Fields.ServiceContractItem_InvalidImportTab.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

					' A disabled tab cannot stay selected, so the strip falls back to its default
					' tab.
					If Fields.Tabs.SelectedTab = Fields.ServiceContractItem_InvalidImportTab.Name Then Fields.Tabs.SelectDefaultTab()
				End If

				'--Buttons
				If CurrentState.HasNoValidImportOrInvalidImport Then
					Fields.CommitImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
				End If
				If CurrentState.HasNoServiceContractItemImport Then
					Fields.CancelImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
				End If
				If CurrentState.HasNoInvalidImport Then
					Fields.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
				End If
				' Discard is disabled when either invalid rows or valid rows are missing, so in
				' this method it stays enabled only when both kinds of rows exist.
				If CurrentState.HasNoValidImport Then
					Fields.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
				End If
				If CurrentState.HasNoInvalidImport Then
					Fields.ExportServiceContractItem_InvalidRowsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
				End If


				' re-apply permission types
				Fields.CommitImportButton.ControlPermissions.ApplyPermissionType()
				Fields.CancelImportButton.ControlPermissions.ApplyPermissionType()
				Fields.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
				Fields.ExportServiceContractItem_InvalidRowsButton.ControlPermissions.ApplyPermissionType()
				Fields.ServiceContractItem_ValidImportTab.ControlPermissions.ApplyPermissionType()
				Fields.ServiceContractItem_InvalidImportTab.ControlPermissions.ApplyPermissionType()
				If Fields.Tabs.SelectedTab = Fields.ServiceContractItem_InvalidImportTab.Name Then
					Fields.ServiceContractItem_InvalidImportTab.ControlPermissions.ApplyPermissionType()
				End If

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

#End Region

		''' <summary>
		''' Captions carry live counts only when a service contract ID is present. The counts come
		''' from the cached valid-count and invalid-count fields, so a count of 12 gives "Valid Rows
		''' (12)". Without a contract ID, the plain captions are restored.
		''' </summary>
		Friend Sub ApplyTabCount()
			Dim Fields As Fields = _cfg.Fields
			Dim serviceContractID As Integer? = Fields.ServiceContractID

			If serviceContractID.HasValue Then
				' update tab captions to be include the row count
				Fields.Tabs.SetCaption("ServiceContractItem_ValidImport", $"Valid Rows ({SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContract.Fields.SERVICECONTRACTITEMIMPORT_VALIDCOUNT, True)})")
				Fields.Tabs.SetCaption("ServiceContractItem_InvalidImport", $"Invalid Rows ({SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContract.Fields.SERVICECONTRACTITEMIMPORT_INVALIDCOUNT, True)})")
			Else
				Fields.Tabs.SetCaption("ServiceContractItem_ValidImport", "Valid Rows")
				Fields.Tabs.SetCaption("ServiceContractItem_InvalidImport", "Invalid Rows")
			End If

		End Sub

		''' <summary>
		''' Returns False when the user declines or the delete procedure fails, and True otherwise.
		''' The question's wording follows the import mode: a remove import says "remove ... from",
		''' and an add import says "add ... to".
		''' </summary>
		Friend Function ServiceContractItemImport_DeleteInvalid() As Boolean
			Dim Fields As Fields = _cfg.Fields
			Dim question As String = $"Are you sure you want to discard all invalid row(s)?{vbNewLine}{vbNewLine}You will not be able to { If(Fields.HasServiceContractItemImport_Remove, "remove", "add")} these invalid rows { If(Fields.HasServiceContractItemImport_Remove, "from", "to")} the Service Contract after discarding them. Alternatively you could cancel the import, correct the Excel file and try importing again."
			If Not String.IsNullOrEmpty(question) AndAlso MessageBoxHelper.ShowYesNo(question) = DialogResult.No Then Return False

			Dim result As Boolean = True
			' Runs only after a Yes answer. The screen is refreshed afterwards whether the delete
			' succeeds or fails, so the grids and counts reflect the database after the attempt.
			Dim procResult As ProcResult = APSV.DataLayer.ServiceContractItemImport_DeleteInvalid.Execute(Fields.ServiceContractID)

			If Not procResult.Success Then
				result = False
				' Validation failures are only shown to the user; any other failure is also
				' logged.
				If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
				MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
			End If

			' reload the page
			_cfg.Refresh()

			Return result
		End Function

	End Class

End Namespace
