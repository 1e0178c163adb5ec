' Carries the optional values passed when the selector is opened. Each setter raises
' HasSpawnCallValue as soon as a non-null value is assigned. Nothing here ever resets that flag or
' changes HasVisibleFilterSpawnCallValue.
Namespace ClientInvoice.Selector
Public Class SpawnParameters
	Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ClientInvoiceID As Integer? = Nothing
	Private _Main_ClientID As Integer? = Nothing

	Public Property ClientInvoiceID As Integer?
		Get
			Return _ClientInvoiceID
		End Get
		Set(value As Integer?)
			_ClientInvoiceID = value
			' Assigning Nothing after a real value leaves the flag True, because it is only ever
			' set and never cleared.
			If value.HasValue Then
				HasSpawnCallValue = True
			End If
		End Set
	End Property

	Public Property Main_ClientID As Integer?
		Get
			Return _Main_ClientID
		End Get
		Set(value As Integer?)
			_Main_ClientID = value
			If value.HasValue Then
				HasSpawnCallValue = True
			End If
		End Set
	End Property

End Class
End Namespace
