' Holds the one StockLocationID filter for a cached stock-location handling-unit query and turns
' it into stored-procedure parameters; the cached data itself comes from the inherited
' Framework.CacheItem.
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_HandlingUnit
<Serializable>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property StockLocationID As Integer?

    <JsonIgnore()>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list is built on every read, so a caller that changes the returned list does
            ' not affect later reads.
            Return New List(Of SqlParameter) From
            {
                ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID)
            }
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Holds the same entries as SQLParameters with nothing added, but in a separate list.
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(StockLocationID As Integer?)
        MyBase.New()
        Me.StockLocationID = StockLocationID
    End Sub
End Class
End Namespace
