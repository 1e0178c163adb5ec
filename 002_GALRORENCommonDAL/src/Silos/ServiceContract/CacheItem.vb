' Cache entry for a service-contract lookup keyed by one nullable ServiceContractID, which it
' turns into a stored-procedure parameter.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ServiceContract
Public Class CacheItem
  Inherits DAL.Framework.CacheItem
  Public Property ServiceContractID As System.Nullable(Of Integer)

  ''' <summary>
  ''' Builds a new one-element list on every read.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {
       Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID)
       }
    End Get
  End Property

  ''' <summary>
  ''' Copies SQLParameters into a separate list, so changes to the returned list leave SQLParameters
  ''' alone.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(ByVal ServiceContractID As System.Nullable(Of Integer))
    Me.ServiceContractID = ServiceContractID
  End Sub

End Class
End Namespace
