' Implements ISpawnParameters for this list screen as two independent Boolean flags. Both start
' False, and the class adds no logic of its own.
Imports RalnoRo.WinForms.Interfaces

Namespace AssetServiceItem_CodeAndFailure.List
Public Class SpawnParameters
	Implements ISpawnParameters

#Region " DATA VARIABLES "

	''' <summary>
	''' Stays False unless a caller sets it through the property below.
	''' </summary>
	Private _HasSpawnCallValue As Boolean = False
	Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
		Get
			Return _HasSpawnCallValue
		End Get
		Set(value As Boolean)
			_HasSpawnCallValue = value
		End Set
	End Property

	''' <summary>
	''' Independent of HasSpawnCallValue, since neither setter changes the other flag.
	''' </summary>
	Private _HasVisibleFilterSpawnCallValue As Boolean = False
	Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
		Get
			Return _HasVisibleFilterSpawnCallValue
		End Get
		Set(value As Boolean)
			_HasVisibleFilterSpawnCallValue = value
		End Set
	End Property

#End Region

End Class
End Namespace
