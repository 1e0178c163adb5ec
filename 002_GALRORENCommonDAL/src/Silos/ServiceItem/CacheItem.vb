' Adds ServiceItemID, the only key usp_GetServiceItem takes, to the framework cache item and turns
' it into the parameter list that API.Get sends. Each read of SQLParameters builds new
' SqlParameter objects, so two reads never share one.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common

Namespace Silos.ServiceItem
Public Class CacheItem
  Inherits DAL.Framework.CacheItem

#Region "Properties"
  Public Property ServiceItemID As Integer?
#End Region

#Region "SQL Parameters"

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim Parameters As New List(Of SqlParameter)

      Parameters.Add(ParameterHelper.CreateParameter("ServiceItemID", System.Data.SqlDbType.Int, ParameterDirection.Input, ServiceItemID))

      Return Parameters
    End Get
  End Property

#End Region

#Region "Linq Parameters"
  ''' <summary>
  ''' Holds a separate, freshly built copy of the same parameters.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get

      Dim p As New List(Of SqlParameter)
      p.AddRange(SQLParameters)

      Return p
    End Get
  End Property

#End Region

#Region "New"

  ''' <summary>
  ''' Leaves ServiceItemID as Nothing.
  ''' </summary>
  Sub New()

  End Sub

  Sub New(ServiceItemID As Integer?)
    Me.ServiceItemID = ServiceItemID
  End Sub

#End Region

End Class
End Namespace
