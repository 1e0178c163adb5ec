' Cache entry for stocktake data that holds an optional stocktake ID and, on every read, builds a
' new single StocktakeID input parameter list from it.
Imports Microsoft.Data.SqlClient

Namespace Silos.StockTake
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property StocktakeID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID)}
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate list, so anything added to it leaves later
    ''' SQLParameters reads unchanged.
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

    Public Sub New(StocktakeID As Integer?)
        Me.StocktakeID = StocktakeID
    End Sub
End Class
End Namespace
