' Carries two Boolean flags through the ISpawnParameters interface, and each new instance starts
' with both set to False until a caller sets them.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLoad.List
	Public Class SpawnParameters
		Implements ISpawnParameters
#Region "Backing_Variables"
#End Region
#Region "Constructors"
		Public Sub New()
			HasSpawnCallValue = False
			HasVisibleFilterSpawnCallValue = False
		End Sub
#End Region
#Region "Properties and_or_Methods"
		''' <summary>
		''' Callers that hold only ISpawnParameters read and set these same values.
		''' </summary>
		Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region
	End Class
End Namespace
