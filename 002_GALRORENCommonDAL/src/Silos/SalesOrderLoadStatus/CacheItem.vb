Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Namespace Silos.SalesOrderLoadStatus
''' <summary>
''' Carries no parameters, so any cached item answers every request.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Builds a fresh, empty SqlParameter list on every call, and exposes the same empty set again
    ''' as a separate copy.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Each call yields a new list, so adding to it leaves later results of either property
            ' empty.
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property
    ''' <summary>
    ''' Needs no setup, since both properties rebuild their lists on each read.
    ''' </summary>
    Public Sub New()

    End Sub
End Class


End Namespace
