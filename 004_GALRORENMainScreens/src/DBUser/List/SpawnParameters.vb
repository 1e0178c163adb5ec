Namespace DBUser.List

	''' <summary>
	''' The menu opens the users list with nothing to pass; User Roles' "Users >>" passes the role.
	''' Written after ErrorLog.List's.
	''' </summary>
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _UserRoleID As Integer?
		Public Property UserRoleID As Integer?
			Set(value As Integer?)
				_UserRoleID = value
				If value.HasValue Then
					HasSpawnCallValue = True
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set
			Get
				Return _UserRoleID
			End Get
		End Property

	End Class

End Namespace
