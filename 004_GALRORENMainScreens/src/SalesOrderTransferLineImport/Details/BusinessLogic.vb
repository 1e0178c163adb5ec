' Drives a review screen for a sales-order transfer-line import. Two tabs list the valid and the
' invalid imported rows, and buttons commit, cancel or discard parts of the import, or export the
' invalid rows to Excel. Every handler goes through the Configuration passed to the constructor:
' its Fields hold the sales order ID and the controls, and its CustomMethods do the data work
' behind commit and cancel. RefreshState turns the import flags into a State and allows or denies
' each button and the invalid-rows tab from it. ApplyTabCount puts the cached row counts in the
' tab captions.
Imports System.ComponentModel
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DTO
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.SalesOrderTransferLine_InvalidImport.Excel
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Transformations
Imports GALROREN.Common.UserFields

Namespace SalesOrderTransferLineImport.Details

	Public Class BusinessLogic

#Region "Constructors"

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#End Region

#Region "Variables"

		''' <summary>
		''' Set once by the constructor; every handler reads controls, the data binder, the custom
		''' methods and the sales order ID through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
		''' <summary>
		''' Written only by RefreshState, so CurrentState holds the State from the last refresh and
		''' is Nothing before the first one.
		''' </summary>
		Private _currentState As State

#End Region

#Region "Methods > General"

		''' <summary>
		''' Any tab switch calls the configuration's Refresh, not just a refresh of the newly shown
		''' grid.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)

			_cfg.Refresh()

		End Sub

		Public Sub COMMITIMPORTBUTTON_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				' The pre-navigate step does the commit itself: it commits, deletes the import
				' rows and closes this screen. A failed result shows its message if it has one and
				' stops before navigation.
				Try
					'Do any 'pre navigate' action if required.
					_cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)

					If Not _cfg.CustomMethodResult.Success Then
						If _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						Exit Sub
					End If
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "COMMITIMPORTBUTTON_Click")
					Exit Sub
				End Try

				' Reached only when the pre-navigate result reported success; reopens the sales
				' order details on its transfer-line tab for the same SalesOrderID.
				App.MainForm.OpenScreen(
					GetType(SalesOrder.Details.Configuration),
					New SalesOrder.Details.SpawnParameters With {
						.IsSalesOrderTransferLineTab = True,
						.SalesOrderID = _cfg.Fields.SalesOrderID
										},
					False)

			End With

		End Sub

		Public Sub CANCELIMPORTBUTTON_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				' The pre-navigate step asks for confirmation and deletes the import rows. If its
				' result does not report success, the handler stops without navigating; a declined
				' prompt returns a CustomMethodCancel.
				Try
					'Do any 'pre navigate' action if required.
					_cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)

					If Not _cfg.CustomMethodResult.Success Then
						If _cfg.CustomMethodResult.HasMessage Then
							MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
						End If
						Exit Sub
					End If
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "CANCELIMPORTBUTTON_Click")
					Exit Sub
				End Try

				App.MainForm.OpenScreen(
					GetType(SalesOrder.Details.Configuration),
					New SalesOrder.Details.SpawnParameters With {
						.IsSalesOrderTransferLineTab = True,
						.SalesOrderID = _cfg.Fields.SalesOrderID
										},
					False)

			End With

		End Sub

		''' <summary>
		''' Navigates straight to the sales order's transfer-line tab with no pre-navigate step,
		''' leaving the import rows as they are.
		''' </summary>
		Public Sub EDITSALESORDERBUTTON_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				App.MainForm.OpenScreen(
					GetType(SalesOrder.Details.Configuration),
					New SalesOrder.Details.SpawnParameters With {
						.IsSalesOrderTransferLineTab = True,
						.SalesOrderID = _cfg.Fields.SalesOrderID
										},
					False)

			End With

		End Sub

		Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields
				' Delegates to SalesOrderTransferLineImport_DeleteInvalid, which asks for
				' confirmation, deletes the invalid rows and refreshes the screen.
				_cfg.BusinessLogic.SalesOrderTransferLineImport_DeleteInvalid()
			End With

		End Sub

		Public Sub ExportSalesOrderTransferLine_InvalidImportButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Try

					' The report is built from the sales order ID alone; a False result from
					' OpenAsExcel shows the helper's ErrorMessage.
					Dim r As New ReportHelper(New Report(.SalesOrderID))

					If Not r.OpenAsExcel(Nothing, Nothing) Then
						MessageBoxHelper.ShowOK(r.ErrorMessage, False)
					End If

				Catch ex As CacheItemException
					' Cache failures show their user-facing message; any other exception goes to
					' the next handler, which shows the raw exception text.
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "ExportSalesOrderTransferLine_InvalidImportButton_Click")
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
					Exit Sub
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "ExportSalesOrderTransferLine_InvalidImportButton_Click")
					MessageBoxHelper.ShowOK(ex.Message)
					Exit Sub
				End Try

			End With

		End Sub

		Public Sub KeyDown(e As KeyEventArgs)

			Try
				With _cfg

					If e.KeyCode = Keys.F11 Then
						Exit Sub
					End If
				End With

				' VB evaluates = before And, so this reads e.Alt And (e.KeyCode = Keys.C), with
				' both sides always evaluated.
				If e.Alt And e.KeyCode = Keys.C Then
					Exit Sub
				End If

			Catch se As ScreenDataException
				_cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "KeyDown")
				Exit Sub
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "KeyDown")
				Exit Sub
			Finally
				' Finally runs on every exit, so an abort flag set by either Catch, or one already
				' set on the configuration, sends the screen to the main form's critical-error
				' handler.
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

#End Region

#Region "Methods > Grids"

		Public Sub RefreshGrids_SalesOrderTransferLine_ValidImportTab(sender As Object, e As EventArgs)
			With _cfg.Fields

				' Initialise runs only while the grid reports itself as uninitialised, so the
				' first refresh of the tab sets the grid up.
				If Not .SalesOrderTransferLine_ValidImportGrid.IsInitialised Then

					.SalesOrderTransferLine_ValidImportGrid.Initialise()

				End If

				' Data is reloaded, and the grid's dependency permission set to Editable, when the
				' screen is not yet initialised, when the grid is dirty, or when the cached grid
				' data is no longer valid. For example, a clean grid on an initialised screen with
				' valid cached data keeps its bound rows.
				If Not _cfg.IsInitialised OrElse
				   .SalesOrderTransferLine_ValidImportGrid.IsDirty OrElse
				   Not SalesOrderTransferLine_ValidImportGrid_DATA.IsValid() Then
					_cfg.DataBinder.Refresh_SalesOrderTransferLine_ValidImportGrid()
					.SalesOrderTransferLine_ValidImportGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable
				End If

			End With
		End Sub

		Public Sub RefreshGrids_SalesOrderTransferLine_InvalidImportTab(sender As Object, e As EventArgs)
			With _cfg.Fields

				If Not .SalesOrderTransferLine_InvalidImportGrid.IsInitialised Then

					.SalesOrderTransferLine_InvalidImportGrid.Initialise()

				End If

				' Same reload rule as the valid-rows grid: screen not initialised, grid dirty, or
				' cached data invalid.
				If Not _cfg.IsInitialised OrElse
				   .SalesOrderTransferLine_InvalidImportGrid.IsDirty OrElse
				   Not SalesOrderTransferLine_InvalidImportGrid_DATA.IsValid() Then
					_cfg.DataBinder.Refresh_SalesOrderTransferLine_InvalidImportGrid()
					.SalesOrderTransferLine_InvalidImportGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Editable
				End If
			End With
		End Sub

#End Region

		Public Sub SalesOrderTransferLine_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As Grids.GridRow)

			With _cfg.Fields

				' Only the edit button is handled; any other button name falls through and does
				' nothing.
				Select Case buttonName

					Case "SALESORDERTRANSFERLINE_INVALIDIMPORTGRID_EDITSALESORDERTRANSFERLINEIMPORTBUTTON"

						Try
							'Do any 'pre navigate' action if required.
							_cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderTransferLine_InvalidImportGrid_EditSalesOrderTransferLineImportButton_Click(sender, row)
							If _cfg.CustomMethodResult.HasMessage Then
								MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
							End If
						Catch ex As Exception
							MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "SalesOrderTransferLine_InvalidImportGrid_ButtonClick")
							Exit Sub
						End Try

						Exit Sub

				End Select

			End With

		End Sub

		Friend Sub SalesOrderTransferLine_InvalidImportGrid_RowDoubleClick(sender As Object, row As Grids.GridRow)

			With _cfg.Fields

				' A double-click counts as a click on the row's edit button when that button is
				' Editable, or Viewable but neither a data action nor modal. With any other
				' permission the double-click is ignored.
				If Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.EditSalesOrderTransferLineImportButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable OrElse
				   (Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.EditSalesOrderTransferLineImportButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Viewable AndAlso Not Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.EditSalesOrderTransferLineImportButton.IsDataAction AndAlso Not Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.EditSalesOrderTransferLineImportButton.ControlPermissions.IsModal) Then SalesOrderTransferLine_InvalidImportGrid_ButtonClick(sender, "SALESORDERTRANSFERLINE_INVALIDIMPORTGRID_EDITSALESORDERTRANSFERLINEIMPORTBUTTON", row)

			End With

		End Sub

#Region "Methods > States"

		Protected Function GetState() As State

			With _cfg.Fields

				' Builds the State from the field flags through ExactMatch. The fourth argument is
				' True whenever ExactMatch of the valid-row flag with False holds; otherwise it
				' carries HasInvalidTransferImport itself.
				Return New State(
					ExactMatch(.HasInvalidTransferImport, False),
					ExactMatch(.HasNoSalesOrderTransferLineImport, True),
					ExactMatch(.HasValidTransferImport, False),
					If(Not ExactMatch(.HasValidTransferImport, False),
						.HasInvalidTransferImport,
						True))

			End With
		End Function

		Public Sub RefreshState()

#If DEBUG Then
			DebugInfo.OutputMethodName()
#End If

			Try

				With _cfg.Fields

					' The state is recomputed first, so every check below uses the current field
					' flags.
					_currentState = GetState()

					' Each control is reset before the state checks and applied after them, so the
					' Deny settings below reach the controls through the Apply calls at the end.
					.SalesOrderTransferLine_ValidImportTab.ControlPermissions.ResetState()
					.SalesOrderTransferLine_InvalidImportTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .SalesOrderTransferLine_InvalidImportTab.Name Then .SalesOrderTransferLine_InvalidImportTab.ControlPermissions.ResetState()
					.CommitImportButton.ControlPermissions.ResetState()
					.CancelImportButton.ControlPermissions.ResetState()
					.DiscardInvalidRowsButton.ControlPermissions.ResetState()
					.ExportSalesOrderTransferLine_InvalidImportButton.ControlPermissions.ResetState()

					'If the file doesn't have any invalid rows disable the tab.
					If _currentState.HasNoInvalidTransferImport Then
						.SalesOrderTransferLine_InvalidImportTab.ControlPermissions.StatePermissionType = Security.PermissionType.Deny
						'If we are on the tab we are denying,  select the default tab (Valid Import).
						If .Tabs.SelectedTab = .SalesOrderTransferLine_InvalidImportTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
					End If

					'If the file doesn't have any rows then disable the commit import button.
					If _currentState.HasNoValidTransferImportOrInvalidTransferImport Then
						.CommitImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Deny
					End If

					'If it doesn't have a sales Order Transfer line then disable the cancel import button.
					If _currentState.HasNoSalesOrderTransferLineImport Then
						.CancelImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Deny
					End If

					'If they don't have any invalid rows to discard, then remove discard rows button.
					If _currentState.HasNoInvalidTransferImport Then
						.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Deny
					End If

					'If they don't have any valid rows to relate, then remove discard rows button.
					If _currentState.HasNoValidTransferImport Then
						' Discard is also denied when there are no valid rows, so it stays
						' available only when both valid and invalid rows exist.
						.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Deny
					End If

					'If they don't have invalid rows then remove the export invalid rows button.
					If _currentState.HasNoInvalidTransferImport Then
						.ExportSalesOrderTransferLine_InvalidImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Deny
					End If

					' Permissions are applied only after all checks have run, so a control denied
					' by more than one check, such as the discard button, is applied once with the
					' combined setting.
					.CommitImportButton.ControlPermissions.ApplyPermissionType()
					.CancelImportButton.ControlPermissions.ApplyPermissionType()
					.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
					.ExportSalesOrderTransferLine_InvalidImportButton.ControlPermissions.ApplyPermissionType()

					.SalesOrderTransferLine_ValidImportTab.ControlPermissions.ApplyPermissionType()
					.SalesOrderTransferLine_InvalidImportTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderTransferLine_InvalidImportTab.Name Then .SalesOrderTransferLine_InvalidImportTab.ControlPermissions.ApplyPermissionType()
				End With

			Catch se As ScreenDataException
				' Any failure during the refresh marks the screen for abort; Finally then passes
				' it to the main form's critical-error handler.
				_cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "RefreshState")
				Exit Sub
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "RefreshState")
				Exit Sub
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

#End Region

#Region "Methods > Tabs"

		'Tabs triggers

		Friend Sub ApplyTabCount()

			With _cfg.Fields

				' Without a sales order the captions carry no count, because the counts are read
				' from that order's cached values.
				If .SalesOrderID Is Nothing Then
					.Tabs.SetCaption("SalesOrderTransferLine_ValidImport", "Valid Rows")
					.Tabs.SetCaption("SalesOrderTransferLine_InvalidImport", "Invalid Rows")
					Exit Sub
				End If

				' The cached counts are appended in parentheses; for example, a valid count of 12
				' gives "Valid Rows (12)".
				.Tabs.SetCaption("SalesOrderTransferLine_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERTRANSFERLINEIMPORT_VALIDCOUNT, True) & ")")
				.Tabs.SetCaption("SalesOrderTransferLine_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERTRANSFERLINEIMPORT_INVALIDCOUNT, True) & ")")

			End With

		End Sub

#End Region

		''' <summary>
		''' Returns True only when the user confirmed and the delete succeeded; a declined prompt or
		''' a failed delete returns False.
		''' </summary>
		Friend Function SalesOrderTransferLineImport_DeleteInvalid() As Boolean

#If DEBUG Then
			DebugInfo.OutputMethodName()
#End If

			With _cfg.Fields

				Dim warningLine As String = $"Are you sure you want to discard all invalid row(s)?{vbCrLf}{vbCrLf}You will not be able to transfer these invalid rows to the Consigment Order after discarding them. Alternatively you could cancel the import, correct the Excel file and try importing again."

				' Declining the prompt returns False before any data is touched.
				If Not String.IsNullOrEmpty(warningLine) AndAlso
				   MessageBoxHelper.ShowYesNo(warningLine, False) = DialogResult.No Then
					Return False
				End If

				Dim result As ProcResult

				Dim isValid As Boolean = True

				' Deletes this sales order's invalid import rows through the data layer.
				result = APSV.DataLayer.SalesOrderTransferLineImport_DeleteInvalid.Execute(.SalesOrderID)

				' On failure the user always sees the error message, but only failures that are
				' not validation errors are logged.
				If Not result.Success Then
					isValid = False
					If result.IsNotValidation Then
						MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\BusinessLogic.vb", "SalesOrderTransferLineImport_DeleteInvalid")
					End If

					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

				End If

				' The screen refreshes whether or not the delete succeeded; the return value tells
				' the caller which.
				_cfg.Refresh()
				Return isValid

			End With

		End Function

	End Class

End Namespace
