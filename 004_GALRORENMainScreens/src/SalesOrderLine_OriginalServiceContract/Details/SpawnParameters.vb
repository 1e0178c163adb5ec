' Carries the optional values passed when this details screen is spawned and records whether any
' were supplied. Setting either nullable ID to a value raises both flags. Setting Nothing stores
' it but leaves the flags unchanged, so a flag that is True stays True.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Security
Imports RalnoRo.WinForms


Namespace SalesOrderLine_OriginalServiceContract.Details
	Public Class SpawnParameters
		Implements Interfaces.ISpawnParameters


		''' <summary>
		''' Both flags start False, so a new instance reports no spawn values until a setter
		''' receives a non-Nothing value.
		''' </summary>
		Public Sub New()
			HasSpawnCallValue = False
			HasVisibleFilterSpawnCallValue = False
			'Initialise one for each Object property
			_ConsignmentClientID = Nothing

			_SalesOrderID = Nothing
		End Sub

		Public Property HasSpawnCallValue As Boolean Implements Interfaces.ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _ConsignmentClientID As Integer?
		Public Property ConsignmentClientID() As Integer?
			Get
				Return Me._ConsignmentClientID
			End Get
			Set(ByVal val As Integer?)
				Me._ConsignmentClientID = val
				If Not val Is Nothing Then
					HasSpawnCallValue = True
				End If
				If Not val Is Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set

		End Property

		Private _SalesOrderID As Integer?
		Public Property SalesOrderID() As Integer?
			Get
				Return Me._SalesOrderID
			End Get
			Set(ByVal val As Integer?)
				Me._SalesOrderID = val
				' For example, setting SalesOrderID to 5 and then to Nothing leaves
				' HasSpawnCallValue True while the getter returns Nothing.
				If Not val Is Nothing Then
					HasSpawnCallValue = True
				End If
				If Not val Is Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set

		End Property

	End Class

End Namespace
