' Extends the framework cache item with the one StockLocationID filter used by the label lookup
' and turns it into stored-procedure input. SQLParameters builds a new single-parameter list on
' every read, passing the value as it stands, Nothing included. LinqParameters returns a separate
' list holding those same parameters.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.StockLocation_HandlingUnitLabel
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property StockLocationID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID)
                                                    }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As New List(Of SqlClient.SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(StockLocationID As Integer?)
            Me.StockLocationID = StockLocationID
        End Sub

    End Class
End Namespace
