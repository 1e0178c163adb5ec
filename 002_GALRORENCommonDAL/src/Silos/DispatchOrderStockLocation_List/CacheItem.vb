Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchOrderStockLocation_List

    ''' <summary>
    ''' Cache entry for one filter set of the dispatch order stock cage list.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' Together these five filters form the cache key that API.Get compares. They are passed to
        ''' the procedure unchanged, Nothing included.
        ''' </summary>
        Public Property DispatchOrderPriorityID As Integer?
        Public Property LocationID As Integer?
        Public Property StockCageStockLocationName As String
        Public Property HandlingUnitStockLocationName As String
        Public Property StockLocationStockLocationID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds a new list on each read. Parameters appear in the procedure's order; names are
        ''' sent as VarChar and IDs as Int.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("DispatchOrderPriorityID", SqlDbType.Int, ParameterDirection.Input, Me.DispatchOrderPriorityID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
                    ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.StockCageStockLocationName),
                    ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.HandlingUnitStockLocationName),
                    ParameterHelper.CreateParameter("StockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.StockLocationStockLocationID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A new list holding the same entries as SQLParameters, so changing it does not affect
        ''' another read.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Leaves all five filters Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' API.Get calls this to record the requested filters before it looks in the cache.
        ''' </summary>
        Public Sub New(DispatchOrderPriorityID As Integer?, LocationID As Integer?, StockCageStockLocationName As String, HandlingUnitStockLocationName As String, StockLocationStockLocationID As Integer?)
            Me.DispatchOrderPriorityID = DispatchOrderPriorityID
            Me.LocationID = LocationID
            Me.StockCageStockLocationName = StockCageStockLocationName
            Me.HandlingUnitStockLocationName = HandlingUnitStockLocationName
            Me.StockLocationStockLocationID = StockLocationStockLocationID
        End Sub

#End Region

    End Class

End Namespace
