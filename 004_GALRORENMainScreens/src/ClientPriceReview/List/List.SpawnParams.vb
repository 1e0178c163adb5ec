' Carries the optional client ID passed when spawning the price review list, turning on both spawn
' flags once a client is supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientPriceReview.List
	''' <summary>  
	''' SpawnParameters Class  
	''' </summary>  
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Sub New()
			Me.HasSpawnCallValue = False
			Me.HasVisibleFilterSpawnCallValue = False
			Me._ClientID = Nothing
		End Sub


		Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _ClientID As Integer?   'can be left null for no spawn call value.
		Public Property ClientID As Integer?
			Get
				Return Me._ClientID
			End Get
			Set(value As Integer?)
				Me._ClientID = value
				' The flags are only ever set here and never cleared, so assigning Nothing after a
				' real ID keeps both flags True.
				If value.HasValue Then
					Me.HasSpawnCallValue = True
				End If
				If value.HasValue Then
					Me.HasVisibleFilterSpawnCallValue = True
				End If
			End Set
		End Property

	End Class
End Namespace
