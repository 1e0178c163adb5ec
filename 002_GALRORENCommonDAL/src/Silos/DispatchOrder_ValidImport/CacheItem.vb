' Extends the framework cache item with the DispatchOrderID filter and turns that filter into
' stored-procedure parameters.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants

Namespace Silos.DispatchOrder_ValidImport

Public Class CacheItem
  Inherits Framework.CacheItem
  Property DispatchOrderID As Integer?

  ''' <summary>
  ''' Builds a new list and parameter on each read, so a caller can attach the result to a
  ''' SqlCommand without the parameter already belonging to another command's collection.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID)
      }

      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim paramList As New List(Of SqlParameter)
      paramList.AddRange(SQLParameters)
      Return paramList
    End Get
  End Property

  Public Sub New()

  End Sub

  ''' <summary>
  ''' API.Get uses this to describe the requested filter before any cache lookup.
  ''' </summary>
  Public Sub New(DispatchOrderID As Integer?)
    Me.DispatchOrderID = DispatchOrderID
  End Sub

End Class

End Namespace
