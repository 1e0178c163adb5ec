' Carries the single StockLocationID filter for a cached stock-cage lookup and turns it into the
' stored-procedure parameter list, on top of the shared framework cache item.
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_StockCage
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property StockLocationID As Nullable(Of Integer)

    ''' <summary>
    ''' Builds a fresh one-element list on every read, so a change to StockLocationID shows up in
    ''' the next call.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(StockLocationID As Nullable(Of Integer))
        Me.StockLocationID = StockLocationID
    End Sub
End Class
End Namespace
