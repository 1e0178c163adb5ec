' Request item for StockLocation_StockCageLabel. It carries the single filter, StockLocationID,
' and turns it into the parameter list that API.Get uses to query and cache.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.Enums
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.StockLocation_StockCageLabel
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property StockLocationID As Integer?
    ''' <summary>
    ''' Built anew on every read, so each caller gets fresh SqlParameter objects. StockLocationID
    ''' goes to CreateParameter as it is, Nothing included.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
            CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID)
        }
        End Get
    End Property
    ''' <summary>
    ''' A separate new list holding the same single parameter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim val As New List(Of SqlClient.SqlParameter)
            val.AddRange(SQLParameters)
            Return val
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal StockLocationID As Integer?)

        Me.StockLocationID = StockLocationID

    End Sub
End Class
End Namespace
