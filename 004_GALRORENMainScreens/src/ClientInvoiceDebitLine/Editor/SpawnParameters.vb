' Carries the invoice and debit line IDs passed when the editor is opened, and records whether any
' was supplied.
Namespace ClientInvoiceDebitLine.Editor
Public Class SpawnParameters
	Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ClientInvoiceDebitLineID As Integer? = Nothing
	''' <summary>
	''' Assigning a non-Nothing ID to either property sets HasSpawnCallValue to True. Assigning
	''' Nothing later leaves the flag True, and neither setter changes
	''' HasVisibleFilterSpawnCallValue.
	''' </summary>
	Public Property ClientInvoiceDebitLineID As Integer?
		Get
			Return _ClientInvoiceDebitLineID
		End Get
		Set(ByVal value As Integer?)
			_ClientInvoiceDebitLineID = value
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property

	Private _ClientInvoiceID As Integer? = Nothing
	Public Property ClientInvoiceID As Integer?
		Get
			Return _ClientInvoiceID
		End Get
		Set(ByVal value As Integer?)
			_ClientInvoiceID = value
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property

End Class
End Namespace
