' Keeps the cached data state and opening parameters for a dispatch order processing detail
' screen. Three modules each hold one CacheItem, and their IsValid checks that the data layer
' still has that cache and that it has not expired. When either check fails, IsValid drops the
' item so callers know to reload. The two filter modules accept any fields. SpawnParameters holds
' a dispatch order ID and a stock location name, and sets flags that record which of them were
' supplied.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.DispatchOrder_Processing.Master

Namespace DispatchOrder_Processing.Details
    Friend Module SCREENDATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            ' VB's Or evaluates both sides, so the expiry time is read even when the cache is
            ' missing. Either failure sets CacheItem to Nothing, so later calls return False at
            ' the first check without asking the data layer.
            If Not APSV.DataLayer.DispatchOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module

#Region "Module: Grid"
    Friend Module Grid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            ' Same rule as SCREENDATA.IsValid, but checked against the stock location layer list
            ' cache.
            If Not APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
#End Region
#Region "Movement : Dispatchorderprocessedgrid"
    Friend Module Movement_DispatchOrderProcessedGrid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            If Not APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
#End Region

#Region "Tab: TAB_MOVEMENT_DISPATCHORDERPROCESSED"
    Friend Module FILTER_PANEL_DATA
        ''' <summary>
        ''' Always returns True, so filter fields never block the screen.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean
            Return True
        End Function
    End Module

    Friend Module TAB_MOVEMENT_DISPATCHORDERPROCESSED_FILTER_DATA

        Public Function IsValid(fields As Fields) As Boolean
            Return True
        End Function

    End Module
#End Region

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


        ''' <summary>
        ''' Both flags start False, and the setters below only ever set them to True. For example,
        ''' setting DispatchOrderID to 5 and then to Nothing still leaves HasSpawnCallValue True.
        ''' </summary>
        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

        Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _DispatchOrderID As Integer? = Nothing
        Public Property DispatchOrderID As Integer?
            Get
                Return _DispatchOrderID
            End Get
            Set(value As Integer?)
                _DispatchOrderID = value
                If value.HasValue = True Then HasSpawnCallValue = True
            End Set
        End Property

        Private _StockCageStockLocationName As String = Nothing
        Public Property StockCageStockLocationName As String
            Get
                Return _StockCageStockLocationName
            End Get
            Set(value As String)
                _StockCageStockLocationName = value
                ' Any name that is not Nothing sets both flags. DispatchOrderID sets only
                ' HasSpawnCallValue, so only a location name marks a filter value as visible.
                If value IsNot Nothing = True Then HasSpawnCallValue = True
                If value IsNot Nothing = True Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property


    End Class
End Namespace
