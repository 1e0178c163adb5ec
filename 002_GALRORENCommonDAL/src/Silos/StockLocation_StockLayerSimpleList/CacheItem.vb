' Holds one cached stock layer query result and derives a filtered copy of it. SQLParameters turns
' the two filter properties into stored procedure inputs. ApplyLinq copies the cache metadata onto
' a new item and narrows MasterData by the active flag only, leaving the cached table itself
' unchanged.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_StockLayerSimpleList
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property IsActive As Boolean
    Public Property StockCageStockLocationID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive), ParameterHelper.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockCageStockLocationID)}
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim response As New List(Of SqlParameter)
            response.AddRange(SQLParameters)
            Return response
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(IsActive As Boolean, StockCageStockLocationID As Integer?)
        Me.IsActive = IsActive
        Me.StockCageStockLocationID = StockCageStockLocationID
    End Sub
    ''' <summary>
    ''' The returned item carries the requested IsActive, not the cached one, and
    ''' StockCageStockLocationID is copied without being filtered on. Example: with 10 cached rows,
    ''' 7 of them active, ApplyLinq(True) returns 7 rows and ApplyLinq(False) returns all 10.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem
        Dim response As New CacheItem(Me.IsActive, StockCageStockLocationID)
        response.IsActive = IsActive
        response.CacheItemID = CacheItemID
        response.CacheExpiryMins = CacheExpiryMins
        response.ExpiryDateTime = ExpiryDateTime
        response.ProcName = ProcName
        response.RootName = RootName
        response.RootDisplayName = RootDisplayName
        response.IsMaxRows = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim tmpResponse As IEnumerable(Of DataRow)
            Try
                ' When filtering is on, a null ISACTIVE cell cannot be read as Boolean, and the
                ' error is rewrapped with the silo name.
                tmpResponse = (From row As DataRow In MasterData
                              Where (Not response.IsActive OrElse
(response.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                              Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for StockLocation_StockLayerSimpleList", ex)
            End Try
            ' CopyToDataTable fails on an empty sequence, so no match yields Clone, an empty table
            ' with the same columns.
            If tmpResponse IsNot Nothing AndAlso tmpResponse.Count > 0 Then
                response.MasterData = tmpResponse.CopyToDataTable
            Else
                response.MasterData = MasterData.Clone()
            End If
        Else
            ' Copy duplicates schema and rows, so edits to the result leave the cached table
            ' intact.
            response.MasterData = MasterData.Copy()
        End If
        Return response
    End Function
End Class
End Namespace
