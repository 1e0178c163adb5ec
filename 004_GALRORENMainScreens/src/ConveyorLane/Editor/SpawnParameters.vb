' Carries the lane ID passed to the conveyor lane editor. Assigning a non-null ID sets
' HasSpawnCallValue, which otherwise stays False.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Interfaces
Namespace ConveyorLane.Editor
	Public Class SpawnParameters
		Implements ISpawnParameters
		
		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
		
		Private _ConveyorLaneID As Integer? = Nothing
		Public Property ConveyorLaneID As Integer?
			Get
				Return _ConveyorLaneID
			End Get
			Set(value As Integer?)
				_ConveyorLaneID = value
				' The flag is only ever raised, so assigning Nothing afterwards leaves
				' HasSpawnCallValue True.
				If Not value Is Nothing Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property
    End Class
End Namespace
