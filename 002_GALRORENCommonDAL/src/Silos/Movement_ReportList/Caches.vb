Option Strict On
Option Explicit On
Option Infer On

Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.Movement_ReportList

''' <summary>
''' Cache expiry
''' </summary>
Public Class CacheExpiry

End Class

''' <summary>
''' Cache item
''' </summary>
Partial Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "

  ''' <summary>
  ''' Gets the parameters for this cache item
  ''' </summary>
  ''' <value>
  ''' Parameters
  ''' </value>
  ''' <returns>
  ''' A list of SQL parameters
  ''' </returns>
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      ' No parameters are sent to usp_GetMovement_ReportList, so every call builds the same empty
      ' list and every request shares one cache entry.
      Dim Params As New List(Of SqlParameter)
      Return Params
    End Get
  End Property

  ''' <summary>
  ''' Always empty here, because it only copies SQLParameters.
  ''' </summary>
  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
    Get
      Dim Params As New List(Of SqlParameter)
      Params.AddRange(Me.SQLParameters)
      Return Params
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Creates a new instance of the CacheItem class
  ''' </summary>
  Public Sub New()

  End Sub

End Class

End Namespace
