' Holds the filter values for one stocktake asset list request along with its cached result table,
' and turns those values into seven SQL input parameters in a fixed order. ApplyLinq builds a new
' item that keeps this item's dates, consignment client and cache settings, swaps in four
' caller-given IDs, and narrows the cached MasterData rows in memory by those IDs, leaving the
' cached item itself untouched.
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ProcessingStocktakeAssetList
Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property DateFrom As Date?

	Public Property DateTo As Date?

	Public Property AssetModelID As Integer?

	Public Property AssetTypeID As Integer?

	Public Property ConsignmentClientID As Integer?

	Public Property ServiceContractID As Integer?

	Public Property ServiceTypeID As Integer?


	''' <summary>
	''' Builds a new list on every read, so each caller gets its own list; a null property is passed
	''' to CreateParameter as it is.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)

		Get
			Return new List(Of SqlParameter) from
				{
					Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
					Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
					Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
					Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
					Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
					Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
					Helpers.ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
				}
		End Get
	End Property


	''' <summary>
	''' Copies the SQLParameters entries into a separate list; with seven entries it is never empty,
	''' so ApplyLinq takes its filtering branch.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property


	Public Sub New()
		MyBase.New
	End Sub

	Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal AssetModelID As Integer?, ByVal AssetTypeID As Integer?, ByVal ConsignmentClientID As Integer?, ByVal ServiceContractID As Integer?, ByVal ServiceTypeID As Integer?)
		MyBase.New
		Me.DateFrom = DateFrom
		Me.DateTo = DateTo
		Me.AssetModelID = AssetModelID
		Me.AssetTypeID = AssetTypeID
		Me.ConsignmentClientID = ConsignmentClientID
		Me.ServiceContractID = ServiceContractID
		Me.ServiceTypeID = ServiceTypeID
	End Sub

	''' <summary>
	''' The arguments replace the four ID filters even when they are Nothing, so passing Nothing for
	''' AssetTypeID drops that filter instead of keeping Me.AssetTypeID.
	''' </summary>
	Public Function ApplyLinq(ByVal AssetModelID As Integer?, ByVal AssetTypeID As Integer?, ByVal ServiceContractID As Integer?, ByVal ServiceTypeID As Integer?) As CacheItem
		Dim result = New CacheItem(Me.DateFrom, Me.DateTo, Me.AssetModelID, Me.AssetTypeID, Me.ConsignmentClientID, Me.ServiceContractID, Me.ServiceTypeID)
		result.AssetModelID = AssetModelID
		result.AssetTypeID = AssetTypeID
		result.ServiceContractID = ServiceContractID
		result.ServiceTypeID = ServiceTypeID
		' Cache metadata is copied so the filtered result reports the same ID, expiry and max-rows
		' state as the cached item.
		result.CacheItemID = CacheItemID
		result.CacheExpiryMins = CacheExpiryMins
		result.ExpiryDateTime = ExpiryDateTime
		result.ProcName = ProcName
		result.RootName = RootName
		result.RootDisplayName = RootDisplayName
		result.IsMaxRows = IsMaxRows


		'now apply the filter
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			' A null filter lets every row through, while a set filter keeps only equal values:
			' AssetTypeID 3 keeps rows whose ASSETTYPEID is 3 and drops rows with 5 or a null
			' column.
			Dim enumResult As IEnumerable(Of DataRow)
			Try

				' ToList runs the query here, before the Count and CopyToDataTable calls below.
				' The Try therefore covers a missing column or a bad cast during the read, not
				' only building the query.
				enumResult = (From row In MasterData
							Where If (result.AssetModelID Is Nothing, True, If (result.AssetModelID Is Nothing, False, row.Field(Of Integer?)(Fields.ASSETMODELID) = result.AssetModelID)) AndAlso
								If (result.AssetTypeID Is Nothing, True, If (result.AssetTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.ASSETTYPEID) = result.AssetTypeID)) AndAlso
								If (result.ServiceContractID Is Nothing, True, If (result.ServiceContractID Is Nothing, False, row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = result.ServiceContractID)) AndAlso
								If (result.ServiceTypeID Is Nothing, True, If (result.ServiceTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.SERVICETYPEID) = result.ServiceTypeID))
							Select row).ToList()

			Catch Ex As Exception
				Throw New Exception("Linq filtering exception for SalesOrderLine_ProcessingStocktakeAssetList", Ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies
			' an empty table with the same columns.
			If enumResult IsNot Nothing AndAlso enumResult.Count > 0 Then
				result.MasterData = enumResult.CopyToDataTable
			Else
				result.MasterData = MasterData.Clone
			End If

		Else
			' Copy duplicates the rows and schema so the result never shares its table with the
			' cached item.
			result.MasterData = MasterData.Copy()
		End If

		Return result

	End Function

End Class

End Namespace
