' Carries the DispatchOrderID and LocationID given to the editor when it opens; RefreshControls
' applies them to a new record.
Imports RalnoRo.WinForms.Interfaces

Namespace StockLocation_DispatchPallet.Editor

	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _DispatchOrderID As Integer?
		Public Property DispatchOrderID As Integer?
			Get
				Return _DispatchOrderID
			End Get
			Set(ByVal value As Integer?)
				_DispatchOrderID = value
				' The flag is never reset here. Setting 5 and then Nothing leaves
				' HasSpawnCallValue True.
				If value IsNot Nothing Then HasSpawnCallValue = True
			End Set
		End Property

		Private _LocationID As Integer?
		Public Property LocationID As Integer?
			Get
				Return _LocationID
			End Get
			Set(ByVal value As Integer?)
				_LocationID = value
				' Same rule as DispatchOrderID, so either value being set raises the flag.
				If value IsNot Nothing Then HasSpawnCallValue = True
			End Set
		End Property


	End Class

End Namespace
