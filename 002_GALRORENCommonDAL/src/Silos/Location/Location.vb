' Reads locations through usp_GetLocation, optionally narrowed to one LocationID, and caches each
' resulting DataTable in a list held by the API instance. API.Get evicts expired entries, then
' looks for a reusable one: an untruncated entry loaded without a LocationID, or one whose
' LocationID passes GeneralHelpers.ExactMatch against the request. On a miss it runs the procedure
' with the LocationID parameter, caps the rows at MaxRows and stores the item. Every successful
' return goes through CacheItem.ApplyLinq, which builds a new item holding only the rows for the
' requested LocationID, so callers receive a new table rather than the cached one.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Constants

Namespace Silos.Location


Public Class CacheExpiry
End Class


#Region " API "

Public Class API

    ''' <summary>
    ''' Set once by the constructor and used only to open the connection in Get.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Cached location results for this instance, each tagged with the LocationID it was loaded
    ''' for.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Location"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry has this id; no match or duplicates give
            ' False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' LocationID Nothing asks for all locations; the same value goes to the new item, the
    ''' procedure parameter and the final filter.
    ''' </summary>
    Public Function [Get](Optional ByVal LocationID As System.Nullable(Of Integer) = Nothing) As CacheItem

        Dim result As CacheItem = New CacheItem(LocationID)
        result.ProcName = "usp_GetLocation"
        result.RootName = "Location"
        result.RootDisplayName = "Location"

        Dim Cacheing_ErrorMessage As String = Nothing


        APSV.LastActivityDateTime = Date.Now
        Try

            '#### remove all the expired items from the list
            For i As Integer = 1 To CacheItemList.Count
                Dim _item As CacheItem = Nothing
                ' The bound is read once, so each item present at the start is taken once and put
                ' back only while its ExpiryDateTime is after now.
                If CacheItemList.TryTake(_item) AndAlso _item.ExpiryDateTime > Date.Now Then CacheItemList.Add(_item)
            Next

            '#### try to find a match from the remaining cached items
            Dim potentialItems = From item In CacheItemList Order By item.ExpiryDateTime Descending
            For Each potentialItem In potentialItems
                ' A truncated entry may lack rows for other ids, so it is reused only when
                ' ExactMatch pairs its LocationID with the request.
                If potentialItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(potentialItem.LocationID, LocationID) Then
                        result = potentialItem
                        Exit For
                    End If
                Else
                    ' An untruncated entry loaded with no LocationID can serve any request, since
                    ' ApplyLinq filters its rows afterwards.
                    If potentialItem.LocationID Is Nothing OrElse GeneralHelpers.ExactMatch(potentialItem.LocationID, LocationID) Then
                        result = potentialItem
                        Exit For
                    End If
                End If
            Next

            '#### no cached item exists, so get from the DB
            If result.MasterData Is Nothing Then

                ' Current-time ticks become the id checked by CacheExists.
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLocation)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLocation)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLocation)

                Dim dao As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim sqlCMD As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDA As Microsoft.Data.SqlClient.SqlDataAdapter = New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim executionID As Long = Date.Now.Ticks

                ' SQLParameters builds a new Int input parameter on each read, carrying LocationID
                ' or Nothing.
                result.Parameters = result.SQLParameters
                Try

                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open throws with ConnectionError, caught below and given to
                    ' Finalise.
                    If Not dao.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dao.ConnectionError)

                    sqlCMD = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = dao.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    sqlCMD.Parameters.AddRange(result.SQLParameters.ToArray)
                    sqlDA.SelectCommand = sqlCMD
                    dt.BeginLoadData()
                    sqlDA.Fill(dt)
                    dt.EndLoadData()

                    '#### Handle MaxRows
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        ' Keeps the first MaxRows rows: 800 rows with MaxRows 500 leaves 500 and
                        ' sets IsMaxRows, which then limits reuse to matching ids.
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt
                    ' Cached only after a successful fill, so failures leave no entry.
                    CacheItemList.Add(result)

                    '#### Finalise
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, Nothing, Nothing, False)

                Catch ex_sql As Microsoft.Data.SqlClient.SqlException
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, Nothing, ex_sql, False)
                Catch ex As Exception
                    result.Finalise(Cacheing_ErrorMessage, executionID, Nothing, ex, Nothing, False)
                Finally
                    If dao IsNot Nothing Then dao.CloseConn()
                    dao.Dispose()
                    sqlDA.Dispose()
                End Try

                ' Failures return unfiltered and skip the MaxRows callback; the outer Finally
                ' still hides the hourglass.
                If result.Success = False Then Return result
            End If


            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            ' Hands back a filtered copy instead of the cached item: a hit on the full table with
            ' request 5 returns only rows whose LOCATIONID is 5.
            Return result.ApplyLinq(LocationID)

        Finally
            ' Runs on every exit, including cache hits where the show callback never ran.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

#End Region

End Namespace

Namespace Silos.Location
	''' <summary>
	''' Cache entry for location results; LocationID serves as both the procedure argument and the
	''' row filter.
	''' </summary>
	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public Property LocationID As Integer?

		''' <summary>
		''' Built fresh on each read from the current LocationID.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
					GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID)
				}
			End Get
		End Property

		''' <summary>
		''' Holds the same single LocationID parameter as SQLParameters, so its count is 1 whenever
		''' ApplyLinq checks it.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim ParamList As New List(Of SqlClient.SqlParameter)
				ParamList.AddRange(SQLParameters)
				Return ParamList
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(LocationID As Integer?)
			Me.LocationID = LocationID

		End Sub

		''' <summary>
		''' Returns a new item with this item's metadata and a table filtered to the given
		''' LocationID; this item and its MasterData are only read.
		''' </summary>
		Public Function ApplyLinq(LocationID As Integer?) As CacheItem

			Dim NewCacheItem As New CacheItem(Me.LocationID)
			' The requested id replaces the one passed to the constructor, so the returned item
			' reports what the caller asked for.
			NewCacheItem.LocationID = LocationID
			NewCacheItem.CacheItemID = Me.CacheItemID
			NewCacheItem.CacheExpiryMins = Me.CacheExpiryMins
			NewCacheItem.ExpiryDateTime = Me.ExpiryDateTime
			NewCacheItem.ProcName = Me.ProcName
			NewCacheItem.RootName = Me.RootName
			NewCacheItem.RootDisplayName = Me.RootDisplayName
			NewCacheItem.IsMaxRows = Me.IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

				'Table level filtering
				Dim result As IEnumerable(Of DataRow)
				Try
					' Nothing keeps every row; otherwise a row stays when its LOCATIONID equals
					' the id. Rows with ids 3, 5, 5 and a request for 5 leave two rows.
					result = (From row In MasterData
							Where (NewCacheItem.LocationID Is Nothing OrElse (NewCacheItem.LocationID IsNot Nothing AndAlso NewCacheItem.LocationID = row.Field(Of Integer?)(Fields.LOCATIONID)))
							Select row).ToList()
				Catch ex As Exception
					' Wraps failures such as a missing LOCATIONID column or one of another type,
					' keeping the original as the inner exception.
					Throw New Exception("Linq filtering exception for Location", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so no match falls back to Clone,
				' which keeps the columns but no rows; a request for 7 against ids 3, 5, 5 gives
				' an empty table.
				If result IsNot Nothing AndAlso result.Count > 0 Then
					NewCacheItem.MasterData = result.CopyToDataTable
				Else
					NewCacheItem.MasterData = MasterData.Clone
				End If
			Else
				' Copy duplicates both the columns and the rows.
				NewCacheItem.MasterData = MasterData.Copy
			End If

			Return NewCacheItem

		End Function

	End Class
End Namespace

Namespace Silos.Location
	Public Module Fields
		''' <summary>
		''' Column names of the location table; ApplyLinq filters on LOCATIONID.
		''' </summary>
		Public LOCATIONID As String = "LOCATIONID"
		Public LOCATIONNAME As String = "LOCATIONNAME"
	End Module
End Namespace
