Imports GALROREN.Common.DAL.Framework
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers.AppSQLHelper

Namespace Silos.AssetModel


    ''' <summary>
    ''' Data access for asset models. Reads are served from a per-instance in-memory cache of master
    ''' tables, and saves and deletes go straight to stored procedures and then expire related
    ''' caches.
    ''' </summary>
    Public Class API

#Region "Declarations"
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' BlockingCollection lets concurrent callers add and take cache items without extra
        ''' locking.
        ''' </summary>
        Private _CacheItemList As New BlockingCollection(Of CacheItem)
        Private _CacheName As String = "AssetModel"


        Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
            Get
                Return _CacheItemList
            End Get
            Set(value As BlockingCollection(Of CacheItem))
                _CacheItemList = value
            End Set
        End Property
        Friend Property CacheName As String
            Get
                Return _CacheName
            End Get
            Set(value As String)
                _CacheName = value
            End Set
        End Property
        ''' <summary>
        ''' True only when exactly one cached item has this ID, so duplicate IDs give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                '#### To test if the Cache item exists for the given cache item ID 
                Return _CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Methods"

#Region "Get"
        ''' <summary>
        ''' Returns a cached or newly loaded master table filtered to the given parameters. Nothing
        ''' for a nullable parameter, and False for IsActive, widen the match rather than filter on
        ''' that value.
        ''' </summary>
        Public Function [Get](Optional ByVal AssetTypeID As Integer? = Nothing,
                                 Optional ByVal AssetModelName As String = Nothing,
                                 Optional IsActive As Boolean = False,
                                 Optional HazardGroupID As Integer? = Nothing,
                                 Optional SmartMeterGroupID As Integer? = Nothing) As CacheItem

            ''#### Create the Cache item which is inherited from ProcParam 
            Dim MyCache As New CacheItem(AssetTypeID, AssetModelName, IsActive, HazardGroupID, SmartMeterGroupID)

            ''#### Set-up the cache item proc name in Db 
            MyCache.ProcName = "usp_GetAssetModel"
            MyCache.RootName = "AssetModel"

            ''#### Setting the display name 
            MyCache.RootDisplayName = "AssetModel"

            Dim ErrorPosition As String = Nothing

            ''#### Update the Cache activity datetime

            APSV.LastActivityDateTime = DateTime.Now

            Try

                '#################### Expire cache items now ######################
                ' TryTake always takes the head item, so each item is taken once and only the
                ' unexpired ones are added back.
                Dim PendingCount As Integer = CacheItemList.Count
                For i As Integer = 1 To PendingCount
                    Dim X As CacheItem = Nothing
                    If CacheItemList.TryTake(X) AndAlso X.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(X)
                Next

                ''#### Find the Cache item that matches the proc params so we can get the associated dataset to process
                For Each X As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ''#######################################################################################################
                    ''##### First we must identify the most applicable Cache item.  If it was a Previous call i.e. the  #####
                    ''##### Proposed ProcParams match an existing in the current cache List then get the associated     ##### 
                    ''##### Master dataset.  If an applicable Master dataset cannot be found then we Goto another proc   #####
                    ''##### to retrieve the complete master dataset for the entity which will then be cached in memory   #####
                    ''##### In some cases like the SBD, the Document Search is now                                      #####
                    ''##### cached so if you search the grid for an account ('FA') that has 10 documents it will cache  #####
                    ''##### those documents.  If you then search for Another account ('RD') with 25 documents then a    #####
                    ''##### Cache item will be created (in addition to the existing cache item as the SearchTerms have  #####
                    ''##### changed.   If you then search for 'FA' again then the timestamp on the 2nd cache item will  #####
                    ''##### be updated (resetting the expiry date and time stamp meaning both cache items have the same#####
                    ''##### last_update timestamp).  Then if you search for another account 'GN' with 100 document you  #####
                    ''##### will get 2 additional cache items as the SearchTerms will be different.  When you now try   #####
                    ''##### to search for Another account - say 'RD' you will get 0 rows returned because this is the   #####
                    ''##### first cache item encountered that matches the values in the new ProcParams and because the  #####
                    ''##### RowCount > MasterData.rows.count then no cache item data exists and the code needs to go   #####
                    ''##### back to the DB to pick up a maxrows dataset.                                               #####
                    ''#######################################################################################################

                    ''#### Test if we exceeded Maxrows on the original DB call
                    If X.IsMaxRows Then

                        ''#### Ensure the search parameters are an exact match
                        If GeneralHelpers.ExactMatch(X.AssetTypeID, AssetTypeID) = False _
                        OrElse GeneralHelpers.ExactMatch(X.AssetModelName, AssetModelName) = False _
                        OrElse GeneralHelpers.ExactMatch(X.IsActive, IsActive) = False _
                        OrElse GeneralHelpers.ExactMatch(X.HazardGroupID, HazardGroupID) = False _
                        OrElse GeneralHelpers.ExactMatch(X.SmartMeterGroupID, SmartMeterGroupID) = False _
                        Then GoTo NextCacheItem

                        ' Items that hit MaxRows hold a truncated table, so they are reused only
                        ' when all five parameters match exactly. Without this they could pass the
                        ' union test below and return rows from an incomplete master set.
                        MyCache = X
                        GoTo SetProperties
                    End If

                    ''#### Determine if the proposed ProcParams are contained withing the Cache Item param properties 
                    ''#### i.e. if the cache item params are Nothing then it is a Union and must always be used 
                    ''#### If a Cache item does exist and it is newer than what is in the currently active 
                    ''#### Cache item then assign it to the Active Cache Item variable 
                    If X.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(X.AssetTypeID, AssetTypeID) Then
                        If X.AssetModelName Is Nothing OrElse GeneralHelpers.ExactMatch(X.AssetModelName, AssetModelName) Then
                            ' A cached IsActive of False covers active and inactive rows, so it
                            ' serves either request, the way Nothing does for the other
                            ' parameters. A cached True serves only IsActive = True.
                            If X.IsActive = False OrElse X.IsActive = IsActive Then

                                If X.HazardGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(X.HazardGroupID, HazardGroupID) Then
                                    If X.SmartMeterGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(X.SmartMeterGroupID, SmartMeterGroupID) Then

                                        ' Items are scanned by descending ExpiryDateTime, so the
                                        ' match with the latest expiry wins. ApplyLinq later
                                        ' narrows its master table to the requested parameters.
                                        MyCache = X
                                        GoTo SetProperties
                                    End If
                                End If
                            End If
                        End If
                    End If
NextCacheItem:
                Next

' This is reached by a GoTo with a cached item whose MasterData is set, or by falling out of the
' loop with the new item, whose MasterData is still Nothing. Only the second path goes to the
' database.
SetProperties:

                ''#### Determine if the Proc should be called to get the Master Table 
                If MyCache.MasterData Is Nothing Then

                    ''#### We have a new cache item so lets set the CacheItemID
                    MyCache.CacheItemID = DateTime.Now.Ticks()
                    ''#### Set the QueryTimeout parameter
                    MyCache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetModel)
                    ''#### Set the cache expiry parameter 
                    MyCache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetModel)
                    ''#### Set the MaxRows parameter 
                    MyCache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetModel)

                    ''#### Calling Db
                    Dim DBConnection As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim SqlAdapter As New SqlDataAdapter
                    Dim DS As New DataTable
                    ' Ticks are 100-nanosecond units, so calls made at different instants get
                    ' different history IDs.
                    Dim HistoryID As Long = DateTime.Now.Ticks()
                    MyCache.Parameters = MyCache.SQLParameters

                    Try

                        ' Shown only when the database is called. The outer Finally hides it on
                        ' every path.
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A False from OpenConn is turned into an exception, so a connection
                        ' failure ends in Finalise with ex set, like any other error.
                        If DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(DBConnection.ConnectionError)
                        End If
                        sqlCmd = New SqlCommand
                        With sqlCmd
                            .Connection = DBConnection.Conn
                            .CommandType = CommandType.StoredProcedure
                            ' The timeout, expiry and row limit were all read for the same key
                            ' just above, so the command and the cache item share one
                            ' configuration.
                            .CommandTimeout = MyCache.QueryTimeout
                            .CommandText = MyCache.ProcName
                            .Parameters.AddRange(MyCache.SQLParameters.ToArray)
                        End With

                        SqlAdapter.SelectCommand = sqlCmd

                        ' BeginLoadData turns off notifications, index upkeep and constraint
                        ' checks while Fill loads rows. EndLoadData turns them back on and can
                        ' throw if the loaded rows break a constraint.
                        DS.BeginLoadData()
                        SqlAdapter.Fill(DS)

                        DS.EndLoadData()

                        ''#### Determine if we have exceed the MaxCacheItemRows (if set) and trim the results if required
                        Dim rowcount = DS.Rows.Count
                        ' MaxRows is nullable, and a comparison with Nothing is not True, so an
                        ' unset MaxRows never trims. For example, 1200 rows with MaxRows 1000
                        ' keeps the first 1000 and sets IsMaxRows.
                        If rowcount > MyCache.MaxRows Then
                            MyCache.IsMaxRows = True
                            ' With MaxRows 0 and any rows, Take gives an empty sequence and
                            ' CopyToDataTable throws on an empty source. The generic catch then
                            ' turns that into a failed result.
                            DS = DS.AsEnumerable.Take(MyCache.MaxRows.Value).CopyToDataTable
                        End If

                        ''#### Set the dataset as the MasterData Table so we can then apply any req'd filters etc
                        MyCache.MasterData = DS

                        ''#### Add the entry to the Cache
                        CacheItemList.Add(MyCache)

                        ''#### Finalise the call and Exit
                        MyCache.Finalise(ErrorPosition, HistoryID)

                    Catch myex As SqlException
                        ' Add comes after Fill, so an item whose call failed is never cached. The
                        ' Success check below returns it as it is, without ApplyLinq.
                        MyCache.Finalise(ErrorPosition, HistoryID, sqlException:=myex)
                    Catch ex As Exception
                        MyCache.Finalise(ErrorPosition, HistoryID, exception:=ex)
                    Finally
                        ''#### Close and dispose the db connection
                        If DBConnection IsNot Nothing Then
                            ' The connection is closed in Finally, so it is released even when
                            ' Fill or the parameter setup throws.
                            DBConnection.CloseConn()
                        End If

                        ''#### Ensure all resources are released
                        DBConnection.Dispose()
                        SqlAdapter.Dispose()
                    End Try

                    ''#### If we failed on the proc call then exit now
                    If MyCache.Success = False Then Return MyCache

                End If

                ''############################################################
                ''##### CHECK FOR MAX ROWS AND HANDLE ACCORDINGLY 
                ''############################################################
                If MyCache.IsMaxRows = True Then APSV.HandleDALIsMaxRows?.Invoke(MyCache)

                ''########################
                ''#### APPLY ANY FILTERS
                ''########################

                Return MyCache.ApplyLinq(AssetTypeID, AssetModelName, IsActive, HazardGroupID, SmartMeterGroupID)
            Finally
                ' This runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function


#End Region

#Region "Save"
        ''' <summary>
        ''' Inserts or updates an asset model through usp_SaveAssetModel. The new or existing ID
        ''' comes back in ReturnValue, and a failure is reported in the returned ProcResult, not
        ''' thrown.
        ''' </summary>
        Public Function Save(ByVal AssetModelID As Integer? _
                            , ByVal AssetModelName As String _
                            , ByVal AssetTypeID As Integer? _
                            , ByVal HasModuleSerialNo As Boolean _
                            , ByVal IsActive As Boolean _
                            , ByVal AssetModelText As String _
                            , ByVal HazardGroupID As Integer? _
                            , ByVal SmartMeterGroupID As Integer?
                             ) As ProcResult
            ''#########################################################
            ''#### Setup Parameters and other initialisation
            ''#########################################################
            Dim sqlinParams As New List(Of SqlParameter)
            Dim ErrorPosition As String = Nothing
            Dim MyResult As ProcResult

            ''#### Update the Cache activity datetime
            APSV.LastActivityDateTime = DateTime.Now

            Try

                ''#########################################################
                ''#### Add Parameters
                ''#########################################################
                sqlinParams.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.InputOutput, AssetModelID))
                sqlinParams.Add(ParameterHelper.CreateParameter("AssetModelName", SqlDbType.VarChar, ParameterDirection.Input, AssetModelName))
                sqlinParams.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
                sqlinParams.Add(ParameterHelper.CreateParameter("HasModuleSerialNo", SqlDbType.Bit, ParameterDirection.Input, HasModuleSerialNo))
                sqlinParams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                sqlinParams.Add(ParameterHelper.CreateParameter("AssetModelText", SqlDbType.VarChar, ParameterDirection.Input, AssetModelText))
                sqlinParams.Add(ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, HazardGroupID))
                sqlinParams.Add(ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, SmartMeterGroupID))

                ''#### Create a SaveLog type entry for the Save and then save it  
                MyResult = New ProcResult() With {
                    .ProcName = "usp_SaveAssetModel",
                    .RootName = "AssetModel",
                    .Parameters = sqlinParams,
                    .ProcType = ProcType.SAVE
                    }

                ' Hidden in the outer Finally, so it is cleared even when building the parameters
                ' throws.
                APSV.ShowDALHourGlass?.Invoke()

                ''####################################
                ''#### Call the DB Stored proc
                ''####################################
                Dim DBConnection As New Connection
                Dim sqlCmd As SqlCommand

                ''#### Get the historyid (also used for the SaveID)
                Dim HistoryID As Long = DateTime.Now.Ticks()

                ' ExpireSaveRelatedCache sits in Finally, so related caches are expired whether
                ' the save succeeds, fails or throws.
                Try
                    If DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(DBConnection.ConnectionError)
                    End If
                    sqlCmd = New SqlCommand
                    With sqlCmd
                        .Connection = DBConnection.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' This is the same key that is passed to DBWebCacheExpiry.Save below.
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAssetModel)
                        .CommandText = MyResult.ProcName
                        .Parameters.AddRange(sqlinParams.ToArray)
                        .ExecuteNonQuery()

                        ' The output value is only readable after ExecuteNonQuery. DBNull means
                        ' the procedure returned no ID, and the throw is caught below, so the
                        ' caller gets a failed ProcResult rather than an exception.
                        If .Parameters("@AssetModelID").Value Is DBNull.Value Then Throw New Exception("No value was returned for AssetModelID")
                        ' The parameter is declared InputOutput, so a Nothing ID goes in as null
                        ' and the procedure's ID comes back here.
                        MyResult.ReturnValue = DirectCast(.Parameters("@AssetModelID").Value, Integer?)

                    End With

                    ''########## Update the last application activity on the DB connection
                    If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16183)

                    ''#### Finalise the proc result
                    MyResult.Finalise(ErrorPosition, HistoryID)
                Catch Sqlex As SqlException
                    MyResult.Finalise(ErrorPosition, HistoryID, sqlException:=Sqlex)
                Catch ex As Exception
                    MyResult.Finalise(ErrorPosition, HistoryID, exception:=ex)
                Finally
                    ''#### Expire related cache
                    CacheExpiry.ExpireSaveRelatedCache()

                    ''#### Close and dispose the db connection
                    If DBConnection IsNot Nothing Then
                        DBConnection.CloseConn()
                    End If

                    ''#### Ensure all resources are released
                    DBConnection.Dispose()
                End Try

                ''#### Now return the procresult
                Return MyResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#Region "Delete"
        ''' <summary>
        ''' Deletes an asset model through usp_DeleteAssetModel. A failure is reported in the
        ''' returned ProcResult, not thrown.
        ''' </summary>
        Public Function Delete(ByVal AssetModelID As Integer?
                             ) As ProcResult
            ''#########################################################
            ''#### Setup Parameters and other initialisation
            ''#########################################################
            Dim sqlinParams As New List(Of SqlParameter)
            Dim ErrorPosition As String = Nothing
            Dim MyResult As ProcResult

            ''#### Update the Cache activity datetime
            APSV.LastActivityDateTime = DateTime.Now

            Try

                ''#########################################################
                ''#### Add Parameters
                ''#########################################################
                sqlinParams.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))

                ''#### Create a SaveLog type entry for the Save and then save it  
                MyResult = New ProcResult() With {
                    .ProcName = "usp_DeleteAssetModel",
                    .RootName = "AssetModel",
                    .Parameters = sqlinParams,
                    .ProcType = ProcType.DELETE
                    }

                ' Hidden in the outer Finally, so it is cleared on every exit.
                APSV.ShowDALHourGlass?.Invoke()

                ''####################################
                ''#### Call the DB Stored proc
                ''####################################
                Dim DBConnection As New Connection
                Dim sqlCmd As SqlCommand

                ''#### Get the historyid (also used for the SaveID)
                Dim HistoryID As Long = DateTime.Now.Ticks()

                ' ExpireDeleteRelatedCache sits in Finally, so related caches are expired whether
                ' the delete succeeds or fails.
                Try
                    If DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(DBConnection.ConnectionError)
                    End If
                    sqlCmd = New SqlCommand
                    With sqlCmd
                        .Connection = DBConnection.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteAssetModel)
                        .CommandText = MyResult.ProcName
                        .Parameters.AddRange(sqlinParams.ToArray)
                        ' No output is read, so success here only means the procedure ran without
                        ' an exception.
                        .ExecuteNonQuery()

                    End With

                    ''########## Update the last application activity on the DB connection
                    If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16172)

                    ''#### Finalise the proc result
                    MyResult.Finalise(ErrorPosition, HistoryID)
                Catch Sqlex As SqlException
                    MyResult.Finalise(ErrorPosition, HistoryID, sqlException:=Sqlex)
                Catch ex As Exception
                    MyResult.Finalise(ErrorPosition, HistoryID, exception:=ex)
                Finally
                    ''#### Expire related cache
                    CacheExpiry.ExpireDeleteRelatedCache()

                    ''#### Close and dispose the db connection
                    If DBConnection IsNot Nothing Then
                        DBConnection.CloseConn()
                    End If

                    ''#### Ensure all resources are released
                    DBConnection.Dispose()
                End Try

                ''#### Return the procresult
                Return MyResult
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#End Region

    End Class

End Namespace
