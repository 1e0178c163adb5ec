' Holds the filter and flag values for a cached stock-cage mixed-asset list, turns them into SQL
' input parameters, and derives narrower cache items in memory. The properties are set one by one
' or all at once through the positional constructor. SQLParameters reads them back as a parameter
' list in that same order. ApplyLinq builds a new item from the current one, replaces the thirteen
' flag-style values with its arguments, and carries over the inherited cache metadata. It then
' fills the new item's MasterData with only those rows of this item's MasterData that pass the new
' values, leaving the source item as it was.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_StockCageMixedAssetList
	''' <summary>
	''' Inherits CacheItemID, CacheExpiryMins, ExpiryDateTime, ProcName, RootName, RootDisplayName,
	''' IsMaxRows and MasterData from Framework.CacheItem. ApplyLinq reads all of these from the
	''' current item.
	''' </summary>
	Public Class CacheItem
		Inherits Framework.CacheItem

#Region " Public Properties "

		''' <summary>
		''' The Filter* values, LocationID, StockLocationName and StocktakeID only go into the SQL
		''' parameters. ApplyLinq copies them unchanged and never tests rows against them.
		''' </summary>
		Public Property FilterAssetSerialNo() As String
		Public Property FilterConsignmentClientID() As Integer?
		Public Property FilterDispatchOrderID() As Integer?
		Public Property FilterSalesOrderID() As Integer?
		Public Property FilterServiceContractID() As Integer?
		''' <summary>
		''' In ApplyLinq, each HasMixed* flag and IsNotInternal works the same way. True keeps only
		''' rows whose matching Boolean column is True, and False puts no condition on that column.
		''' </summary>
		Public Property HasMixedAsset() As Boolean
		Public Property HasMixedAssetModel() As Boolean
		Public Property HasMixedAssetStatus() As Boolean
		Public Property HasMixedAssetType() As Boolean
		Public Property HasMixedConsignmentClient() As Boolean
		Public Property HasMixedServiceContract() As Boolean
		Public Property LocationID() As Integer?
		Public Property StockLocationName() As String
		Public Property IsNotInternal() As Boolean
		''' <summary>
		''' In ApplyLinq, Nothing means no name condition. Any other value, including an empty
		''' string, is compared against the row's column case-insensitively.
		''' </summary>
		Public Property HandlingUnitStockLocationName() As String
		Public Property StocktakeID() As Integer?
		Public Property HasMixedFailureCategory() As Boolean
		Public Property HasMixedForeignAsset() As Boolean
		''' <summary>
		''' In ApplyLinq, Nothing means no condition. A value keeps only rows whose
		''' STOCKLOCATIONSTOCKLOCATIONID column equals it.
		''' </summary>
		Public Property StockLocationStockLocationID() As Integer?
		Public Property HasMixedOwnerClient() As Boolean
		Public Property HasMixedRepatriation() As Boolean

		''' <summary>
		''' Builds a new list on each read, with one Input parameter per property, 21 in all. Each
		''' parameter is named exactly as its property, and nullable and string values are handed to
		''' ParameterHelper.CreateParameter as they are.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
				 ParameterHelper.CreateParameter("FilterAssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, Me.FilterAssetSerialNo),
				ParameterHelper.CreateParameter("FilterConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.FilterConsignmentClientID),
				ParameterHelper.CreateParameter("FilterDispatchOrderID", SqlDbType.Int, ParameterDirection.Input, Me.FilterDispatchOrderID),
				ParameterHelper.CreateParameter("FilterSalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.FilterSalesOrderID),
				ParameterHelper.CreateParameter("FilterServiceContractID", SqlDbType.Int, ParameterDirection.Input, Me.FilterServiceContractID),
				ParameterHelper.CreateParameter("HasMixedAsset", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedAsset),
				ParameterHelper.CreateParameter("HasMixedAssetModel", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedAssetModel),
				ParameterHelper.CreateParameter("HasMixedAssetStatus", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedAssetStatus),
				ParameterHelper.CreateParameter("HasMixedAssetType", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedAssetType),
				ParameterHelper.CreateParameter("HasMixedConsignmentClient", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedConsignmentClient),
				ParameterHelper.CreateParameter("HasMixedServiceContract", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedServiceContract),
				ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
				ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.StockLocationName),
				ParameterHelper.CreateParameter("IsNotInternal", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotInternal),
				ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.HandlingUnitStockLocationName),
				ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, Me.StocktakeID),
				ParameterHelper.CreateParameter("HasMixedFailureCategory", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedFailureCategory),
				ParameterHelper.CreateParameter("HasMixedForeignAsset", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedForeignAsset),
				ParameterHelper.CreateParameter("StockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.StockLocationStockLocationID),
				ParameterHelper.CreateParameter("HasMixedOwnerClient", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedOwnerClient),
				ParameterHelper.CreateParameter("HasMixedRepatriation", SqlDbType.Bit, ParameterDirection.Input, Me.HasMixedRepatriation)
				}
			End Get
		End Property

		''' <summary>
		''' Returns a separate list filled from one read of SQLParameters, so it holds the same 21
		''' parameters. ApplyLinq tests this list for being non-empty before it filters rows.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim Parameters As New List(Of SqlParameter)
				Parameters.AddRange(Me.SQLParameters)

				Return Parameters
			End Get
		End Property

#End Region

#Region " Constructors "

		''' <summary>
		''' Leaves the strings and nullable IDs as Nothing and every flag False.
		''' </summary>
		Public Sub New()

		End Sub

		''' <summary>
		''' Arguments are positional, in the same order as the properties and SQLParameters. Because
		''' many Boolean and Integer? parameters sit next to each other, a swapped pair still
		''' compiles, so keep the order when adding a value.
		''' </summary>
		Public Sub New(ByVal FilterAssetSerialNo As String, ByVal FilterConsignmentClientID As Integer?, ByVal FilterDispatchOrderID As Integer?,
				ByVal FilterSalesOrderID As Integer?, ByVal FilterServiceContractID As Integer?, ByVal HasMixedAsset As Boolean, ByVal HasMixedAssetModel As Boolean,
				ByVal HasMixedAssetStatus As Boolean, ByVal HasMixedAssetType As Boolean, ByVal HasMixedConsignmentClient As Boolean, ByVal HasMixedServiceContract As Boolean,
				ByVal LocationID As Integer?, ByVal StockLocationName As String, ByVal IsNotInternal As Boolean, ByVal HandlingUnitStockLocationName As String,
				ByVal StocktakeID As Integer?, ByVal HasMixedFailureCategory As Boolean, ByVal HasMixedForeignAsset As Boolean, ByVal StockLocationStockLocationID As Integer?,
				ByVal HasMixedOwnerClient As Boolean, ByVal HasMixedRepatriation As Boolean)

			Me.FilterAssetSerialNo = FilterAssetSerialNo
			Me.FilterConsignmentClientID = FilterConsignmentClientID
			Me.FilterDispatchOrderID = FilterDispatchOrderID
			Me.FilterSalesOrderID = FilterSalesOrderID
			Me.FilterServiceContractID = FilterServiceContractID
			Me.HasMixedAsset = HasMixedAsset
			Me.HasMixedAssetModel = HasMixedAssetModel
			Me.HasMixedAssetStatus = HasMixedAssetStatus
			Me.HasMixedAssetType = HasMixedAssetType
			Me.HasMixedConsignmentClient = HasMixedConsignmentClient
			Me.HasMixedServiceContract = HasMixedServiceContract
			Me.LocationID = LocationID
			Me.StockLocationName = StockLocationName
			Me.IsNotInternal = IsNotInternal
			Me.HandlingUnitStockLocationName = HandlingUnitStockLocationName
			Me.StocktakeID = StocktakeID
			Me.HasMixedFailureCategory = HasMixedFailureCategory
			Me.HasMixedForeignAsset = HasMixedForeignAsset
			Me.StockLocationStockLocationID = StockLocationStockLocationID
			Me.HasMixedOwnerClient = HasMixedOwnerClient
			Me.HasMixedRepatriation = HasMixedRepatriation

		End Sub

#End Region

#Region " Public Methods "

		''' <summary>
		''' The arguments replace the matching values on the copy, and everything else comes from
		''' Me. Example: with HasMixedAsset True, HandlingUnitStockLocationName "cage1",
		''' StockLocationStockLocationID Nothing and every other flag False, only rows whose
		''' HASMIXEDASSET is True and whose handling-unit name upper-cases to "CAGE1" are kept,
		''' whatever flags Me held.
		''' </summary>
		Public Function ApplyLinq(ByVal HasMixedAsset As Boolean, ByVal HasMixedAssetModel As Boolean, ByVal HasMixedAssetStatus As Boolean, ByVal HasMixedAssetType As Boolean, ByVal HasMixedConsignmentClient As Boolean, ByVal HasMixedServiceContract As Boolean, ByVal IsNotInternal As Boolean, ByVal HandlingUnitStockLocationName As String, ByVal HasMixedFailureCategory As Boolean, ByVal HasMixedForeignAsset As Boolean, ByVal StockLocationStockLocationID As Integer?, ByVal HasMixedOwnerClient As Boolean, ByVal HasMixedRepatriation As Boolean) As CacheItem

			' These values reach the new item unchanged.
			Dim FilterConsignmentClientID As Integer? = Me.FilterConsignmentClientID
			Dim FilterDispatchOrderID As Integer? = Me.FilterDispatchOrderID
			Dim FilterSalesOrderID As Integer? = Me.FilterSalesOrderID
			Dim FilterServiceContractID As Integer? = Me.FilterServiceContractID
			Dim LocationID As Integer? = Me.LocationID
			Dim StockLocationName As String = Me.StockLocationName
			Dim StocktakeID As Integer? = Me.StocktakeID

			' Me's own flag values are passed here, but the With block below overwrites them with
			' the arguments. The result therefore reflects the arguments, not Me.
			Dim CacheItemFiltered As New CacheItem(Me.FilterAssetSerialNo,
					FilterConsignmentClientID, FilterDispatchOrderID, FilterSalesOrderID, FilterServiceContractID, Me.HasMixedAsset, Me.HasMixedAssetModel,
					Me.HasMixedAssetStatus, Me.HasMixedAssetType, Me.HasMixedConsignmentClient, Me.HasMixedServiceContract, LocationID, StockLocationName, Me.IsNotInternal,
					Me.HandlingUnitStockLocationName, StocktakeID, Me.HasMixedFailureCategory, Me.HasMixedForeignAsset, Me.StockLocationStockLocationID,
					Me.HasMixedOwnerClient, Me.HasMixedRepatriation)

			With CacheItemFiltered
					.HasMixedAsset = HasMixedAsset
					.HasMixedAssetModel = HasMixedAssetModel
					.HasMixedAssetStatus = HasMixedAssetStatus
					.HasMixedAssetType = HasMixedAssetType
					.HasMixedConsignmentClient = HasMixedConsignmentClient
					.HasMixedServiceContract = HasMixedServiceContract
					.IsNotInternal = IsNotInternal
					.HandlingUnitStockLocationName = HandlingUnitStockLocationName
					.HasMixedFailureCategory = HasMixedFailureCategory
					.HasMixedForeignAsset = HasMixedForeignAsset
					.StockLocationStockLocationID = StockLocationStockLocationID
					.HasMixedOwnerClient = HasMixedOwnerClient
					.HasMixedRepatriation = HasMixedRepatriation
					' Copying the base-class values gives the derived item the same cache ID,
					' expiry time, procedure and root names, and IsMaxRows as the source.
					.CacheItemID = Me.CacheItemID
					.CacheExpiryMins = Me.CacheExpiryMins
					.ExpiryDateTime = Me.ExpiryDateTime
					.ProcName = Me.ProcName
					.RootName = Me.RootName
					.RootDisplayName = Me.RootDisplayName
					.IsMaxRows = Me.IsMaxRows

					If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
							Dim rows As IEnumerable(Of DataRow)

							Try
									' Inside the query, the names refer to the method arguments,
									' which shadow the properties of the same name. Each clause
									' short-circuits, so a Boolean column is read only when its
									' flag is True. A DBNull in that column then makes Field(Of
									' Boolean) throw, and that error is wrapped below. A null
									' handling-unit name is compared as an empty string, so an
									' empty-string argument matches rows with a null or empty
									' name.
									rows = (From row In MasterData
																Where (Not HasMixedAsset OrElse (HasMixedAsset AndAlso row.Field(Of Boolean)(Fields.HASMIXEDASSET))) AndAlso
							 (Not HasMixedAssetModel OrElse (HasMixedAssetModel AndAlso row.Field(Of Boolean)(Fields.HASMIXEDASSETMODEL))) AndAlso
							 (Not HasMixedAssetStatus OrElse (HasMixedAssetStatus AndAlso row.Field(Of Boolean)(Fields.HASMIXEDASSETSTATUS))) AndAlso
							 (Not HasMixedAssetType OrElse (HasMixedAssetType AndAlso row.Field(Of Boolean)(Fields.HASMIXEDASSETTYPE))) AndAlso
							 (Not HasMixedConsignmentClient OrElse (HasMixedConsignmentClient AndAlso row.Field(Of Boolean)(Fields.HASMIXEDCONSIGNMENTCLIENT))) AndAlso
							 (Not HasMixedServiceContract OrElse (HasMixedServiceContract AndAlso row.Field(Of Boolean)(Fields.HASMIXEDSERVICECONTRACT))) AndAlso
							 (Not IsNotInternal OrElse (IsNotInternal AndAlso row.Field(Of Boolean)(Fields.ISNOTINTERNAL))) AndAlso
							 (HandlingUnitStockLocationName Is Nothing OrElse (HandlingUnitStockLocationName IsNot Nothing AndAlso (If(row.Field(Of String)(Fields.HANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = HandlingUnitStockLocationName.ToUpper))) AndAlso
							 (Not HasMixedFailureCategory OrElse (HasMixedFailureCategory AndAlso row.Field(Of Boolean)(Fields.HASMIXEDFAILURECATEGORY))) AndAlso
											 (Not HasMixedForeignAsset OrElse (HasMixedForeignAsset AndAlso row.Field(Of Boolean)(Fields.HASMIXEDFOREIGNASSET))) AndAlso
							 (If(
									 StockLocationStockLocationID IsNot Nothing,
									 If(StockLocationStockLocationID Is Nothing,
																 False,
																 row.Field(Of Integer?)(Fields.STOCKLOCATIONSTOCKLOCATIONID) = StockLocationStockLocationID
													 ),
									 True
							 )) AndAlso
													 (If(
									 Not HasMixedOwnerClient,
																 True,
																 If(HasMixedOwnerClient AndAlso row.Field(Of Boolean)(Fields.HASMIXEDOWNERCLIENT), True, False)
													 )) AndAlso
													 (If(
									 Not HasMixedRepatriation,
																 True,
																 If(HasMixedRepatriation AndAlso row.Field(Of Boolean)(Fields.HASMIXEDREPATRIATION), True, False)
													 ))
								  Select row).Select(Function(row) row).ToList()
							Catch ex As Exception
									' The original error stays available as InnerException, while
									' the message names this list.
									Throw New Exception("Linq filtering exception for StockLocation_StockCageMixedAssetList", ex)
							End Try

							' The filter has already run inside the Try, so Count and
							' CopyToDataTable read the list.
							If rows IsNot Nothing AndAlso rows.Count > 0 Then
									' CopyToDataTable throws on an empty sequence, which is why
									' the count is checked first. For a non-empty list it builds a
									' new table from the rows' schema.
									.MasterData = rows.CopyToDataTable
							Else
									' Clone copies the columns but no rows, so a filter that
									' matches nothing still yields an empty table with the full
									' schema.
									.MasterData = MasterData.Clone()
							End If
					Else
							' Copy takes both schema and rows, so the new item gets its own table
							' rather than a reference to Me's.
							.MasterData = MasterData.Copy()
					End If
			End With

			' Me and its MasterData are left as they were. Only the returned item carries the new
			' flag values and the filtered rows.
			Return CacheItemFiltered

		End Function

#End Region

	End Class
End Namespace
