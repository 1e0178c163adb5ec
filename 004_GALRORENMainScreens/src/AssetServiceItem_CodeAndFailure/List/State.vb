Namespace AssetServiceItem_CodeAndFailure.List


	Public Structure State

#Region " New Class Level State "

		''' <summary>
		''' This is set only through the constructor, and a default State leaves it False.
		''' </summary>
		Public ReadOnly Property HasNoGridData As Boolean

		''' <summary>
		''' Override the state of the screen's current state showing Has No Data.
		''' Build a New class level state ready
		''' </summary>
		Public Sub New(ByVal [HasNoGridData] As Boolean)

			Me.HasNoGridData = [HasNoGridData]

		End Sub

#End Region

	End Structure


End Namespace
