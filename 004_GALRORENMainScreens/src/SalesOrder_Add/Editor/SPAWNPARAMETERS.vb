' Carries the values a caller passes when it opens the sales order add screen, and flags that such
' values were given. Setting any of the three values to something other than Nothing raises
' HasSpawnCallValue. Setting a value back to Nothing never lowers the flag, so it means a value
' was supplied at some point.
Namespace SalesOrder_Add.Editor

	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		''' <summary>
		''' No setter in this class changes this flag, so it stays False unless it is set through
		''' the interface.
		''' </summary>
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _ConsignmentClientID As Integer? = Nothing
		Public Property ConsignmentClientID As Integer?
			Get
				Return _ConsignmentClientID
			End Get
			Set(value As Integer?)
				_ConsignmentClientID = value
				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _InvalidAssetCount As Integer? = Nothing
		Public Property InvalidAssetCount As Integer?
			Get
				Return _InvalidAssetCount
			End Get
			Set(value As Integer?)
				_InvalidAssetCount = value
				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _SalesOrderTypeID As Integer? = Nothing
		Public Property SalesOrderTypeID As Integer?
			Get
				Return _SalesOrderTypeID
			End Get
			Set(value As Integer?)
				_SalesOrderTypeID = value
				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

	End Class

End Namespace
