Namespace SalesOrderLine_Destruction.Editor
''' <summary>
''' Carries the values an editor is spawned with, namely a stock location name and flags telling
''' whether spawn values were supplied; assigning a name also sets the first flag.
''' </summary>
Public Class SpawnParameters
	Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	''' <summary>
	''' Nothing in this class sets this flag, so it stays False unless a caller assigns it.
	''' </summary>
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _StockCageStockLocationName As String = Nothing
	Public Property StockCageStockLocationName As String
		Get
			Return _StockCageStockLocationName
		End Get
		Set(value As String)
			_StockCageStockLocationName = value
			' A non-Nothing value turns HasSpawnCallValue on, but setting Nothing later never
			' turns it back off.
			If value IsNot Nothing Then
				HasSpawnCallValue = True
			End If
		End Set
	End Property

End Class
End Namespace
