Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetStatus
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "AssetStatus"
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Sub New(appDbCredentials As AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](
			Optional ByVal AssetStatusID As Integer? = Nothing,
			Optional ByVal CanBeServiceContractTransfer As Boolean = Nothing,
			Optional ByVal IsAllCheckedInAndNotTransferred As Boolean = Nothing,
			Optional ByVal IsAllInStock As Boolean = Nothing,
			Optional ByVal IsNotComposite As Boolean = Nothing,
			Optional ByVal CanBeDispatchApproval As Boolean = Nothing,
			Optional ByVal CompositeCanBeDestructionApproval As Boolean = Nothing,
			Optional ByVal IsAllRepatAsset As Boolean = Nothing
		) As CacheItem

			Dim result As New CacheItem(
			AssetStatusID,
			CanBeServiceContractTransfer,
			IsAllCheckedInAndNotTransferred,
			IsAllInStock,
			IsNotComposite,
			CanBeDispatchApproval,
			CompositeCanBeDestructionApproval,
			IsAllRepatAsset
			)

			result.ProcName = "usp_GetAssetStatus"
			result.RootName = "AssetStatus"
			result.RootDisplayName = "AssetStatus"

			Dim auditID As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try

				For i As Integer = 1 To CacheItemList.Count
					Dim resultInCache As CacheItem = Nothing
					If CacheItemList.TryTake(resultInCache) AndAlso resultInCache.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(resultInCache)
				Next
				For Each cachedResult In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
					If cachedResult.IsMaxRows Then
						If Not GeneralHelpers.ExactMatch(cachedResult.AssetStatusID, AssetStatusID) OrElse
						Not GeneralHelpers.ExactMatch(cachedResult.CanBeServiceContractTransfer, CanBeServiceContractTransfer) OrElse
						Not GeneralHelpers.ExactMatch(cachedResult.IsAllCheckedInAndNotTransferred, IsAllCheckedInAndNotTransferred) OrElse
						Not GeneralHelpers.ExactMatch(cachedResult.IsAllInStock, IsAllInStock) OrElse
						Not GeneralHelpers.ExactMatch(cachedResult.IsNotComposite, IsNotComposite) OrElse
						Not GeneralHelpers.ExactMatch(cachedResult.CanBeDispatchApproval, CanBeDispatchApproval) OrElse
						Not GeneralHelpers.ExactMatch(cachedResult.CompositeCanBeDestructionApproval, CompositeCanBeDestructionApproval) OrElse
						Not GeneralHelpers.ExactMatch(cachedResult.IsAllRepatAsset, IsAllRepatAsset) Then
							Continue For
						End If

						result = cachedResult
						Exit For

					Else

						If (
							(cachedResult.AssetStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedResult.AssetStatusID, AssetStatusID)) AndAlso
							(cachedResult.CanBeServiceContractTransfer = False OrElse cachedResult.CanBeServiceContractTransfer = CanBeServiceContractTransfer) AndAlso
							(cachedResult.IsAllCheckedInAndNotTransferred = False OrElse cachedResult.IsAllCheckedInAndNotTransferred = IsAllCheckedInAndNotTransferred) AndAlso
							(cachedResult.IsAllInStock = False OrElse cachedResult.IsAllInStock = IsAllInStock) AndAlso
							(cachedResult.IsNotComposite = False OrElse cachedResult.IsNotComposite = IsNotComposite) AndAlso
							(cachedResult.CanBeDispatchApproval = False OrElse cachedResult.CanBeDispatchApproval = CanBeDispatchApproval) AndAlso
							(cachedResult.CompositeCanBeDestructionApproval = CompositeCanBeDestructionApproval) AndAlso
							(cachedResult.IsAllRepatAsset = False OrElse cachedResult.IsAllRepatAsset = IsAllRepatAsset)
							) Then
							result = cachedResult
							Exit For
						End If

					End If
				Next

				If result.MasterData Is Nothing Then

					result.CacheItemID = DateTime.Now.Ticks
					result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetStatus)
					result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetStatus)
					result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetStatus)

					Dim connection As New Connection

					Dim comm As SqlCommand
					Dim da As New SqlDataAdapter
					Dim masterData As New DataTable

					Dim localCallPerfTicks As Long = DateTime.Now.Ticks

					result.Parameters = result.SQLParameters

					Try

						APSV.ShowDALHourGlass?.Invoke()

						If connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)
						comm = New SqlCommand With {
							.Connection = connection.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = result.QueryTimeout,
							.CommandText = result.ProcName
						}
						comm.Parameters.AddRange(result.SQLParameters.ToArray)
						da.SelectCommand = comm

						masterData.BeginLoadData()
						da.Fill(masterData)
						masterData.EndLoadData()

						'adjust rowtotal
						Dim rowCount As Integer = masterData.Rows.Count

						If rowCount > result.MaxRows Then
							result.IsMaxRows = True
							masterData = (From row In masterData Take result.MaxRows).CopyToDataTable
						End If

						result.MasterData = masterData

						CacheItemList.Add(result)

						result.Finalise(auditID, localCallPerfTicks, Nothing, Nothing, Nothing, False)

					Catch ex As SqlException

						result.Finalise(auditID, localCallPerfTicks, Nothing, Nothing, ex, False)

					Catch ex As Exception

						result.Finalise(auditID, localCallPerfTicks, Nothing, ex, Nothing, False)

					Finally

						If connection IsNot Nothing Then connection.CloseConn()
						connection.Dispose()
						da.Dispose()

					End Try

					If result.Success = False Then Return result
				End If

				If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

				Return result.ApplyLinq(AssetStatusID, CanBeServiceContractTransfer, IsAllCheckedInAndNotTransferred, IsAllInStock, IsNotComposite, CanBeDispatchApproval, IsAllRepatAsset)
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

	End Class

	Public Class CacheExpiry
	End Class

End Namespace
