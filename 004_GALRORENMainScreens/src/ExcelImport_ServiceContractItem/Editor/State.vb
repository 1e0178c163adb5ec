' Immutable pair of flags built by BusinessLogic.GetState: Add is true when no service contract ID
' is set and Edit when one is, so exactly one holds.
Namespace ExcelImport_ServiceContractItem.Editor
	Public Structure State
		Private _Add As Boolean
		Private _Edit As Boolean

#Region "Constructor"
		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
			_Add = Add
			_Edit = Edit
		End Sub

#End Region

#Region "Internal"

		Public ReadOnly Property Add As Boolean
			Get
				Return _Add
			End Get
		End Property

		Public ReadOnly Property Edit As Boolean
			Get
				Return _Edit
			End Get
		End Property


#End Region

	End Structure
End Namespace
