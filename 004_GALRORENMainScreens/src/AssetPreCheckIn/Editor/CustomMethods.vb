' Custom hooks for the asset pre-check-in editor. PostInitialise wires Enter-key handling: Enter
' in the tracking code box acts as a tab press, and Enter in the return reason combo box saves,
' but only when data has changed. ScreenClosed cancels when no AssetPreCheckInID exists. Otherwise
' it succeeds, and for a screen opened without a spawn ID it queues the item editor as a dialog
' for the new ID.
Imports RalnoRo
Imports GALROREN.Common
Imports RalnoRo.WinForms.Models
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace AssetPreCheckIn.Editor
	Public Class CustomMethods
		Inherits WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend _isCalcTotalsReq As Boolean

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function PostInitialise() As Structures.ICustomMethodResult
			With _cfg.Fields
				' Removing before adding keeps exactly one subscription if PostInitialise runs
				' again, so one Enter press never fires the handler twice.
				RemoveHandler .TrackingCodeTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
				AddHandler .TrackingCodeTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

				RemoveHandler .ReturnReasonIDComboBox.EnterKeyPressed, AddressOf SaveButtonClick
				AddHandler .ReturnReasonIDComboBox.EnterKeyPressed, AddressOf SaveButtonClick

			End With
			Return New Structures.CustomMethodSuccess
		End Function

		Friend Function ScreenClosed() As Structures.ICustomMethodResult
			If Not _cfg.Fields.AssetPreCheckInID.HasValue Then
				Return New Structures.CustomMethodCancel
			Else
				' No spawn ID means the record was created on this screen, so the follow-up item
				' editor opens with the newly assigned ID.
				If Not _cfg.SpawnParameters.AssetPreCheckInID.HasValue Then
					MainForm.NextScreenNavigation = New NavigationItem With
					{
						.ConfigurationType = GetType(AssetPreCheckInItem.Editor.Configuration),
						.SpawnParameters = New AssetPreCheckInItem.Editor.SpawnParameters With {.AssetPreCheckInID = _cfg.Fields.AssetPreCheckInID},
						.IsDialog = True
						}
				End If
				Return New Structures.CustomMethodSuccess
			End If
		End Function


#Region "Event Handlers"
		''' <summary>
		''' Clicks the main save button only when the DataBinder reports unsaved changes, so Enter
		''' on an unchanged form does nothing.
		''' </summary>
		Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
			With _cfg.Fields
				If _cfg.DataBinder.IsDirty Then
					.MainSaveButton.ButtonControl.PerformClick()
				End If
			End With
		End Sub

#End Region

	End Class

End Namespace
