' Runs a tabbed configuration screen with eight tabs through the Configuration object given at
' construction, using its Fields, DataBinder and Refresh. Each text edit sets DataBinder.IsDirty
' and then calls its own tab's refresh method. That method locks other windows, the menus and the
' other tabs while edits are pending, and shows or hides that tab's save and cancel buttons.
' Keyboard shortcuts either move focus or call the same save and cancel handlers as the buttons.
' RefreshState rebuilds tab permissions from whether ConfigID has a value, and hides the seven
' non-Main tabs while adding. Errors in the handlers go to SetAbortAndClose and then to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports Constants = RalnoRo.WinForms.Constants
Imports Security = RalnoRo.WinForms.Security

Namespace Config_ReportText.Details

	''' <summary>
	''' Holds no screen data of its own beyond the Configuration reference and the last computed
	''' State. Every control, the dirty flag and the save logic are reached through that
	''' Configuration, so this class only coordinates them.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' Set once by the constructor and read by every method. All screen controls, the dirty
		''' flag, saving and reloading are reached through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Written only by RefreshState, from GetState. Until RefreshState first runs, it holds the
		''' default value of its type.
		''' </summary>
		Private _currentState As State
		''' <summary>
		''' Read-only view, for code in the same assembly, of the state that the most recent
		''' RefreshState call computed.
		''' </summary>
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		''' <summary>
		''' Only stores the owning configuration. RefreshState must run before CurrentState carries
		''' a computed value.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' On a tab change, reloads the whole screen through Configuration.Refresh rather than
		''' adjusting only the newly selected tab.
		''' </summary>
		Friend Sub TabChanged(sender As System.Object, e As System.EventArgs)
			_cfg.Refresh()
		End Sub

		''' <summary>
		''' Maps the screen's shortcut keys. F7 and F8 move focus through the tab order, and F12 and
		''' F11 only focus the current tab's save or cancel button. Alt+S and Alt+C focus that
		''' button and then run its handler. Each branch returns once handled, and a key that
		''' matches no branch has no effect. The current tab is found by comparing Tabs.SelectedTab
		''' with literal tab names, so renaming a tab requires changing the literals here too.
		''' </summary>
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

			' Any exception from a focus change or a save or cancel handler is caught below and
			' turned into an abort of the screen.
			Try


				With _cfg

					' KeyCode carries no modifier bits, so F7, F8, F11 and F12 take their branches
					' regardless of Alt, Ctrl or Shift; Alt+F7, for example, still moves focus.
					If e.KeyCode = System.Windows.Forms.Keys.F7 Then

						'set focus to the next control in the tab order
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

						Return

					ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then

						'set focus to the previous control in the tab order
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

						Return

					ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then

						' Only focus moves here; nothing is saved. The eight Ifs are not chained,
						' but each compares the same SelectedTab with a different literal, so only
						' the matching tab's save button is selected, and none is if no literal
						' matches.
						If .Fields.Tabs.SelectedTab = "Main" Then
							_cfg.Fields.MainSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "Disposal" Then
							_cfg.Fields.DisposalSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "Triage" Then
							_cfg.Fields.TriageSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "ForeignAsset" Then
							_cfg.Fields.ForeignAssetSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "Repatriation" Then
							_cfg.Fields.RepatriationSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "DestructionCertificate" Then
							_cfg.Fields.DestructionCertificateSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "InvoiceAndStatement" Then
							_cfg.Fields.InvoiceAndStatementSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "ByBoxErrorEmailAddresses" Then
							_cfg.Fields.ByBoxErrorEmailAddressesSaveButton.Select()
						End If

						Return

					ElseIf e.Alt = True And e.KeyCode = System.Windows.Forms.Keys.S Then

						' Alt+S saves only when the current tab's save button reports Enabled as
						' its current permission, and the click handler repeats that check. The
						' permission is tested first in the AndAlso, so the tab name is compared
						' only for an enabled button. As with F12, at most the one tab whose name
						' matches gets saved.
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "Main" Then
							.Fields.MainSaveButton.Select()
							' Passes Nothing for sender and e, since the save handlers never read
							' them. Selecting the button first puts focus on it before the save
							' runs, as a mouse click would.
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.DisposalSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "Disposal" Then
							.Fields.DisposalSaveButton.Select()
							.BusinessLogic.DisposalSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.TriageSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "Triage" Then
							.Fields.TriageSaveButton.Select()
							.BusinessLogic.TriageSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.ForeignAssetSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "ForeignAsset" Then
							.Fields.ForeignAssetSaveButton.Select()
							.BusinessLogic.ForeignAssetSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.RepatriationSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "Repatriation" Then
							.Fields.RepatriationSaveButton.Select()
							.BusinessLogic.RepatriationSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.DestructionCertificateSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "DestructionCertificate" Then
							.Fields.DestructionCertificateSaveButton.Select()
							.BusinessLogic.DestructionCertificateSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.InvoiceAndStatementSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "InvoiceAndStatement" Then
							.Fields.InvoiceAndStatementSaveButton.Select()
							.BusinessLogic.InvoiceAndStatementSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.ByBoxErrorEmailAddressesSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "ByBoxErrorEmailAddresses" Then
							.Fields.ByBoxErrorEmailAddressesSaveButton.Select()
							.BusinessLogic.ByBoxErrorEmailAddressesSaveButton_Click(Nothing, Nothing)
						End If

						Return

					ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then

						' F11 mirrors F12 for the cancel buttons: it moves focus to the current
						' tab's cancel button and runs no cancel logic.
						If .Fields.Tabs.SelectedTab = "Main" Then
							_cfg.Fields.MainCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "Disposal" Then
							_cfg.Fields.DisposalCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "Triage" Then
							_cfg.Fields.TriageCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "ForeignAsset" Then
							_cfg.Fields.ForeignAssetCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "Repatriation" Then
							_cfg.Fields.RepatriationCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "DestructionCertificate" Then
							_cfg.Fields.DestructionCertificateCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "InvoiceAndStatement" Then
							_cfg.Fields.InvoiceAndStatementCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "ByBoxErrorEmailAddresses" Then
							_cfg.Fields.ByBoxErrorEmailAddressesCancelButton.Select()
						End If

						Return

					ElseIf e.Alt = True And e.KeyCode = System.Windows.Forms.Keys.C Then

						' Alt+C cancels only when the current tab's cancel button is Enabled. All
						' eight tabs call the same CancelButton_Click, so the tab check here
						' decides only which button is checked and focused.
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "Main" Then
							.Fields.MainCancelButton.Select()
							' CancelButton_Click does not look at the selected tab; it acts only
							' on ConfigID and the dirty flag.
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.DisposalCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "Disposal" Then
							.Fields.DisposalCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.TriageCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "Triage" Then
							.Fields.TriageCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.ForeignAssetCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "ForeignAsset" Then
							.Fields.ForeignAssetCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.RepatriationCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "Repatriation" Then
							.Fields.RepatriationCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.DestructionCertificateCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "DestructionCertificate" Then
							.Fields.DestructionCertificateCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.InvoiceAndStatementCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "InvoiceAndStatement" Then
							.Fields.InvoiceAndStatementCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.ByBoxErrorEmailAddressesCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
						 AndAlso .Fields.Tabs.SelectedTab = "ByBoxErrorEmailAddresses" Then
							.Fields.ByBoxErrorEmailAddressesCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						Return

					End If

				End With

			Catch ex As Common.Structures.ScreenDataException

				' ScreenDataException is caught ahead of Exception so that its message, parameter
				' text and user error message are all passed on. If the general catch came first,
				' it would take these exceptions too.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				' Any other exception is recorded with no extra text, which still marks the screen
				' for abort.
				_cfg.SetAbortAndClose(ex)

			Finally

				' Runs whether or not an exception occurred. If the screen has been marked for
				' abort, by a catch above or earlier, the critical-error path starts here.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub


		''' <summary>
		''' Main-tab edit handler. It marks the data as changed and re-evaluates the Main
		''' permissions, so the first keystroke makes the screen modal and, when ConfigID has a
		''' value, shows the Main save button.
		''' </summary>
		Public Sub ClientReportCCEmailAddressTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				' IsDirty must be set before the refresh call, because the refresh reads this flag
				' to decide modal locking and button visibility. Nothing in this handler clears it
				' again.
				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same sequence as the other Main-tab handlers: flag the data dirty, then refresh the Main
		''' permissions.
		''' </summary>
		Public Sub ReportAddressTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Any text change counts as an edit, even one that restores the original text, because
		''' IsDirty is set without comparing values.
		''' </summary>
		Public Sub ReportContactTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' The last of the four Main-tab handlers. It feeds the same
		''' Main_RefreshControlPermissions, whose save rule also needs ConfigID to have a value.
		''' </summary>
		Public Sub ReportNonConformanceTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Disposal-tab handler. It routes to Disposal_RefreshControlPermissions, which shows the
		''' save button on the dirty flag alone, with no ConfigID check.
		''' </summary>
		Public Sub Disposal_SummaryEmailTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Disposal_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Second Disposal-tab handler, with the same dirty-then-refresh order; swapping the two
		''' steps would leave the buttons one change behind.
		''' </summary>
		Public Sub Disposal_SummaryIntroTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Disposal_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' This handler and the next three call Triage_RefreshControlPermissions, which leaves the
		''' Triage tab usable while it locks every other tab.
		''' </summary>
		Public Sub Triage_ConsignmentClientEmailTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Triage_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same Triage sequence: any change to the consignment intro text marks the screen dirty.
		''' </summary>
		Public Sub Triage_ConsignmentClientIntroTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Triage_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Triage_RefreshControlPermissions keeps its own remembered dirty value, separate from the
		''' other tabs' refresh methods, so the modal switch happens only on the first change that
		''' method observes.
		''' </summary>
		Public Sub Triage_OriginatorClientEmailTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Triage_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' The fourth Triage handler, identical in effect to the three above.
		''' </summary>
		Public Sub Triage_OriginatorClientIntroTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Triage_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' ForeignAsset handler. This one and the next two route to
		''' ForeignAsset_RefreshControlPermissions, which keeps ForeignAsset open while the other
		''' tabs go ReadOnly.
		''' </summary>
		Public Sub ForeignAsset_ConsignmentClientEmailTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				ForeignAsset_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same ForeignAsset sequence for the originator email text.
		''' </summary>
		Public Sub ForeignAsset_OriginatorClientEmailTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				ForeignAsset_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' The CC address box is grouped with the ForeignAsset tab: its changes enable
		''' ForeignAssetSaveButton.
		''' </summary>
		Public Sub ForeignAssetCCEmailAddressTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				ForeignAsset_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Routes to Repatriation_RefreshControlPermissions, so this CC address box belongs with
		''' the Repatriation tab's save and cancel buttons.
		''' </summary>
		Public Sub RepatAssetCCEmailAddressTextBox_TextChanged(sender As System.Object, _
																 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Repatriation_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Repatriation handler. This one and the next three share the same refresh and the same
		''' save button as the CC box above.
		''' </summary>
		Public Sub Repatriation_ConsignmentClientEmailTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Repatriation_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same Repatriation sequence for the consignment intro text.
		''' </summary>
		Public Sub Repatriation_ConsignmentClientIntroTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Repatriation_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same Repatriation sequence for the owner notification email text.
		''' </summary>
		Public Sub Repatriation_OwnerNotificationEmailTextTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Repatriation_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' The last Repatriation handler; the unknown-owner notification text follows the same
		''' dirty-then-refresh rule.
		''' </summary>
		Public Sub Repatriation_UnknownOwnerNotificationEmailTextTextBox_TextChanged(sender As System.Object, _
														 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				Repatriation_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' DestructionCertificate handler. This one and the next route to
		''' DestructionCertificate_RefreshControlPermissions.
		''' </summary>
		Public Sub DestructionCertificateAddressTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				DestructionCertificate_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same DestructionCertificate sequence for the document control text.
		''' </summary>
		Public Sub DestructionCertificateDocumentControlTextTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				DestructionCertificate_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' InvoiceAndStatement handler. This and the next seven handlers all call
		''' InvoiceAndStatement_RefreshControlPermissions, the largest group on the screen.
		''' </summary>
		Public Sub ClientInvoiceApprovalExceededEmailTextTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				InvoiceAndStatement_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same InvoiceAndStatement sequence for the approval warning email text.
		''' </summary>
		Public Sub ClientInvoiceApprovalWarningEmailTextTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				InvoiceAndStatement_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' The client invoice CC address box shares the InvoiceAndStatement save button.
		''' </summary>
		Public Sub ClientInvoiceCCEmailAddressTextBox_TextChanged(sender As System.Object, _
																 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				InvoiceAndStatement_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' The credit days value is handled as text here: any change, including non-numeric input,
		''' marks the data dirty. No parsing or range check happens in this handler.
		''' </summary>
		Public Sub ClientInvoiceDefaultCreditDaysTextBox_TextChanged(sender As System.Object, _
																 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				InvoiceAndStatement_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same InvoiceAndStatement sequence for the invoice email text.
		''' </summary>
		Public Sub ClientInvoiceEmailTextTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				InvoiceAndStatement_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same InvoiceAndStatement sequence for the statement email text.
		''' </summary>
		Public Sub ClientStatementEmailTextTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				InvoiceAndStatement_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same InvoiceAndStatement sequence for the invoice footer text.
		''' </summary>
		Public Sub InvoiceFooterTextTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				InvoiceAndStatement_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' The last InvoiceAndStatement handler, for the statement footer text.
		''' </summary>
		Public Sub StatementFooterTextTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				InvoiceAndStatement_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' ByBoxErrorEmailAddresses handler. This and the next two route to
		''' ByBoxErrorEmailAddresses_RefreshControlPermissions.
		''' </summary>
		Public Sub AssetEventReportErrorEmailAddressTextBox_TextChanged(sender As System.Object, _
																  e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				ByBoxErrorEmailAddresses_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Same ByBoxErrorEmailAddresses sequence for the in-stock error address.
		''' </summary>
		Public Sub InStockAssetReportErrorEmailAddressTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				ByBoxErrorEmailAddresses_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' The last ByBoxErrorEmailAddresses handler, for the error email text.
		''' </summary>
		Public Sub ReportErrorEmailTextTextBox_TextChanged(sender As System.Object, _
												 e As System.EventArgs)

			Try

				With _cfg.Fields
				End With

				_cfg.DataBinder.IsDirty = True

				'refresh to enable save button if changes were made
				ByBoxErrorEmailAddresses_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Standard)

			Catch ex As Common.Structures.ScreenDataException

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
		''' Recomputes the Main tab's modal lock and buttons from DataBinder.IsDirty and
		''' Main_IsValid. The lock work runs only when the dirty flag differs from the last value
		''' this method saw; the save and cancel permissions are set on every call. For example, a
		''' first edit with ConfigID set gives isDirty True and wasDirty False. The screen becomes
		''' modal, other windows, the menus and the seven other tabs become ReadOnly, and Save and
		''' Cancel are Enabled. A second edit skips the lock block and only reapplies the buttons.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				' Read once so that the lock block and the button rules below all work from the
				' same value.
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				' Starts True and is cleared only when Main_IsValid fails, which happens when
				' ConfigID has no value.
				Dim isValid As Boolean = True
				' A static local, so it survives between calls on this instance and starts False.
				' It is separate from the wasDirty in each other tab's refresh method. On a first
				' call with a clean form the two values match, so nothing is unlocked.
				Static wasDirty As Boolean

				' Main is the only tab whose refresh runs a validity check.
				If Not Main_IsValid() Then
					isValid = False
				End If

				' Only a change in the dirty flag touches the main form, the menus and the tabs.
				' Repeated keystrokes while already dirty do not set them again.
				If isDirty <> wasDirty Then

					' Recorded before the updates below, so the next call compares against the
					' state being applied now.
					wasDirty = isDirty

					'set screen isModal flag
					App.MainForm.IsModal = isDirty

					' ReadOnly while edits are pending and Enabled once clean. The same value
					' locks or unlocks the other windows, both menus and the other tabs in one
					' pass.
					Dim screenModalPermissionType As Security.PermissionType
					If isDirty Then
						screenModalPermissionType = Security.PermissionType.ReadOnly
					Else
						screenModalPermissionType = Security.PermissionType.Enabled
					End If

					'set screen modal permission type
					App.MainForm.SetNonActiveWindows(screenModalPermissionType)

					'this will update when the control was originally updated as modal but left menu no longer modal
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
					' The top menu receives the same modal permission as the left menu, so both
					' lock and unlock together.
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

					'set set tabs modal permission
					SetScreenTabModalPermissionType("Main", screenModalPermissionType)

				End If

				' Save is shown only when unsaved edits pass validation, and is Hidden rather than
				' disabled otherwise. In add mode, with no ConfigID, isValid is False, so the Main
				' save button stays Hidden even after edits.
				If isDirty AndAlso isValid Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				' Cancel is Hidden only when the form is clean and ConfigID has a value. In add
				' mode it is always Enabled, which gives CancelButton_Click a way to close the
				' unsaved screen. With pending edits it is Enabled so they can be discarded.
				If Not isDirty AndAlso .ConfigID.HasValue Then
					.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				Else
					.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				End If

			End With

		End Sub

		''' <summary>
		''' Same structure as Main_RefreshControlPermissions, applied to the Disposal buttons; the
		''' Disposal tab is the one left out of the tab lock.
		''' </summary>
		Public Sub Disposal_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				' No validation runs in this method, so isValid stays True and the Disposal save
				' button follows the dirty flag alone.
				Dim isValid As Boolean = True
				' This copy is separate from Main's and from the other tabs' copies, and starts
				' False on each instance.
				Static wasDirty As Boolean

				' For example, a first Disposal edit sees True against False, makes the form modal
				' and sets the other windows, the menus and the seven other tabs to ReadOnly.
				If isDirty <> wasDirty Then

					wasDirty = isDirty

					'set screen isModal flag
					App.MainForm.IsModal = isDirty

					Dim screenModalPermissionType As Security.PermissionType
					If isDirty Then
						screenModalPermissionType = Security.PermissionType.ReadOnly
					Else
						screenModalPermissionType = Security.PermissionType.Enabled
					End If

					'set screen modal permission type
					App.MainForm.SetNonActiveWindows(screenModalPermissionType)

					'this will update when the control was originally updated as modal but left menu no longer modal
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

					'set set tabs modal permission
					SetScreenTabModalPermissionType("Disposal", screenModalPermissionType)

				End If

				If isDirty AndAlso isValid Then
					.DisposalSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.DisposalSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				' Same cancel rule as Main: Hidden only when the form is clean and ConfigID has a
				' value.
				If Not isDirty AndAlso .ConfigID.HasValue Then
					.DisposalCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				Else
					.DisposalCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				End If

			End With

		End Sub

		''' <summary>
		''' Triage counterpart of the refresh methods; the Triage tab stays outside the lock while
		''' the other tabs follow the dirty flag.
		''' </summary>
		Public Sub Triage_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				' Never cleared here, so Triage's save visibility depends only on the dirty flag.
				Dim isValid As Boolean = True
				Static wasDirty As Boolean

				' If IsDirty has been set back to False while this method last saw True, the next
				' call makes the form non-modal and restores Enabled everywhere.
				If isDirty <> wasDirty Then

					wasDirty = isDirty

					'set screen isModal flag
					App.MainForm.IsModal = isDirty

					Dim screenModalPermissionType As Security.PermissionType
					If isDirty Then
						screenModalPermissionType = Security.PermissionType.ReadOnly
					Else
						screenModalPermissionType = Security.PermissionType.Enabled
					End If

					'set screen modal permission type
					App.MainForm.SetNonActiveWindows(screenModalPermissionType)

					'this will update when the control was originally updated as modal but left menu no longer modal
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

					'set set tabs modal permission
					SetScreenTabModalPermissionType("Triage", screenModalPermissionType)

				End If

				If isDirty AndAlso isValid Then
					.TriageSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.TriageSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				If Not isDirty AndAlso .ConfigID.HasValue Then
					.TriageCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				Else
					.TriageCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				End If

			End With

		End Sub

		''' <summary>
		''' ForeignAsset counterpart: the lock excludes the ForeignAsset tab, and the buttons
		''' handled are ForeignAssetSaveButton and ForeignAssetCancelButton.
		''' </summary>
		Public Sub ForeignAsset_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				' No validation step, so isValid remains True for this tab.
				Dim isValid As Boolean = True
				Static wasDirty As Boolean

				If isDirty <> wasDirty Then

					wasDirty = isDirty

					'set screen isModal flag
					App.MainForm.IsModal = isDirty

					Dim screenModalPermissionType As Security.PermissionType
					If isDirty Then
						screenModalPermissionType = Security.PermissionType.ReadOnly
					Else
						screenModalPermissionType = Security.PermissionType.Enabled
					End If

					'set screen modal permission type
					App.MainForm.SetNonActiveWindows(screenModalPermissionType)

					'this will update when the control was originally updated as modal but left menu no longer modal
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

					'set set tabs modal permission
					SetScreenTabModalPermissionType("ForeignAsset", screenModalPermissionType)

				End If

				' With isValid fixed at True, the save button is Enabled exactly when IsDirty is
				' True.
				If isDirty AndAlso isValid Then
					.ForeignAssetSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.ForeignAssetSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				If Not isDirty AndAlso .ConfigID.HasValue Then
					.ForeignAssetCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				Else
					.ForeignAssetCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				End If

			End With

		End Sub

		''' <summary>
		''' Repatriation counterpart, reached from the five Repatriation-group text handlers.
		''' </summary>
		Public Sub Repatriation_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True
				' This method's own static copy. A dirty transition already seen by another tab's
				' refresh method does not update this value.
				Static wasDirty As Boolean

				If isDirty <> wasDirty Then

					wasDirty = isDirty

					'set screen isModal flag
					App.MainForm.IsModal = isDirty

					Dim screenModalPermissionType As Security.PermissionType
					If isDirty Then
						screenModalPermissionType = Security.PermissionType.ReadOnly
					Else
						screenModalPermissionType = Security.PermissionType.Enabled
					End If

					'set screen modal permission type
					App.MainForm.SetNonActiveWindows(screenModalPermissionType)

					'this will update when the control was originally updated as modal but left menu no longer modal
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

					'set set tabs modal permission
					SetScreenTabModalPermissionType("Repatriation", screenModalPermissionType)

				End If

				If isDirty AndAlso isValid Then
					.RepatriationSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.RepatriationSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				' When ConfigID has no value, Cancel stays Enabled whether or not the form is
				' dirty.
				If Not isDirty AndAlso .ConfigID.HasValue Then
					.RepatriationCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				Else
					.RepatriationCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				End If

			End With

		End Sub

		''' <summary>
		''' DestructionCertificate counterpart, following the same transition-then-buttons order.
		''' </summary>
		Public Sub DestructionCertificate_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True
				Static wasDirty As Boolean

				' The lock block runs at most once per change of the dirty flag as seen by this
				' method.
				If isDirty <> wasDirty Then

					wasDirty = isDirty

					'set screen isModal flag
					App.MainForm.IsModal = isDirty

					Dim screenModalPermissionType As Security.PermissionType
					If isDirty Then
						screenModalPermissionType = Security.PermissionType.ReadOnly
					Else
						screenModalPermissionType = Security.PermissionType.Enabled
					End If

					'set screen modal permission type
					App.MainForm.SetNonActiveWindows(screenModalPermissionType)

					'this will update when the control was originally updated as modal but left menu no longer modal
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

					'set set tabs modal permission
					SetScreenTabModalPermissionType("DestructionCertificate", screenModalPermissionType)

				End If

				' Save is Enabled only while dirty, since isValid cannot become False here.
				If isDirty AndAlso isValid Then
					.DestructionCertificateSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.DestructionCertificateSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				If Not isDirty AndAlso .ConfigID.HasValue Then
					.DestructionCertificateCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				Else
					.DestructionCertificateCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				End If

			End With

		End Sub

		''' <summary>
		''' InvoiceAndStatement counterpart, shared by the eight invoice and statement text
		''' handlers.
		''' </summary>
		Public Sub InvoiceAndStatement_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True
				Static wasDirty As Boolean

				' Many edits in a row cost one lock update, on the first of them.
				If isDirty <> wasDirty Then

					wasDirty = isDirty

					'set screen isModal flag
					App.MainForm.IsModal = isDirty

					Dim screenModalPermissionType As Security.PermissionType
					If isDirty Then
						screenModalPermissionType = Security.PermissionType.ReadOnly
					Else
						screenModalPermissionType = Security.PermissionType.Enabled
					End If

					'set screen modal permission type
					App.MainForm.SetNonActiveWindows(screenModalPermissionType)

					'this will update when the control was originally updated as modal but left menu no longer modal
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

					'set set tabs modal permission
					SetScreenTabModalPermissionType("InvoiceAndStatement", screenModalPermissionType)

				End If

				' The save button flips between Enabled and Hidden with the dirty flag only.
				If isDirty AndAlso isValid Then
					.InvoiceAndStatementSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.InvoiceAndStatementSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				If Not isDirty AndAlso .ConfigID.HasValue Then
					.InvoiceAndStatementCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				Else
					.InvoiceAndStatementCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				End If

			End With

		End Sub

		''' <summary>
		''' ByBoxErrorEmailAddresses counterpart, reached from its three text handlers.
		''' </summary>
		Public Sub ByBoxErrorEmailAddresses_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True
				Static wasDirty As Boolean

				' The same transition check as the other tabs, against this method's own
				' remembered value.
				If isDirty <> wasDirty Then

					wasDirty = isDirty

					'set screen isModal flag
					App.MainForm.IsModal = isDirty

					Dim screenModalPermissionType As Security.PermissionType
					If isDirty Then
						screenModalPermissionType = Security.PermissionType.ReadOnly
					Else
						screenModalPermissionType = Security.PermissionType.Enabled
					End If

					'set screen modal permission type
					App.MainForm.SetNonActiveWindows(screenModalPermissionType)

					'this will update when the control was originally updated as modal but left menu no longer modal
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenModalPermissionType

					'set set tabs modal permission
					SetScreenTabModalPermissionType("ByBoxErrorEmailAddresses", screenModalPermissionType)

				End If

				If isDirty AndAlso isValid Then
					.ByBoxErrorEmailAddressesSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					.ByBoxErrorEmailAddressesSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				' Same cancel rule as the other tabs: Hidden only when the form is clean and
				' ConfigID has a value.
				If Not isDirty AndAlso .ConfigID.HasValue Then
					.ByBoxErrorEmailAddressesCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				Else
					.ByBoxErrorEmailAddressesCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				End If

			End With

		End Sub

		''' <summary>
		''' Applies one modal permission to every tab except the one named, so the active tab stays
		''' usable while the others are locked or released. The name must match a literal exactly;
		''' an unrecognised name applies the permission to all eight tabs.
		''' </summary>
		Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As Security.PermissionType)

			With _cfg.Fields

				' Each tab is tested separately, so every tab except the excluded one is set,
				' regardless of order.
				If excludeScreenTab <> "Main" Then
					.MainTab.ControlPermissions.ModalPermissionType = permissionType
				End If
				If excludeScreenTab <> "Disposal" Then
					.DisposalTab.ControlPermissions.ModalPermissionType = permissionType
				End If
				If excludeScreenTab <> "Triage" Then
					.TriageTab.ControlPermissions.ModalPermissionType = permissionType
				End If
				If excludeScreenTab <> "ForeignAsset" Then
					.ForeignAssetTab.ControlPermissions.ModalPermissionType = permissionType
				End If
				If excludeScreenTab <> "Repatriation" Then
					.RepatriationTab.ControlPermissions.ModalPermissionType = permissionType
				End If
				If excludeScreenTab <> "DestructionCertificate" Then
					.DestructionCertificateTab.ControlPermissions.ModalPermissionType = permissionType
				End If
				If excludeScreenTab <> "InvoiceAndStatement" Then
					.InvoiceAndStatementTab.ControlPermissions.ModalPermissionType = permissionType
				End If
				If excludeScreenTab <> "ByBoxErrorEmailAddresses" Then
					.ByBoxErrorEmailAddressesTab.ControlPermissions.ModalPermissionType = permissionType
				End If

			End With

		End Sub


		''' <summary>
		''' Main is valid exactly when ConfigID has a value, so a configuration without one never
		''' counts as valid. Only Main_RefreshControlPermissions uses this result.
		''' </summary>
		Public Function Main_IsValid() As Boolean

			If Not _cfg.Fields.ConfigID.HasValue Then
				Return False
			Else
				Return True
			End If

		End Function


		''' <summary>
		''' Builds a State from ConfigID. The first argument is True when ConfigID has no value and
		''' the second when it has one, so exactly one of them is True. RefreshState then reads the
		''' Add member of the result.
		''' </summary>
		Protected Function GetState() As State

			With _cfg.Fields
				Return New State(Not .ConfigID.HasValue,
								 .ConfigID.HasValue)
			End With

		End Function

		''' <summary>
		''' Recomputes the state and reapplies permissions to all tabs in three passes. It resets
		''' every tab and the selected tab's save button, hides the seven non-Main tabs while
		''' adding, and then applies. The reset comes first, so the Add rules act on fresh
		''' permissions, and the apply pass comes last, so it pushes their final values.
		''' </summary>
		Public Sub RefreshState()

			Try

				With _cfg.Fields


					' Computed before anything else because every Add check below reads it.
					_currentState = GetState()

					'reset main tab
					.MainTab.ControlPermissions.ResetState()


					'reset disposal tab
					.DisposalTab.ControlPermissions.ResetState()


					'reset triage tab
					.TriageTab.ControlPermissions.ResetState()


					'reset foreignasset tab
					.ForeignAssetTab.ControlPermissions.ResetState()


					'reset repatriation tab
					.RepatriationTab.ControlPermissions.ResetState()


					'reset destructioncertificate tab
					.DestructionCertificateTab.ControlPermissions.ResetState()


					'reset invoiceandstatement tab
					.InvoiceAndStatementTab.ControlPermissions.ResetState()


					'reset byboxerroremailaddresses tab
					.ByBoxErrorEmailAddressesTab.ControlPermissions.ResetState()


					'reset Disposal tab controls and Set permission

					If .Tabs.SelectedTab = .DisposalTab.Name Then
						' The selected tab's save button is reset alongside the tab. Main has no
						' such block, so this method never resets the Main save button.
						. _
					   DisposalTab.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .DisposalTab.Name Then
						.DisposalSaveButton.ControlPermissions.ResetState()
					End If


					'reset Triage tab controls and Set permission

					If .Tabs.SelectedTab = .TriageTab.Name Then
						. _
					   TriageTab.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .TriageTab.Name Then
						.TriageSaveButton.ControlPermissions.ResetState()
					End If


					'reset ForeignAsset tab controls and Set permission

					If .Tabs.SelectedTab = .ForeignAssetTab.Name Then
						. _
					   ForeignAssetTab.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .ForeignAssetTab.Name Then
						.ForeignAssetSaveButton.ControlPermissions.ResetState()
					End If


					'reset Repatriation tab controls and Set permission

					If .Tabs.SelectedTab = .RepatriationTab.Name Then
						. _
					   RepatriationTab.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .RepatriationTab.Name Then
						.RepatriationSaveButton.ControlPermissions.ResetState()
					End If


					'reset DestructionCertificate tab controls and Set permission

					If .Tabs.SelectedTab = .DestructionCertificateTab.Name Then
						. _
					   DestructionCertificateTab.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .DestructionCertificateTab.Name Then
						.DestructionCertificateSaveButton.ControlPermissions.ResetState()
					End If


					'reset InvoiceAndStatement tab controls and Set permission

					If .Tabs.SelectedTab = .InvoiceAndStatementTab.Name Then
						. _
					   InvoiceAndStatementTab.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .InvoiceAndStatementTab.Name Then
						.InvoiceAndStatementSaveButton.ControlPermissions.ResetState()
					End If


					'reset ByBoxErrorEmailAddresses tab controls and Set permission

					If .Tabs.SelectedTab = .ByBoxErrorEmailAddressesTab.Name Then
						. _
					   ByBoxErrorEmailAddressesTab.ControlPermissions.ResetState()
					End If

					If .Tabs.SelectedTab = .ByBoxErrorEmailAddressesTab.Name Then
						.ByBoxErrorEmailAddressesSaveButton.ControlPermissions.ResetState()
					End If

					' In add state each non-Main tab is hidden. If that tab is selected,
					' SelectDefaultTab moves away from it, and its save button is hidden only if
					' the selection did not move. For example, adding while Disposal is selected
					' hides Disposal and switches tabs; if the selection moved, the second check
					' fails and DisposalSaveButton is left as reset.
					If _currentState.Add Then
						.DisposalTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
						If .Tabs.SelectedTab = .DisposalTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
						If .Tabs.SelectedTab = .DisposalTab.Name Then
							.DisposalSaveButton.ControlPermissions.StatePermissionType = _
					  Security.PermissionType.Hidden
						End If

					End If

					' The same three steps for Triage. The seven Add blocks run in sequence, so a
					' tab switch made by one block is seen by the checks in the later blocks.
					If _currentState.Add Then
						.TriageTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
						If .Tabs.SelectedTab = .TriageTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
						If .Tabs.SelectedTab = .TriageTab.Name Then
							.TriageSaveButton.ControlPermissions.StatePermissionType = _
					  Security.PermissionType.Hidden
						End If

					End If

					' The same rule for ForeignAsset, checked against the selection as left by the
					' blocks above.
					If _currentState.Add Then
						.ForeignAssetTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
						If .Tabs.SelectedTab = .ForeignAssetTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
						If .Tabs.SelectedTab = .ForeignAssetTab.Name Then
							.ForeignAssetSaveButton.ControlPermissions.StatePermissionType = _
					  Security.PermissionType.Hidden
						End If

					End If

					' The same rule for Repatriation.
					If _currentState.Add Then
						.RepatriationTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
						If .Tabs.SelectedTab = .RepatriationTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
						If .Tabs.SelectedTab = .RepatriationTab.Name Then
							.RepatriationSaveButton.ControlPermissions.StatePermissionType = _
					  Security.PermissionType.Hidden
						End If

					End If

					' The same rule for DestructionCertificate.
					If _currentState.Add Then
						.DestructionCertificateTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
						If .Tabs.SelectedTab = .DestructionCertificateTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
						If .Tabs.SelectedTab = .DestructionCertificateTab.Name Then
							.DestructionCertificateSaveButton.ControlPermissions.StatePermissionType _
					  = Security.PermissionType.Hidden
						End If

					End If

					' The same rule for InvoiceAndStatement.
					If _currentState.Add Then
						.InvoiceAndStatementTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
						If .Tabs.SelectedTab = .InvoiceAndStatementTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
						If .Tabs.SelectedTab = .InvoiceAndStatementTab.Name Then
							.InvoiceAndStatementSaveButton.ControlPermissions.StatePermissionType _
					  = Security.PermissionType.Hidden
						End If

					End If

					' The same rule for ByBoxErrorEmailAddresses, the last of the seven hidden in
					' add state.
					If _currentState.Add Then
						.ByBoxErrorEmailAddressesTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
						If .Tabs.SelectedTab = .ByBoxErrorEmailAddressesTab.Name Then
							.Tabs.SelectDefaultTab(False)
						End If
						If .Tabs.SelectedTab = .ByBoxErrorEmailAddressesTab.Name Then
							.ByBoxErrorEmailAddressesSaveButton.ControlPermissions.StatePermissionType _
					  = Security.PermissionType.Hidden
						End If

					End If

					' Apply runs on all eight tabs, hidden or not, so reset and state permissions
					' reach the controls.
					.MainTab.ControlPermissions.ApplyPermissionType()
					.DisposalTab.ControlPermissions.ApplyPermissionType()
					.TriageTab.ControlPermissions.ApplyPermissionType()
					.ForeignAssetTab.ControlPermissions.ApplyPermissionType()
					.RepatriationTab.ControlPermissions.ApplyPermissionType()
					.DestructionCertificateTab.ControlPermissions.ApplyPermissionType()
					.InvoiceAndStatementTab.ControlPermissions.ApplyPermissionType()
					.ByBoxErrorEmailAddressesTab.ControlPermissions.ApplyPermissionType()

					' As in the reset pass, only the selected tab has its tab and save button
					' applied here; after a SelectDefaultTab switch, that is the newly selected
					' tab.
					If .Tabs.SelectedTab = .DisposalTab.Name Then
						. _
					   DisposalTab.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .DisposalTab.Name Then
						.DisposalSaveButton.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .TriageTab.Name Then
						. _
					   TriageTab.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .TriageTab.Name Then
						.TriageSaveButton.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .ForeignAssetTab.Name Then
						. _
					   ForeignAssetTab.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .ForeignAssetTab.Name Then
						.ForeignAssetSaveButton.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .RepatriationTab.Name Then
						. _
					   RepatriationTab.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .RepatriationTab.Name Then
						.RepatriationSaveButton.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .DestructionCertificateTab.Name Then
						. _
					   DestructionCertificateTab.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .DestructionCertificateTab.Name Then
						.DestructionCertificateSaveButton.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .InvoiceAndStatementTab.Name Then
						. _
					   InvoiceAndStatementTab.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .InvoiceAndStatementTab.Name Then
						.InvoiceAndStatementSaveButton.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .ByBoxErrorEmailAddressesTab.Name Then
						. _
					   ByBoxErrorEmailAddressesTab.ControlPermissions.ApplyPermissionType()
					End If
					If .Tabs.SelectedTab = .ByBoxErrorEmailAddressesTab.Name Then
						.ByBoxErrorEmailAddressesSaveButton.ControlPermissions.ApplyPermissionType()
					End If
				End With


			Catch ex As Common.Structures.ScreenDataException

				' Same ScreenDataException handling as in the other handlers, keeping the
				' parameter and user message text.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				' Any other failure while reapplying permissions also aborts the screen.
				_cfg.SetAbortAndClose(ex)

			Finally

				' The critical-error path runs only when the abort flag is set.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

		''' <summary>
		''' Saves the Main tab in two stages. Main_PreSave runs only if the save button is currently
		''' Enabled, and Main_Save runs only if PreSave returns True. The screen is refreshed only
		''' after a successful save; a False from either stage skips the refresh.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As System.Object, _
								   e As System.EventArgs)

			' Starts True and is never reassigned, so the test below reduces to Main_Save's
			' result; And evaluates both operands, but isSuccess is only a local value.
			Dim isSuccess As Boolean = True

			' AndAlso keeps PreSave from running when the button is not Enabled. That check covers
			' the Alt+S path and any other direct call as well as real clicks.
			If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
			 _cfg.DataBinder.Main_PreSave() Then

				' A True result triggers Configuration.Refresh, the same reload used when the tab
				' changes.
				If _cfg.DataBinder.Main_Save() And isSuccess Then
					_cfg.Refresh()
				End If

			End If

		End Sub

		''' <summary>
		''' Disposal save, with the same guard, PreSave, Save and Refresh sequence as the Main save
		''' handler.
		''' </summary>
		Public Sub DisposalSaveButton_Click(sender As System.Object, _
								   e As System.EventArgs)

			Dim isSuccess As Boolean = True

			If _cfg.Fields.DisposalSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
			 _cfg.DataBinder.Disposal_PreSave() Then

				' Refresh runs only when Disposal_Save returns True.
				If _cfg.DataBinder.Disposal_Save() And isSuccess Then
					_cfg.Refresh()
				End If

			End If

		End Sub

		''' <summary>
		''' Triage save, with the same three-stage sequence.
		''' </summary>
		Public Sub TriageSaveButton_Click(sender As System.Object, _
								   e As System.EventArgs)

			Dim isSuccess As Boolean = True

			If _cfg.Fields.TriageSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
			 _cfg.DataBinder.Triage_PreSave() Then

				' A False from Triage_Save leaves the screen as it is, with no refresh.
				If _cfg.DataBinder.Triage_Save() And isSuccess Then
					_cfg.Refresh()
				End If

			End If

		End Sub

		''' <summary>
		''' ForeignAsset save, with the same sequence.
		''' </summary>
		Public Sub ForeignAssetSaveButton_Click(sender As System.Object, _
								   e As System.EventArgs)

			Dim isSuccess As Boolean = True

			If _cfg.Fields.ForeignAssetSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
			 _cfg.DataBinder.ForeignAsset_PreSave() Then

				' Reloads only after a successful ForeignAsset_Save.
				If _cfg.DataBinder.ForeignAsset_Save() And isSuccess Then
					_cfg.Refresh()
				End If

			End If

		End Sub

		''' <summary>
		''' Repatriation save, with the same sequence.
		''' </summary>
		Public Sub RepatriationSaveButton_Click(sender As System.Object, _
								   e As System.EventArgs)

			Dim isSuccess As Boolean = True

			If _cfg.Fields.RepatriationSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
			 _cfg.DataBinder.Repatriation_PreSave() Then

				' Reloads only after a successful Repatriation_Save.
				If _cfg.DataBinder.Repatriation_Save() And isSuccess Then
					_cfg.Refresh()
				End If

			End If

		End Sub

		''' <summary>
		''' DestructionCertificate save, with the same sequence.
		''' </summary>
		Public Sub DestructionCertificateSaveButton_Click(sender As System.Object, _
								   e As System.EventArgs)

			Dim isSuccess As Boolean = True

			If _cfg.Fields.DestructionCertificateSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
			 _cfg.DataBinder.DestructionCertificate_PreSave() Then

				' Reloads only after a successful DestructionCertificate_Save.
				If _cfg.DataBinder.DestructionCertificate_Save() And isSuccess Then
					_cfg.Refresh()
				End If

			End If

		End Sub

		''' <summary>
		''' InvoiceAndStatement save, with the same sequence.
		''' </summary>
		Public Sub InvoiceAndStatementSaveButton_Click(sender As System.Object, _
								   e As System.EventArgs)

			Dim isSuccess As Boolean = True

			If _cfg.Fields.InvoiceAndStatementSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
			 _cfg.DataBinder.InvoiceAndStatement_PreSave() Then

				' Reloads only after a successful InvoiceAndStatement_Save.
				If _cfg.DataBinder.InvoiceAndStatement_Save() And isSuccess Then
					_cfg.Refresh()
				End If

			End If

		End Sub

		''' <summary>
		''' ByBoxErrorEmailAddresses save, with the same sequence.
		''' </summary>
		Public Sub ByBoxErrorEmailAddressesSaveButton_Click(sender As System.Object, _
								   e As System.EventArgs)

			Dim isSuccess As Boolean = True

			If _cfg.Fields.ByBoxErrorEmailAddressesSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _
			 _cfg.DataBinder.ByBoxErrorEmailAddresses_PreSave() Then

				' Reloads only after a successful ByBoxErrorEmailAddresses_Save.
				If _cfg.DataBinder.ByBoxErrorEmailAddresses_Save() And isSuccess Then
					_cfg.Refresh()
				End If

			End If

		End Sub


		''' <summary>
		''' Shared by all eight cancel buttons and by Alt+C. With no ConfigID it discards the edits:
		''' it clears the dirty flag, releases the modal lock through the Main refresh and closes
		''' the screen. With a ConfigID it reloads through Refresh instead.
		''' </summary>
		Public Sub CancelButton_Click(sender As System.Object, _
								   e As System.EventArgs)


			'if add state
			If Not _cfg.Fields.ConfigID.HasValue Then

				' Cleared before the refresh, so the refresh sees a clean form and, if it last saw
				' True, releases the modal lock before the screen closes.
				_cfg.DataBinder.IsDirty = False
				' Only Main's refresh is called, whichever tab is selected. Its own wasDirty
				' decides whether the unlock block runs.
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ExtendedWithEsc)
				' Closing comes last, so the permission changes above are applied before the
				' screen is closed.
				MainForm.CloseScreen(_cfg)

			Else
				' For a record with a ConfigID, Refresh reloads the screen; the dirty flag is not
				' cleared directly here.
				_cfg.Refresh()
			End If

		End Sub


	End Class

End Namespace
