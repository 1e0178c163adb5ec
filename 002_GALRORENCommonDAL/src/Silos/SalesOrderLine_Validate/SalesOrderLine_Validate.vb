' Serves SalesOrderLine_Validate rows through a per-instance in-memory cache keyed on the
' IsUserVisible flag, and hands each successful caller a filtered copy rather than the cached
' table. Get drops expired entries, picks a reusable entry, and on a miss runs
' usp_GetSalesOrderLine_Validate with timeout, expiry and row cap from APSV.DataLayer. An
' untruncated entry loaded with IsUserVisible False may serve a True request, because
' CacheItem.ApplyLinq then keeps only rows whose ISUSERVISIBLE column is true. ApplyLinq always
' builds a new CacheItem with its own DataTable, so the cached item is not returned on success.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports System.ComponentModel

Namespace Silos.SalesOrderLine_Validate

    Public Class API

        '=====================================================================
        ' Master database accessor for SalesOrderLine_Validate data
        ' =====================================================================

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance; entries keep the unfiltered query result, and
        ''' filtering touches only the copy that ApplyLinq returns.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_Validate"

        ''' <summary>
        ''' Exactly one item with this ID gives True; none or a duplicate ID gives False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Return count of Cache Items where cache item id matches passed id
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' For a Boolean, the Optional default of Nothing means False.
        ''' </summary>
        Public Function [Get](Optional IsUserVisible As Boolean = Nothing) As CacheItem
            ' ----------------------------------------------
            ' Called by each view, returns a CacheItem for
            ' a SalesOrderLine_Validate
            ' ----------------------------------------------

            ' Look in cache for CacheItem which matches parameters and hasn't expired
            Dim CacheItem As New CacheItem(IsUserVisible)
            CacheItem.ProcName = "usp_GetSalesOrderLine_Validate"
            CacheItem.RootName = "SalesOrderLine_Validate"
            CacheItem.RootDisplayName = "SalesOrderLine_Validate"

            Dim UserError As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Remove aged out items from Cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim outItem As CacheItem = Nothing
                    ' Count is read once at loop start, so each original item is taken once; live
                    ' items go back to the end of the queue and expired ones are dropped.
                    If CacheItemList.TryTake(outItem) AndAlso outItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(outItem)
                Next

                ' Find the matching cache entry with the latest expiry
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' A truncated entry is reused only for the same flag value, since its rows
                    ' stop at MaxRows.
                    If cachedItem.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(cachedItem.IsUserVisible, IsUserVisible) Then
                            Continue For
                        End If
                        CacheItem = cachedItem
                        Exit For
                    Else
                        ' A complete entry is reused if it was loaded with False or with the
                        ' requested value. For example, a True request can take a complete False
                        ' entry and filter it, but a False request cannot take a True entry: Not
                        ' True is False, and True = False is False.
                        If Not cachedItem.IsUserVisible OrElse cachedItem.IsUserVisible = IsUserVisible Then
                            CacheItem = cachedItem
                            Exit For
                        End If
                    End If

                Next

                ' MaxRows is Nothing only when no cached entry was chosen, so this is the cache
                ' miss.
                If CacheItem.MasterData Is Nothing Then

                    CacheItem.CacheItemID = Date.Now.Ticks
                    CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Validate)
                    CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Validate)
                    CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Validate)

                    Dim oConn As New Connection
                    Dim sqlCommand As SqlCommand
                    Dim adp As New SqlDataAdapter
                    Dim Data As New DataTable

                    Dim ticksstart As Long = Date.Now.Ticks
                    ' Each read of SQLParameters yields new SqlParameter objects, so the stored
                    ' list and the command's parameters never share an instance.
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConn.ConnectionError)
                        End If

                        ' Call stored procedure
                        sqlCommand = New SqlCommand With {.Connection = oConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}
                        sqlCommand.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                        adp.SelectCommand = sqlCommand

                        Data.BeginLoadData()
                        adp.Fill(Data)
                        Data.EndLoadData()

                        Dim returnedrows = Data.Rows.Count
                        ' For example, MaxRows 500 with 620 rows keeps the first 500 and sets
                        ' IsMaxRows; a Nothing MaxRows makes the comparison Nothing, which If
                        ' treats as False.
                        If returnedrows > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            Data = Data.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
                        End If
                        CacheItem.MasterData = Data

                        ' The cache keeps the unfiltered table; each caller's filtered view comes
                        ' from ApplyLinq below.
                        CacheItemList.Add(CacheItem)
                        CacheItem.Finalise(UserError, ticksstart)

                    Catch SqlExcep As SqlException
                        CacheItem.Finalise(UserError, ticksstart, Nothing, Nothing, SqlExcep)
                    Catch ex As Exception
                        CacheItem.Finalise(UserError, ticksstart, Nothing, ex)
                    Finally
                        If oConn IsNot Nothing Then
                            oConn.CloseConn()
                        End If
                        oConn.Dispose()
                        adp.Dispose()
                    End Try

                    ' A failed load is returned as it is, without ApplyLinq and without the
                    ' max-rows handler.
                    If Not CacheItem.Success Then
                        Return CacheItem
                    End If

                End If

                If CacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If
                ' Applies the requested flag to whichever item was chosen, freshly loaded or
                ' cached.
                Return CacheItem.ApplyLinq(IsUserVisible)

            Finally
                ' Runs on every path, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry


    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Property IsUserVisible As Boolean

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                ' Builds a new one-element list on each read, sending the flag as a Bit input
                ' parameter.
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("IsUserVisible", SqlDbType.Bit, ParameterDirection.Input, IsUserVisible)}

            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)

            Get
                Dim l = New List(Of SqlParameter)

                l.AddRange(SQLParameters)

                Return l
            End Get

        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(IsUserVisible As Boolean)
            MyBase.New()
            Me.IsUserVisible = IsUserVisible
        End Sub

        ''' <summary>
        ''' Copies identity, expiry and naming from this item into a new CacheItem carrying the
        ''' requested flag, then gives it a new DataTable: the filtered rows, an empty table with
        ''' the same columns when none pass, or a full copy when there are no LINQ parameters.
        ''' </summary>
        Public Function ApplyLinq(IsUserVisible As Boolean) As CacheItem

            ' We create a new Cache object to hold the downselected (and potentially re-ordered) data
            Dim cslCacheItem As New CacheItem(Me.IsUserVisible) With {.IsUserVisible = IsUserVisible, .CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName}
            cslCacheItem.IsMaxRows = Me.IsMaxRows

            ' LinqParameters is built from SQLParameters, which holds one entry, so this branch is
            ' taken whenever ApplyLinq runs.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim DTable As IEnumerable(Of DataRow)

                ' Set up so that we can intercept exceptions due to SQL parameters not matching field names
                Try
                    ' With the flag False every row passes without reading the column; with True
                    ' only rows whose ISUSERVISIBLE field is true remain, so a missing column or a
                    ' DBNull value fails only for True requests. ToList forces the query to run
                    ' here inside the Try rather than later.
                    DTable = (From row In MasterData Where (Not cslCacheItem.IsUserVisible OrElse (cslCacheItem.IsUserVisible AndAlso row.Field(Of Boolean)(Fields.ISUSERVISIBLE))) Select row).ToList()
                Catch e As Exception
                    ' Rethrow an informative error
                    Throw New Exception("Linq filtering exception for SalesOrderLine_Validate", e)
                End Try

                ' CopyToDataTable throws on an empty sequence, so a no-match result falls back to
                ' Clone, which keeps the columns with no rows.
                If DTable IsNot Nothing AndAlso DTable.Count > 0 Then
                    ' Now update the cache item with the results from our linq query
                    cslCacheItem.MasterData = DTable.CopyToDataTable
                Else
                    cslCacheItem.MasterData = MasterData.Clone
                End If

            Else
                ' Copy duplicates schema and rows, keeping the cached table separate from the
                ' returned one.
                cslCacheItem.MasterData = MasterData.Copy
            End If

            Return cslCacheItem

        End Function

    End Class

    Public Module Fields

        ''' <summary>
        ''' Column name strings; ISUSERVISIBLE is the column ApplyLinq reads with Field(Of Boolean).
        ''' </summary>
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public RECORDSTATUS As String = "RECORDSTATUS"
        Public ISUSERVISIBLE As String = "ISUSERVISIBLE"

    End Module

End Namespace
