' Holds the DispatchOrderID filter for one cached result and converts it into the procedure's only
' input parameter; ProcName, MasterData and the remaining state are inherited from
' Framework.CacheItem.
Imports Microsoft.Data

Namespace Silos.UndoDispatchApproval_ValidImport
	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property DispatchOrderID As Integer?

#Region " General Component - not replicated across procs "

		''' <summary>
		''' Returns a newly built list and parameter on each read, so no two commands share
		''' parameter objects.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From
					{
						Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID)
					}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim results As New List(Of SqlClient.SqlParameter)
				results.AddRange(SQLParameters)
				Return results
			End Get
		End Property

#End Region

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(DispatchOrderID As Integer?)
			Me.DispatchOrderID = DispatchOrderID
		End Sub

	End Class
End Namespace
