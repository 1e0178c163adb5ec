' Holds the contract ID filter for one cached service contract model result and builds the
' stored-procedure parameters from it, on top of the base Framework.CacheItem.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractModel

  ''' <summary>
  ''' A Cache item
  ''' </summary>
  Public Class CacheItem : Inherits Framework.CacheItem
    Public Property ServiceContractID As Integer?

    ''' <summary>
    ''' Built new on each read with the single ServiceContractID input, so each command gets its own
    ''' parameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
        Return params
      End Get
    End Property

    ''' <summary>
    ''' A separate list holding the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    ''' <summary>
    ''' Create a new cache object
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ServiceContractID As Integer?)
      ' Chains to the parameterless constructor so base initialisation runs before the ID is set.
      Me.New()
      Me.ServiceContractID = ServiceContractID
    End Sub
  End Class
End Namespace
