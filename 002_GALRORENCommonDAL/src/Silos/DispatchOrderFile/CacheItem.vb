' Holds the key for one cached dispatch order file lookup and turns that key into the SQL
' parameters used to fetch it.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchOrderFile
  Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Nullable; a Nothing value is still passed on as the DispatchOrderID parameter rather than
    ''' dropped.
    ''' </summary>
    Public Property DispatchOrderID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Builds a fresh list on each call, so callers can add to it without affecting SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim _result As New List(Of SqlParameter)
        _result.AddRange(SQLParameters)
        Return _result
      End Get
    End Property

    Public Sub New()
      ' Do Nothing
    End Sub

    Public Sub New(DispatchOrderID As Integer?)
      Me.DispatchOrderID = DispatchOrderID
    End Sub


  End Class
End Namespace
