' Holds the SalesOrderLineID that keys a cached stock-layer editor result. It turns that ID into
' the single stored-procedure parameter the API sends and adds through LinqParameters.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_StockLayerStockLocationEditor
Public Class CacheExpiry
End Class
Public Class CacheItem
    Inherits DAL.Framework.CacheItem


    Public Property SalesOrderLineID As Integer?

    ''' <summary>
    ''' A new list on every read, so each command receives parameter objects that no other
    ''' collection owns.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From
            {
                ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim pList As New List(Of SqlClient.SqlParameter)
            pList.AddRange(SQLParameters)

            Return pList
        End Get
    End Property


    Public Sub New()
        Call MyBase.New()
    End Sub

    Public Sub New(SalesOrderLineID As Integer?)
        Call MyBase.New()


        Me.SalesOrderLineID = SalesOrderLineID
    End Sub

End Class
End Namespace
