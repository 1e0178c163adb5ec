Namespace Silos.ClientInvoiceCreditLine
''' <summary>
'''    ClientInvoiceCreditLine search CacheItem
''' </summary>
''' <remarks>
''' 
''' </remarks>
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"
	''' <summary>
	''' Unique Identifier of a credit line
	''' </summary>
	''' <remarks>
	''' </remarks>
	Public Property ClientInvoiceCreditLineID As Integer? 

	''' <summary>
	''' Built anew on each read. Get reads it twice, so requestItem.Parameters and the command hold
	''' separate SqlParameter instances.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
				GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceCreditLineID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceCreditLineID)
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
	Public Sub New(ClientInvoiceCreditLineID As Integer?)
		' Get passes its optional ID here, so a Nothing ID is stored as Nothing and sent as the
		' parameter value.
		Me.ClientInvoiceCreditLineID = ClientInvoiceCreditLineID
	End Sub
#End Region

End Class
End Namespace
