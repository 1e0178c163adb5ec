' Serves filtered client lists from an in-memory cache, running usp_GetClient_List only when no
' cached entry can answer the request. Get first drops expired entries, then searches for a cached
' CacheItem whose data covers the request; truncated entries need an exact parameter match. On a
' miss it fills a DataTable, caps it at MaxRows and adds the item to CacheItemList. Successful
' calls return ApplyLinq's filtered copy rather than the cached table.
Imports GALROREN.Common.DAL.Framework.CacheItem
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Client_List
Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Client_List"
    ''' <summary>
    ''' True only when exactly one entry carries the id, so two entries created in the same tick
    ''' also give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where( _
                Function(item)
                    Return item.CacheItemID = id
                End Function).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub
    ''' <summary>
    ''' Omitted Boolean flags default to False, which ApplyLinq treats as no filter on that column;
    ''' a True flag keeps only rows whose column is True.
    ''' </summary>
    Public Function [Get](Optional ByVal ClientTypeID As Integer? = Nothing, Optional ByVal IsActive As Boolean = Nothing, Optional ByVal DBSearchText As String = Nothing, Optional ByVal IsInstaller As Boolean = Nothing, Optional ByVal IsOwner As Boolean = Nothing, Optional ByVal HasActiveConfirmedServiceContract As Boolean = Nothing, Optional ByVal IsManufacturer As Boolean = Nothing, Optional ByVal IsOther As Boolean = Nothing) As CacheItem

        ' Describes the request; it is replaced by the cached entry on a hit and becomes the new
        ' cache entry on a miss.
        Dim itemMatched As CacheItem = New CacheItem(ClientTypeID, IsActive, DBSearchText, IsInstaller, IsOwner, HasActiveConfirmedServiceContract, IsManufacturer, IsOther)
        itemMatched.ProcName = "usp_GetClient_List"
        itemMatched.RootName = "Client_List"
        itemMatched.RootDisplayName = "Client_List"

        Dim ErrorString As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' Count is read once, so each entry present at the start is taken once and re-added
            ' only if still unexpired, which drops expired ones.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            ' Newest expiry first, so the most recently fetched suitable entry wins.
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A truncated entry lacks rows beyond MaxRows, so filtering it could miss rows; it
                ' is reused only when every parameter passes ExactMatch.
                If item.IsMaxRows Then
                    If _
                        Not ExactMatch(item.ClientTypeID, ClientTypeID) OrElse _
                       Not ExactMatch(item.IsActive, IsActive) OrElse _
                       Not ExactMatch(item.DBSearchText, DBSearchText) OrElse _
                       Not ExactMatch(item.IsInstaller, IsInstaller) OrElse _
                       Not ExactMatch(item.IsOwner, IsOwner) OrElse _
                       Not ExactMatch(item.HasActiveConfirmedServiceContract, HasActiveConfirmedServiceContract) OrElse _
                       Not ExactMatch(item.IsManufacturer, IsManufacturer) OrElse _
                       Not ExactMatch(item.IsOther, IsOther) Then

                        Continue For

                    Else

                        itemMatched = item
                        Exit For

                    End If

                End If
                ' ClientTypeID and DBSearchText must agree, and each flag must be False in the
                ' entry or equal the request. Example: an entry with IsActive False answers a
                ' request with IsActive True, but an entry with IsActive True cannot answer
                ' IsActive False.
                If ExactMatch(item.ClientTypeID, ClientTypeID) Then
                    If Not item.IsActive OrElse item.IsActive = IsActive Then
                        If item.DBSearchText = DBSearchText Then
                            If Not item.IsInstaller OrElse item.IsInstaller = IsInstaller Then
                                If Not item.IsOwner OrElse item.IsOwner = IsOwner Then
                                    If Not item.HasActiveConfirmedServiceContract OrElse item.HasActiveConfirmedServiceContract = HasActiveConfirmedServiceContract Then
                                        If Not item.IsManufacturer OrElse item.IsManufacturer = IsManufacturer Then
                                            If Not item.IsOther OrElse item.IsOther = IsOther Then
                                                itemMatched = item
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            If itemMatched.MasterData Is Nothing Then

                ' The tick count becomes the id that CacheExists looks up.
                itemMatched.CacheItemID = DateTime.Now.Ticks
                itemMatched.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_List)
                itemMatched.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_List)
                itemMatched.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_List)

                Dim DBLayer As DAL.Framework.Connection = New DAL.Framework.Connection
                Dim SQLCmd As Microsoft.Data.SqlClient.SqlCommand
                Dim SQLDA As Microsoft.Data.SqlClient.SqlDataAdapter = New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim SQLDT As DataTable = New DataTable

                Dim startedTicks As Long = DateTime.Now.Ticks

                ' SQLParameters builds a new list on each read, so Parameters and the command's
                ' collection below are separate lists.
                itemMatched.Parameters = itemMatched.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open throws so the generic Catch records ConnectionError through
                    ' Finalise.
                    If Not DBLayer.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBLayer.ConnectionError)

                    SQLCmd = New Microsoft.Data.SqlClient.SqlCommand()
                    SQLCmd.Connection = DBLayer.Conn
                    SQLCmd.CommandType = CommandType.StoredProcedure
                    SQLCmd.CommandTimeout = itemMatched.QueryTimeout
                    SQLCmd.CommandText = itemMatched.ProcName
                    SQLCmd.Parameters.AddRange(itemMatched.SQLParameters.ToArray)
                    SQLDA.SelectCommand = SQLCmd

                    SQLDT.BeginLoadData()
                    SQLDA.Fill(SQLDT)
                    SQLDT.EndLoadData()

                    'Max Rows
                    Dim actualRows As Integer = SQLDT.Rows.Count
                    ' Example: MaxRows 500 with 730 rows returned keeps the first 500 and sets
                    ' IsMaxRows. If MaxRows is 0, Take yields no rows and CopyToDataTable throws
                    ' into the generic Catch.
                    If actualRows > itemMatched.MaxRows Then
                        itemMatched.IsMaxRows = True
                        SQLDT = SQLDT.AsEnumerable.Take(itemMatched.MaxRows).CopyToDataTable
                    End If
                    itemMatched.MasterData = SQLDT
                    ' Cached before Finalise, stored under the request's own flags.
                    CacheItemList.Add(itemMatched)

                    itemMatched.Finalise(ErrorString, startedTicks)

                Catch sqlex As Microsoft.Data.SqlClient.SqlException

                    itemMatched.Finalise(ErrorString, startedTicks, sqlException:=sqlex)

                Catch ex As Exception

                    itemMatched.Finalise(ErrorString, startedTicks, exception:=ex)

                Finally
                    If DBLayer IsNot Nothing Then
                        DBLayer.CloseConn()
                    End If
                    DBLayer.Dispose()
                    SQLDA.Dispose()
                End Try

                ' On failure the request item is returned with its Finalise outcome, skipping
                ' ApplyLinq.
                If Not itemMatched.Success Then Return itemMatched

            End If

            ' Raised for cached and freshly fetched truncated results alike.
            If itemMatched.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(itemMatched)

            Return itemMatched.ApplyLinq(IsActive, IsInstaller, IsOwner, HasActiveConfirmedServiceContract, IsManufacturer, IsOther)

        Finally

            ' Runs on every exit, including cache hits where no hourglass was shown.
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function
End Class
End Namespace
