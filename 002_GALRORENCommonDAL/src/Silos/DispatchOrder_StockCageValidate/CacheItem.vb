' Holds one cached stock-cage validation result with the order ID and location name it was
' requested with. It turns those two values into stored-procedure inputs, sending the name as
' VarChar. LinqParameters copies the same two parameters, but the API returns cached items without
' any row filtering.
Imports GALROREN.Common.DAL.Framework
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_StockCageValidate
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property DispatchOrderID As Int32?
    Public Property StockCageStockLocationName As String

    Sub New()
    End Sub
    Sub New(
           ByVal DispatchOrderID As Int32?,
        ByVal StockCageStockLocationName As String
    )
        Me.DispatchOrderID = DispatchOrderID
        Me.StockCageStockLocationName = StockCageStockLocationName
    End Sub

    'ADDITIONAL
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Rebuilt on every read, so each caller gets its own list.
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID),
             Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName)
}
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim lp As New List(Of SqlClient.SqlParameter)
            lp.AddRange(Me.SQLParameters)
            Return lp
        End Get
    End Property

End Class
End Namespace
