#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

#End Region

Namespace Silos.SalesOrderLine_ProcessingDestructionList

	''' <summary>
	''' Cached result of the destruction list query plus the seven values it was fetched with.
	''' MasterData holds the rows.
	''' </summary>
	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Cache Parameters "

		Public Property DateFrom As Date?
		Public Property DateTo As Date?
		Public Property AssetModelID As Integer?
		Public Property AssetTypeID As Integer?
		Public Property ConsignmentClientID As Integer?
		Public Property ServiceContractID As Integer?
		Public Property ServiceTypeID As Integer?

		''' <summary>
		''' Builds new SqlParameter objects on every read, so each command gets its own set. A
		''' SqlParameter can belong to only one parameter collection.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
				 ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
				 ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
				 ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
				 ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
				 ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
				 ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
				 ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim results As New List(Of SqlParameter)
				results.AddRange(SQLParameters)
				Return results
			End Get
		End Property

#End Region

#Region " Constructor "

		Public Sub New()
			' Empty constructor for static GetView
		End Sub

		Public Sub New(
		 ByVal DateFrom As Date?,
		 ByVal DateTo As Date?,
		 ByVal AssetModelID As Integer?,
		 ByVal AssetTypeID As Integer?,
		 ByVal ConsignmentClientID As Integer?,
		 ByVal ServiceContractID As Integer?,
		 ByVal ServiceTypeID As Integer?)
			Me.DateFrom = DateFrom
			Me.DateTo = DateTo
			Me.AssetModelID = AssetModelID
			Me.AssetTypeID = AssetTypeID
			Me.ConsignmentClientID = ConsignmentClientID
			Me.ServiceContractID = ServiceContractID
			Me.ServiceTypeID = ServiceTypeID
		End Sub

		''' <summary>
		''' Returns a new item whose rows are this item's MasterData narrowed by the four arguments.
		''' The date range and consignment client are kept from this item. A Nothing argument leaves
		''' that column unfiltered.
		''' </summary>
		Public Function ApplyLinq(
		 ByVal AssetModelID As Integer?,
		 ByVal AssetTypeID As Integer?,
		 ByVal ServiceContractID As Integer?,
		 ByVal ServiceTypeID As Integer?) As CacheItem
			Dim result As New CacheItem(DateFrom, DateTo, Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID, Me.ServiceContractID, Me.ServiceTypeID)
			result.AssetModelID = AssetModelID
			result.AssetTypeID = AssetTypeID
			result.ServiceContractID = ServiceContractID
			result.ServiceTypeID = ServiceTypeID
			' Cache metadata is copied so the result reports the same ID, expiry and row-cap state
			' as the cached source.
			result.CacheItemID = CacheItemID
			result.CacheExpiryMins = CacheExpiryMins
			result.ExpiryDateTime = ExpiryDateTime
			result.ProcName = ProcName
			result.RootName = RootName
			result.RootDisplayName = RootDisplayName
			result.IsMaxRows = IsMaxRows
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim linqResult As IEnumerable(Of DataRow)
				Try
					' When a filter is set, a row with a null value in that column compares as
					' Nothing and is dropped. Example: AssetTypeID 3 keeps only rows whose
					' ASSETTYPEID is 3.
					linqResult = (From row In MasterData
												Where (If(result.AssetModelID Is Nothing,
														True, row.Field(Of Integer?)(Fields.ASSETMODELID) = result.AssetModelID) AndAlso
														If(result.AssetTypeID Is Nothing,
														True, row.Field(Of Integer?)(Fields.ASSETTYPEID) = result.AssetTypeID) AndAlso
														If(result.ServiceContractID Is Nothing,
														True, row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = result.ServiceContractID) AndAlso
														If(result.ServiceTypeID Is Nothing,
														True, row.Field(Of Integer?)(Fields.SERVICETYPEID) = result.ServiceTypeID)
												)
												Select row)
				Catch ex As Exception
					Throw New Exception($"Linq filtering exception for SalesOrderLine_ProcessingDestructionList", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
				' supplies the same columns with zero rows.
				If linqResult IsNot Nothing AndAlso linqResult.Count > 0 Then
					result.MasterData = linqResult.CopyToDataTable
				Else
					result.MasterData = MasterData.Clone
				End If
			Else
				' copy in case CGMD in cache is disposed for any reason
				result.MasterData = MasterData.Copy
			End If
			Return result
		End Function

#End Region

	End Class

End Namespace
