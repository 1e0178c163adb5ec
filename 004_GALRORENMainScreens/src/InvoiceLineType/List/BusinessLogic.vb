' Runs the user actions of the invoice line type list screen: exporting to Excel, key presses,
' loading the grid when its tab is shown, and opening the editor from a grid row. All state lives
' in the Configuration passed to the constructor. Configuration.Refresh calls
' RefreshGrids_GridTab, and Controller attaches the other handlers to the screen's events.
Namespace InvoiceLineType.List

	Public Class BusinessLogic
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#Region " Screen Processes"

		''' <summary>
		''' Failures from the report helper come back through OpenAsExcel returning False, not as an
		''' exception. CacheItemException is caught first so the user sees its UserErrorMessage. Any
		''' other exception is logged and shows its Message.
		''' </summary>
		Public Sub ExportToExcelButton_Click(sender As System.Object, e As System.EventArgs)
			With _cfg.Fields
				Try
					' The report is built inside the Try, so a failure while it is being built
					' goes to the same handlers as a failure while opening it.
					Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.InvoiceLineType.Excel.Report)
					If Not report.OpenAsExcel Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(report.ErrorMessage)
				Catch cie As Common.Structures.CacheItemException
					MainForm.LogCustomMethodException(cie, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\InvoiceLineType\InvoiceLineType.List\BusinessLogic.vb")
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(cie.UserErrorMessage)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\InvoiceLineType\InvoiceLineType.List\BusinessLogic.vb")
					MessageBoxHelper.ShowOK(ex.Message)
				End Try
			End With
		End Sub

#End Region

#Region " Shortcut & Toolbar Methods"

		''' <summary>
		''' F11 and Alt+C both end the handler with no further action. Any exception marks the
		''' screen for abort, and the Finally passes it to the main form's critical-error handling.
		''' </summary>
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F11 Then
						Exit Sub
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						Exit Sub
					End If
				End With
			Catch sde As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
#End Region

#Region " Screen Tabs "

		''' <summary>
		''' The grid is initialised the first time it is used. Data is reloaded when the screen is
		''' not yet initialised, the grid is dirty, or Grid_DATA is not valid; otherwise the rows
		''' already shown stay.
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
			End If
		End Sub

#End Region

#Region " Grid Events "
		Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case .Grid_Columns.EditInvoiceLineTypeButton.Name
						' Rows with no InvoiceLineTypeID are ignored. The list refreshes unless
						' the dialog was cancelled without row-version validation, so Cancel with
						' HasRowVersionValidation True still reloads it.
						If row.Value(.Grid_Columns.InvoiceLineTypeID) IsNot Nothing Then
							Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(InvoiceLineType.Editor.Configuration), New InvoiceLineType.Editor.SpawnParameters() With {.InvoiceLineTypeID = row.Value(Fields.Grid_Columns.InvoiceLineTypeID)})
							If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
						End If
				End Select
			End With
		End Sub

		Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				' A double-click acts as the edit button only when that button has Full
				' permission, or has Edit permission and is neither a data action nor modal.
				If .Grid_Columns.EditInvoiceLineTypeButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full OrElse _
					(.Grid_Columns.EditInvoiceLineTypeButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit AndAlso Not .Grid_Columns.EditInvoiceLineTypeButton.IsDataAction AndAlso Not .Grid_Columns.EditInvoiceLineTypeButton.ControlPermissions.IsModal) Then
					Grid_ButtonClick(sender, Fields.Grid_Columns.EditInvoiceLineTypeButton.NAME, row)
				End If
			End With
		End Sub

#End Region

	End Class
End Namespace
