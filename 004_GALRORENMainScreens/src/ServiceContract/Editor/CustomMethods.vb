' Holds screen-specific reactions invoked by BusinessLogic. Each method returns an
' ICustomMethodResult that the caller turns into an abort or a message.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures

Namespace ServiceContract.Editor
	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function ServiceTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
			With _cfg.Fields

				' StoreAfterDays becomes 0 when the selected service type row has the storage or
				' quarantine flag set. It becomes Nothing otherwise, including when nothing is
				' selected. The method always returns success.
				If .ServiceTypeIDComboBox.SelectedValue IsNot Nothing Then

					If .ServiceTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ServiceType.Fields.ISSTORAGE) OrElse .ServiceTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ServiceType.Fields.ISQUARANTINE) Then
						.StoreAfterDays = 0
					Else
						.StoreAfterDays = Nothing
					End If

				Else
					.StoreAfterDays = Nothing
				End If

			End With

			Return New CustomMethodSuccess
		End Function
	End Class
End Namespace
