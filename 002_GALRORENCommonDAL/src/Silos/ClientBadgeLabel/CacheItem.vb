Namespace Silos.ClientBadgeLabel
''' <summary>
'''    ClientBadgeLabel search CacheItem
''' </summary>
''' <remarks>
''' 
''' </remarks>
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"
	''' <summary>
	''' ClientID
	''' </summary>
	''' <remarks>
	''' </remarks>
	Public Property ClientID As Integer? 

	''' <summary>
	''' Each read builds a fresh list and parameter, so each SqlCommand gets its own SqlParameter;
	''' one instance cannot belong to two parameter collections.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
				GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
			}
		End Get
	End Property

	''' <summary>
	''' Combines custom parameters and standard SQLParameters
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			' Returns a new list, so callers can add to it without touching SQLParameters.
			Dim ret As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			ret.AddRange(SQLParameters)
			Return ret
		End Get
	End Property

	''' <summary>
	''' Constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()

	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New(ClientID As Integer?)
		Me.ClientID = ClientID
	End Sub
#End Region

End Class
End Namespace
