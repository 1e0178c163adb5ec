' Extends the framework cache item with parameter lists for the review status procedure, which
' takes no arguments.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientPriceReviewStatus
  Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem


    ''' <summary>
    ''' A new empty list is built on each read, so changes to one copy do not affect later reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim _SQLParameters As New List(Of SqlParameter)

        Return _SQLParameters
      End Get
    End Property


    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim _LinqParameters As New List(Of SqlParameter)
        _LinqParameters.AddRange(SQLParameters)
        Return _LinqParameters
      End Get
    End Property


  End Class
End Namespace
