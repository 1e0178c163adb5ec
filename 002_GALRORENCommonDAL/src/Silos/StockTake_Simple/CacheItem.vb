' Extends the framework cache item with a nullable StocktakeID filter. It passes that value as the
' single Int input parameter of the stored procedure. SQLParameters builds a new list on each
' read, and LinqParameters copies that list into another. The constructors create either an empty
' item or one keyed by StocktakeID.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockTake_Simple

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property StocktakeID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)({
                  ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID)
                })
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim returnValue As New List(Of SqlParameter) 'Always return the standard linqParameters
                returnValue.AddRange(SQLParameters) 'Add the standard parameters (which is usually everything
                Return returnValue 'Return the completed list
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(StocktakeID As Integer?)
            Me.StocktakeID = StocktakeID
        End Sub

    End Class
End Namespace
