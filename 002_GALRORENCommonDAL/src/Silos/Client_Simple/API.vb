' Serves Client_Simple rows from the usp_GetClient_Simple stored procedure through an in-memory
' cache held by each API instance. API.Get first drops expired CacheItems from CacheItemList, then
' reuses the newest-expiring item whose ClientID matches the request. Only when none matches does
' it open a connection with the credentials given to the constructor, fill a DataTable, trim it to
' MaxRows and add the new item to the list. The CacheItem subclass supplies the ClientID
' parameter, and the Fields module holds name strings.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data
Imports System.ComponentModel
Imports System.Linq

Namespace Silos.Client_Simple
    Public Class API
#Region " Properties "

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Client_Simple"

        ''' <summary>
        ''' True only when exactly one cached item carries this ID, so no match and duplicate
        ''' matches both give False; IDs are the Date.Now.Ticks values stamped when an item is
        ''' filled.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructors "

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Methods "

        Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

            ' Starts as an empty item carrying ClientID and stays the result only if no cached
            ' item is chosen below, which is why a MasterData of Nothing later means a database
            ' fetch is needed.
            Dim cacheItm As New CacheItem(ClientID)

            With cacheItm

                .ProcName = "usp_GetClient_Simple"
                .RootName = "Client_Simple"
                .RootDisplayName = "Client_Simple"

                Dim ErrPos As String = Nothing

                APSV.LastActivityDateTime = Date.Now

                Try

                    ' Purges expired items: the loop bound is read once, so each existing item is
                    ' taken once and put back only if its ExpiryDateTime is still in the future.
                    ' With 3 items of which 1 has expired, 3 takes and 2 re-adds leave 2.
                    For i As Integer = 1 To CacheItemList.Count
                        Dim item As CacheItem = Nothing
                        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                    Next

                    ' Items with the latest expiry are checked first. Both branches take an item
                    ' only when ExactMatch accepts its ClientID against the requested one, so a
                    ' truncated item is reused under the same rule as a complete one.
                    For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                        If item.IsMaxRows Then
                            If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                                Continue For
                            End If
                            cacheItm = item
                            Exit For
                        Else
                            If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                                cacheItm = item
                                Exit For
                            End If
                        End If
                    Next

                    If cacheItm.MasterData Is Nothing Then

                        ' These ticks become the ID that CacheExists looks up.
                        cacheItm.CacheItemID = Date.Now.Ticks
                        cacheItm.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_Simple)
                        cacheItm.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_Simple)
                        cacheItm.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_Simple)

                        Dim conn = New Connection

                        Dim sqlSccaCommand As SqlClient.SqlCommand
                        Dim sqlDa As New SqlClient.SqlDataAdapter
                        Dim scda As DataTable = New DataTable
                        Dim DataGetStartTicks As Long = Date.Now.Ticks

                        ' SQLParameters builds new SqlParameter objects on every read, so this
                        ' list and the set added to the command below are separate instances;
                        ' ADO.NET lets a parameter belong to only one command's collection at a
                        ' time.
                        cacheItm.Parameters = cacheItm.SQLParameters

                        Try

                            APSV.ShowDALHourGlass?.Invoke()

                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                Throw New Exception(conn.ConnectionError)
                            End If

                            sqlSccaCommand = New SqlClient.SqlCommand With {
                                                    .Connection = conn.Conn,
                                                    .CommandType = CommandType.StoredProcedure,
                                                    .CommandTimeout = cacheItm.QueryTimeout,
                                                    .CommandText = cacheItm.ProcName
                                                }

                            sqlSccaCommand.Parameters.AddRange(cacheItm.SQLParameters.ToArray)

                            sqlDa.SelectCommand = sqlSccaCommand

                            scda.BeginLoadData()
                            sqlDa.Fill(scda)
                            scda.EndLoadData()

                            Dim RecordsReturned As Integer = scda.Rows.Count
                            ' Stays Nothing when no MaxRows is configured, and the If below treats
                            ' Nothing as False. With MaxRows 500 and 620 rows returned, IsMaxRows
                            ' is True and only the first 500 rows are kept.
                            Dim IsMaxRows As Boolean? = If(Not cacheItm.MaxRows Is Nothing, RecordsReturned > cacheItm.MaxRows, Nothing)

                            If IsMaxRows Then
                                cacheItm.IsMaxRows = True
                                scda = scda.AsEnumerable.Take(cacheItm.MaxRows).CopyToDataTable
                            End If

                            cacheItm.MasterData = scda

                            ' Reached only on the success path, before Finalise, so a fetch that
                            ' throws is never added to the cache.
                            CacheItemList.Add(cacheItm)

                            cacheItm.Finalise(ErrPos, DataGetStartTicks, Nothing, Nothing, Nothing, False)

                        Catch ex As SqlClient.SqlException
                            cacheItm.Finalise(ErrPos, DataGetStartTicks, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            cacheItm.Finalise(ErrPos, DataGetStartTicks, Nothing, ex, Nothing, False)
                        Finally
                            conn?.CloseConn()
                            conn.Dispose()
                            sqlDa.Dispose()
                        End Try

                        ' A failed fetch returns here without running the max-rows handler; the
                        ' outer Finally still hides the hourglass.
                        If Not cacheItm.Success Then
                            Return cacheItm
                        End If

                    End If

                    ' Runs for fresh fetches and for cached truncated items alike, so the handler
                    ' fires on every Get that yields a truncated table.
                    If cacheItm.IsMaxRows Then
                        APSV.HandleDALIsMaxRows?.Invoke(cacheItm)
                    End If

                    Return cacheItm

                Finally
                    ' Runs on every return path, including cache hits where the hourglass was
                    ' never shown.
                    APSV.HideDALHourGlass?.Invoke()
                End Try

            End With

        End Function

#End Region

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Fields "

        Public Property ClientID As Integer?

#End Region

#Region " Properties "

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' One Int input parameter named ClientID, rebuilt from the current ClientID each
                ' time the property is read.
                Return New List(Of SqlClient.SqlParameter) From {
                                                                ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
                                                                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim paramList As New List(Of SqlClient.SqlParameter)
                ' A separate list filled from a fresh SQLParameters read, so callers can extend it
                ' without touching the list the fetch used.
                paramList.AddRange(Me.SQLParameters)
                Return paramList
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ClientID As Integer?)
            Me.ClientID = ClientID
        End Sub

#End Region

    End Class

    Public Module Fields

#Region " Fields "

        ''' <summary>
        ''' Public variables rather than constants; each value is the same text as its own name.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"

#End Region

    End Module

End Namespace
