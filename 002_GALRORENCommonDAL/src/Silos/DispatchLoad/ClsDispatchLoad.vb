' Defines the cache plumbing for dispatch-load data: a routine that empties a fixed set of
' data-layer caches, a cache key holding an optional DispatchLoadID, and a module of column-name
' strings. CacheItem turns its ID into SQL parameters on demand, so the parameters always reflect
' the ID's value at the time they are read. ExpireSaveRelatedCache works on shared collections
' reachable from APSV.DataLayer, so its effect is visible to every caller of those caches.
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchLoad
Public Class CacheExpiry

    ''' <summary>
    ''' Empties the CacheItemList of fifteen APSV.DataLayer members: asset events, client dispatch
    ''' and invoice lines, dispatch loads and their orders, and stock-location pallet, item and
    ''' summary views. The lists are only cleared, not rebuilt.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
    End Sub

End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Nullable, so a key can exist without an ID; the value is read each time SQLParameters is
    ''' evaluated, not fixed at construction.
    ''' </summary>
    Public Property DispatchLoadID() As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            ' A fresh one-element list is built on every read, so a caller that adds to it leaves
            ' the item unchanged; the single parameter is named DispatchLoadID, typed Int and
            ' input-only.
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate list, so at present it holds the same single
    ''' DispatchLoadID parameter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)

            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Leaves DispatchLoadID as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(DispatchLoadID As Integer?)

        Me.DispatchLoadID = DispatchLoadID
    End Sub

End Class

''' <summary>
''' Each name holds its own upper-case text as its value, e.g. NOTES is "NOTES".
''' </summary>
Public Module Fields

    Public DISPATCHDATE As String = "DISPATCHDATE"
    Public DISPATCHLOADID As String = "DISPATCHLOADID"
    Public DRIVERNAME As String = "DRIVERNAME"
    Public HAULIERID As String = "HAULIERID"
    Public LOADTYPEID As String = "LOADTYPEID"
    Public NOTES As String = "NOTES"
    Public VEHICLEREG As String = "VEHICLEREG"
    Public [ADDEDTEXT] As String = "ADDEDTEXT"
    Public [CANCELLEDTEXT] As String = "CANCELLEDTEXT"
    Public [DISPATCHEDTEXT] As String = "DISPATCHEDTEXT"
    Public [DISPATCHLOADSTATUSNAME] As String = "DISPATCHLOADSTATUSNAME"
    Public [DISPATCHPALLETCOUNT] As String = "DISPATCHPALLETCOUNT"
    Public [TRAFFICLIGHTID] As String = "TRAFFICLIGHTID"
    Public [HAULIERBOOKINGREF] As String = "HAULIERBOOKINGREF"
    Public [DISPATCHLOADNOTEXT] As String = "DISPATCHLOADNOTEXT"
    Public [ASSETCOUNT] As String = "ASSETCOUNT"
    Public [ISALLOPEN] As String = "ISALLOPEN"
    Public [DISPATCHLOADORDERCOUNT] As String = "DISPATCHLOADORDERCOUNT"
    Public [ISCHARGEABLE] As String = "ISCHARGEABLE"

End Module

End Namespace
