' Carries the values a caller passes when opening the editor. Giving PickListID a number also
' turns on HasSpawnCallValue.
Imports RalnoRo.WinForms.Interfaces

Namespace PickListItem_Received.Editor
	Public Class SpawnParameters
		Implements ISpawnParameters

#Region "Properties"

		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _PickListID As Integer? = Nothing
		Public Property PickListID As Integer?
			Get
				Return _PickListID
			End Get
			Set(value As Integer?)
				_PickListID = value
				' The flag is only ever set here, never cleared, so assigning Nothing later leaves
				' it True.
				If value.HasValue Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property
#End Region

	End Class
End Namespace
