' Holds the DBUserID filter for one cached result and exposes it as the single input parameter
' that API.Get sends to the stored procedure.
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUser_ForcedLogOut
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem


  Public Property DBUserID As Integer?


  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID)
      }
    End Get
  End Property

  ''' <summary>
  ''' Copies the SQLParameters entries into a new list that callers can extend.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(ByVal DBUserID As Integer?)
    Me.DBUserID = DBUserID
  End Sub


End Class
End Namespace
