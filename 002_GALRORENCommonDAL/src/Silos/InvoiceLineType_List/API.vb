' Loads the invoice line type list through the parameterless usp_GetInvoiceLineType_List stored
' procedure and keeps the resulting tables in a per-instance in-memory cache. Each Get call
' discards expired entries, then returns the entry with the latest expiry if one is left. Only an
' empty cache causes a database round trip: open a connection, fill a DataTable, cap it at the
' configured row count, then add the entry to the cache. Optional callbacks show and hide a busy
' indicator and are told when a result was truncated.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers


Namespace Silos.InvoiceLineType_List

    Public Class API

        ''' <summary>
        ''' Credentials used for each connection Get opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Per-instance cache, safe for concurrent Add and TryTake. Under its default queue
        ''' ordering, TryTake removes the oldest entry and Add appends at the back.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Silos.InvoiceLineType_List.CacheItem) = New BlockingCollection(Of GALROREN.Common.DAL.Silos.InvoiceLineType_List.CacheItem)

        Friend Property CacheName As String = "InvoiceLineType_List"

        ''' <summary>
        ''' Default property. It returns True only if exactly one cached entry carries this ID, so
        ''' duplicates return False just as a missing ID does.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                            Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get]() As GALROREN.Common.DAL.Silos.InvoiceLineType_List.CacheItem

            Dim cacheEntry As New GALROREN.Common.DAL.Silos.InvoiceLineType_List.CacheItem
            cacheEntry.ProcName = "usp_GetInvoiceLineType_List"
            cacheEntry.RootName = "InvoiceLineType_List"
            cacheEntry.RootDisplayName = "InvoiceLineType_List"

            Dim xmlFname As String = Nothing

            ' Set on each call, including cache hits.
            LastActivityDateTime = Date.Now

            Try

                'Housekeeping
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is fixed at the starting count, so each original entry is
                    ' taken once. Entries whose expiry time has passed or equals now are not put
                    ' back.
                    Dim item As GALROREN.Common.DAL.Silos.InvoiceLineType_List.CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Attempt to get the latest valid cache item
                For Each item In (From ci In CacheItemList
                                  Order By ci.ExpiryDateTime Descending)
                    ' The entry with the furthest expiry is taken as-is. All entries come from the
                    ' same parameterless call, so any live one will do.
                    cacheEntry = item
                    Exit For
                Next

                'Get the data afresh from the DB
                If cacheEntry.MasterData Is Nothing Then

                    ' Only a fresh load gets a new tick-based ID and DataLayer settings for this
                    ' procedure.
                    cacheEntry.CacheItemID = Date.Now.Ticks
                    cacheEntry.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetInvoiceLineType_List)
                    cacheEntry.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetInvoiceLineType_List)
                    cacheEntry.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetInvoiceLineType_List)

                    Dim oConnection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim table As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' Parameters and the command each get their own list from SQLParameters, which
                    ' is empty for this procedure.
                    cacheEntry.Parameters = cacheEntry.SQLParameters

                    Try
                        'Get the data
                        ShowDALHourGlass?.Invoke()
                        ' A false return is converted into an exception holding the connection's
                        ' error text.
                        If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConnection.ConnectionError)
                        End If
                        command = New SqlCommand() With {.Connection = oConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheEntry.QueryTimeout, .CommandText = cacheEntry.ProcName}

                        command.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                        adapter.SelectCommand = command
                        table.BeginLoadData()
                        adapter.Fill(table)
                        table.EndLoadData()
                        Dim retCount As Integer = table.Rows.Count

                        ' Example: MaxRows 1000 and 1500 rows returned set IsMaxRows and keep rows
                        ' 1 to 1000; 1000 rows exactly are kept whole and unflagged.
                        If retCount > cacheEntry.MaxRows Then
                            cacheEntry.IsMaxRows = True
                            table = table.AsEnumerable().Take(cacheEntry.MaxRows).CopyToDataTable()
                        End If

                        cacheEntry.MasterData = table
                        ' Added only after the fill succeeds, so failed loads stay out of the
                        ' cache.
                        CacheItemList.Add(cacheEntry)
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' Database errors and other errors are passed to Finalise in different
                        ' argument positions.
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        oConnection?.CloseConn()
                        oConnection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' Checked after Finalise. A failed entry is returned straight away, without
                    ' the max-rows callback, though the outer Finally still runs.
                    If Not cacheEntry.Success Then
                        Return cacheEntry
                    End If

                End If

                If cacheEntry.IsMaxRows Then
                    ' Raised for a truncated entry, whether it was cached or just loaded.
                    HandleDALIsMaxRows?.Invoke(cacheEntry)
                End If

                Return cacheEntry

            Finally
                ' Hides the hourglass on every exit path.
                HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                Return parameters
            End Get
        End Property

        ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                ' A fresh copy of the SQLParameters list.
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

    End Class

End Namespace

Namespace Silos.InvoiceLineType_List

    Public Module Fields

        Public INVOICELINEFORMATNAME As String = "INVOICELINEFORMATNAME"
        Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
        Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
        Public INVOICEPRICEBASISNAME As String = "INVOICEPRICEBASISNAME"
        Public INVOICETYPENAME As String = "INVOICETYPENAME"
        Public ISALLOWNEGATIVEPRICE As String = "ISALLOWNEGATIVEPRICE"
        Public ISINVOICETOMANUFACTURERCLIENT As String = "ISINVOICETOMANUFACTURERCLIENT"
        Public ISPRICEBYASSETTYPE As String = "ISPRICEBYASSETTYPE"
        Public NOMINALCODE As String = "NOMINALCODE"
        Public PRICEDESC As String = "PRICEDESC"
        Public SHORTINTERNALDESC As String = "SHORTINTERNALDESC"
        Public INTERNALDESC As String = "INTERNALDESC"

    End Module

End Namespace
