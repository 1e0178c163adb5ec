' Holds the filter values for one cached transfer-list query and turns them into stored-procedure
' parameters. It can also derive a narrower cache item by filtering rows that are already loaded,
' without querying again. Callers set the thirteen filters through the constructor and read
' SQLParameters to run the query. Later they call ApplyLinq on an item whose MasterData is filled;
' it returns a new item and does not change the source item's properties or table.
Namespace Silos.SalesOrderLine_ServiceContractTransferList

Public Class CacheItem
	Inherits Framework.CacheItem

#Region " Declarations "

    ''' <summary>
    ''' Nullable filters, where Nothing passed to ApplyLinq means that column is not tested.
    ''' </summary>
    Public Property AssetModelID As Integer?
	Public Property AssetSerialNo As String
	Public Property AssetTypeID As Integer?
	Public Property ConsignmentClientID As Integer?
	Public Property CurrentSalesOrderID As Integer?
	Public Property CurrentServiceContractID As Integer?
	Public Property FilterAssetStatusID As Integer?
	''' <summary>
	''' Not nullable, so it always has a value; in ApplyLinq only True narrows the rows, and False
	''' keeps them all.
	''' </summary>
	Public Property IsNotPendingTransfer As Boolean
	Public Property LocationID As Integer?
	Public Property ManufacturerID As Integer?
	Public Property SalesOrderID As Integer?
	Public Property StockCageStockLocationName As String
	Public Property CriticalFailureCategoryID As Integer?

#End Region

#Region " SQLParameters "

    ''' <summary>
    ''' Builds a fresh list on every read, with one input parameter per filter property under the
    ''' same name. Adding a filter therefore means adding a property, a constructor argument and an
    ''' entry here.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
			{ 
				Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
				Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
				Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
				Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
				Helpers.ParameterHelper.CreateParameter("CurrentSalesOrderID", SqlDbType.Int, ParameterDirection.Input, CurrentSalesOrderID),
				Helpers.ParameterHelper.CreateParameter("CurrentServiceContractID", SqlDbType.Int, ParameterDirection.Input, CurrentServiceContractID),
				Helpers.ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID),
				Helpers.ParameterHelper.CreateParameter("IsNotPendingTransfer", SqlDbType.Bit, ParameterDirection.Input, IsNotPendingTransfer),
				Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
				Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
				Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
				Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName),
				Helpers.ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID)
			}
		End Get
	End Property

#End Region

#Region " LinqParameters "

    ''' <summary>
    ''' Returns its own list holding the same thirteen parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			result.AddRange(SQLParameters)
			Return result
		End Get
	End Property

#End Region

#Region " Constructors "

    Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Argument order must match the call in ApplyLinq, which passes all thirteen current values by
	''' position.
	''' </summary>
	Public Sub New(AssetModelID As Integer?, AssetSerialNo As String, AssetTypeID As Integer?, ConsignmentClientID As Integer?, CurrentSalesOrderID As Integer?, CurrentServiceContractID As Integer?, FilterAssetStatusID As Integer?, IsNotPendingTransfer As Boolean, LocationID As Integer?, ManufacturerID As Integer?, SalesOrderID As Integer?, StockCageStockLocationName As String, CriticalFailureCategoryID As Integer?)
		MyBase.New()
		Me.AssetModelID = AssetModelID
		Me.AssetSerialNo = AssetSerialNo
		Me.AssetTypeID = AssetTypeID
		Me.ConsignmentClientID = ConsignmentClientID
		Me.CurrentSalesOrderID = CurrentSalesOrderID
		Me.CurrentServiceContractID = CurrentServiceContractID
		Me.FilterAssetStatusID = FilterAssetStatusID
		Me.IsNotPendingTransfer = IsNotPendingTransfer
		Me.LocationID = LocationID
		Me.ManufacturerID = ManufacturerID
		Me.SalesOrderID = SalesOrderID
		Me.StockCageStockLocationName = StockCageStockLocationName
		Me.CriticalFailureCategoryID = CriticalFailureCategoryID
	End Sub

#End Region

#Region " ApplyLinq "

    ''' <summary>
    ''' The seven arguments replace the copied filters. AssetTypeID, ConsignmentClientID,
    ''' FilterAssetStatusID, LocationID, SalesOrderID and StockCageStockLocationName are carried
    ''' over from this item and are not applied to the rows.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Integer?, AssetSerialNo As String, CurrentSalesOrderID As Integer?, CurrentServiceContractID As Integer?, IsNotPendingTransfer As Boolean, ManufacturerID As Integer?, CriticalFailureCategoryID As Integer?) As CacheItem
		Dim result As New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.ConsignmentClientID, Me.CurrentSalesOrderID, Me.CurrentServiceContractID, Me.FilterAssetStatusID, Me.IsNotPendingTransfer, Me.LocationID, Me.ManufacturerID, Me.SalesOrderID, Me.StockCageStockLocationName, Me.CriticalFailureCategoryID)
		result.AssetModelID = AssetModelID
		result.AssetSerialNo = AssetSerialNo
		result.CurrentSalesOrderID = CurrentSalesOrderID
		result.CurrentServiceContractID = CurrentServiceContractID
		result.IsNotPendingTransfer = IsNotPendingTransfer
		result.ManufacturerID = ManufacturerID
		result.CriticalFailureCategoryID = CriticalFailureCategoryID
		' Carries the base cache settings over unchanged, so only the filter values and MasterData
		' differ from this item.
		result.CacheItemID = CacheItemID
		result.CacheExpiryMins = CacheExpiryMins
		result.ExpiryDateTime = ExpiryDateTime
		result.ProcName = ProcName
		result.RootName = RootName
		result.RootDisplayName = RootDisplayName
		result.IsMaxRows = IsMaxRows
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim foundRows As IEnumerable(Of Data.DataRow)
			Try
				' ToList forces the query to run inside the Try; with deferred execution, errors
				' would otherwise be raised later, outside it. A Field(Of Boolean) read of a null
				' ISNOTPENDINGTRANSFER, done only when that filter is True, therefore surfaces as
				' the wrapped exception. Each Nothing argument skips its test. The serial number
				' matches case-insensitively, with a null column read as empty. Example: (Nothing,
				' "ab12", Nothing, Nothing, False, 5, Nothing) keeps rows whose serial is AB12 in
				' any case and whose MANUFACTURERID is 5.
				foundRows = (From row As Data.DataRow In MasterData
                                        Where (AssetModelID Is Nothing OrElse AssetModelID = row.Field(Of Integer?)(Fields.ASSETMODELID)) AndAlso
								(AssetSerialNo Is Nothing OrElse If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = AssetSerialNo.ToUpper) AndAlso
                                        (CurrentSalesOrderID Is Nothing OrElse CurrentSalesOrderID = row.Field(Of Integer?)(Fields.CURRENTSALESORDERID)) AndAlso
                                        (CurrentServiceContractID Is Nothing OrElse CurrentServiceContractID = row.Field(Of Integer?)(Fields.CURRENTSERVICECONTRACTID)) AndAlso
                                        (Not IsNotPendingTransfer OrElse (IsNotPendingTransfer = row.Field(Of Boolean)(Fields.ISNOTPENDINGTRANSFER))) AndAlso
                                        (ManufacturerID Is Nothing OrElse ManufacturerID = row.Field(Of Integer?)(Fields.MANUFACTURERID)) AndAlso
                                        (CriticalFailureCategoryID Is Nothing OrElse CriticalFailureCategoryID = row.Field(Of Integer?)(Fields.CRITICALFAILURECATEGORYID))
                                        Select row).ToList()

			Catch ex As Exception
				Throw New Exception("Linq filtering exception for SalesOrderLine_ServiceContractTransferList", ex)
			End Try
			If foundRows IsNot Nothing AndAlso foundRows.Count > 0 Then
				' CopyToDataTable throws on an empty sequence, hence the count check; matches are
				' copied into a new table with the source schema.
				result.MasterData = foundRows.CopyToDataTable
			Else
				' Clone gives the same columns with no rows, so no match yields an empty table
				' rather than Nothing.
				result.MasterData = Me.MasterData.Clone
			End If

		Else
			result.MasterData = MasterData.Copy
		End If
		Return result
	End Function

#End Region

End Class

End Namespace
