' Fetches invoice line types through the usp_GetInvoiceLineType stored procedure and caches each
' result, keyed by the optional InvoiceLineTypeID it was requested with. Get stores the requested
' ID on a new CacheItem and drops expired entries. It then reuses the newest cached entry whose
' stored ID matches. If none matches, it runs the procedure with that ID as its single parameter,
' trims the rows to the configured limit and caches the entry. Results for different IDs therefore
' live side by side in one per-instance cache. Optional UI callbacks surround the database work
' and report truncated results.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers


Namespace Silos.InvoiceLineType

    Public Class API

        ''' <summary>
        ''' Supplies server, database and login for every connection opened by Get.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Holds entries for all requested IDs together. With its default queue, TryTake removes
        ''' the oldest entry and Add appends, which the housekeeping loop depends on.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Silos.InvoiceLineType.CacheItem) = New BlockingCollection(Of GALROREN.Common.DAL.Silos.InvoiceLineType.CacheItem)

        Friend Property CacheName As String = "InvoiceLineType"

        ''' <summary>
        ''' True only when exactly one entry has this CacheItemID; zero matches or a duplicate
        ''' tick-based ID return False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                            Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ByVal InvoiceLineTypeID As Integer? = Nothing) As GALROREN.Common.DAL.Silos.InvoiceLineType.CacheItem

            ' The requested ID, which may be Nothing, goes onto the entry. It becomes both the
            ' procedure's parameter and the key later compared against cached entries.
            Dim cacheEntry As New GALROREN.Common.DAL.Silos.InvoiceLineType.CacheItem(InvoiceLineTypeID)
            cacheEntry.ProcName = "usp_GetInvoiceLineType"
            cacheEntry.RootName = "InvoiceLineType"
            cacheEntry.RootDisplayName = "InvoiceLineType"

            Dim xmlFname As String = Nothing

            LastActivityDateTime = Date.Now

            Try

                'Housekeeping
                For i As Integer = 1 To CacheItemList.Count
                    ' Each entry present at the start is taken once and re-added only if its
                    ' expiry is still ahead of now, so expired entries leave the cache here.
                    Dim item As GALROREN.Common.DAL.Silos.InvoiceLineType.CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Attempt to get the latest valid cache item
                For Each item In (From ci In CacheItemList
                                  Order By ci.ExpiryDateTime Descending)

                    ' A truncated entry is reused only on an exact ID match and skipped otherwise.
                    ' The check below applies the same test to complete entries. In both cases the
                    ' pick is the newest-expiring entry whose stored ID matches by
                    ' GeneralHelpers.ExactMatch.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) Then
                            Continue For
                        Else
                            cacheEntry = item
                            Exit For
                        End If
                    End If

                    If GeneralHelpers.ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) Then
                        cacheEntry = item
                        Exit For
                    End If

                Next

                'Get the data afresh from the DB
                If cacheEntry.MasterData Is Nothing Then

                    ' Tick-based ID and DataLayer settings for this procedure are set only on the
                    ' fresh-load path. Reused entries keep their own values.
                    cacheEntry.CacheItemID = Date.Now.Ticks
                    cacheEntry.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetInvoiceLineType)
                    cacheEntry.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetInvoiceLineType)
                    cacheEntry.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetInvoiceLineType)

                    Dim oConnection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim table As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so the list kept
                    ' in Parameters and the ones added to the command are separate instances.
                    cacheEntry.Parameters = cacheEntry.SQLParameters

                    Try
                        'Get the data
                        ShowDALHourGlass?.Invoke()
                        ' An open failure is raised with the connection's error text so that it
                        ' reaches the general Catch.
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

                        ' Example: MaxRows 200 and 350 returned rows give IsMaxRows True and a
                        ' 200-row table; 200 rows or fewer leaves the flag unset.
                        If retCount > cacheEntry.MaxRows Then
                            cacheEntry.IsMaxRows = True
                            table = table.AsEnumerable().Take(cacheEntry.MaxRows).CopyToDataTable()
                        End If

                        cacheEntry.MasterData = table
                        ' Only a successful load reaches this Add, so failures are never cached or
                        ' reused.
                        CacheItemList.Add(cacheEntry)
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SqlException and other exceptions fill different Finalise arguments.
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        oConnection?.CloseConn()
                        oConnection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' Success is read after Finalise. On failure the entry returns without the
                    ' max-rows callback, while the Finally below still hides the hourglass.
                    If Not cacheEntry.Success Then
                        Return cacheEntry
                    End If

                End If

                If cacheEntry.IsMaxRows Then
                    HandleDALIsMaxRows?.Invoke(cacheEntry)
                End If

                Return cacheEntry

            Finally
                ' Runs on every return path, including cache hits.
                HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The ID this entry was loaded for. Get compares it when choosing a cached entry.
        ''' </summary>
        Property InvoiceLineTypeID As Integer?

        ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                ' The procedure's single parameter: the ID as an Int input named
                ' InvoiceLineTypeID, built fresh on each read.
                parameters.Add(ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID))
                Return parameters
            End Get
        End Property

        ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                ' A new list copying SQLParameters.
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Leaves InvoiceLineTypeID as Nothing.
        ''' </summary>
        Sub New()
        End Sub

        Sub New(ByVal InvoiceLineTypeID As Integer?)
            Me.InvoiceLineTypeID = InvoiceLineTypeID
        End Sub

    End Class

End Namespace

Namespace Silos.InvoiceLineType

    Public Module Fields

        Public INTERNALDESC As String = "INTERNALDESC"
        Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
        Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
        Public ISALLOWNEGATIVEPRICE As String = "ISALLOWNEGATIVEPRICE"
        Public ISINVOICETOMANUFACTURERCLIENT As String = "ISINVOICETOMANUFACTURERCLIENT"
        Public ISPRICEBYASSETTYPE As String = "ISPRICEBYASSETTYPE"
        Public PRICEDESC As String = "PRICEDESC"
        Public INVOICELINEFORMATNAME As String = "INVOICELINEFORMATNAME"
        Public INVOICEPRICEBASISNAME As String = "INVOICEPRICEBASISNAME"
        Public INVOICETYPENAME As String = "INVOICETYPENAME"
        Public NOMINALCODE As String = "NOMINALCODE"

    End Module

End Namespace
