' Holds one cached result set for the sales-order-line destruction approval list, together with
' the sixteen values used as its query parameters. The properties feed SQLParameters, which builds
' the parameter list for a database call. ApplyLinq takes a loaded item and its MasterData table
' and returns a new item whose rows are narrowed in memory by up to eleven filters. The filtered
' copy gets its own table, so filtering never changes the source item's rows.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Imports GALROREN.Common.Utils
Imports System.Data
Imports Newtonsoft
Imports GALROREN.Common

Namespace Silos.SalesOrderLine_DestructionApprovalList

    ''' <summary>
    ''' Each filter field is nullable, and a null value means that filter is not applied. The base
    ''' class supplies MasterData and the cache metadata that ApplyLinq copies.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property AssetModelID As Integer?
        Public Property AssetSerialNo As String
        Public Property AssetStatusID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property SalesOrderID As Integer?
        Public Property ManufacturerID As Integer?
        Public Property LocationID As Integer?
        Public Property FilterAssetMatchTypeID As Integer?
        Public Property StockCageStockLocationName As String
        Public Property ServiceContractID As Integer?
        Public Property DestructionApprovedDate As Date?
        Public Property HandlingUnitStockLocationName As String
        Public Property OriginatorClientID As Integer?
        Public Property CriticalFailureCategoryID As Integer?
        Public Property CompositeOwnerClientID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, with one input parameter per property in declaration
        ''' order. Integers map to Int, strings to VarChar and the approval date to Date. Null
        ''' properties are handed to ParameterHelper as they are.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetStatusID", SqlDbType.Int, ParameterDirection.Input, AssetStatusID),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
                    ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                    ParameterHelper.CreateParameter("FilterAssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, FilterAssetMatchTypeID),
                    ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName),
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                    ParameterHelper.CreateParameter("DestructionApprovedDate", SqlDbType.Date, ParameterDirection.Input, DestructionApprovedDate),
                    ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName),
                    ParameterHelper.CreateParameter("OriginatorClientID", SqlDbType.Int, ParameterDirection.Input, OriginatorClientID),
                    ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID),
                    ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameter objects as SQLParameters. Adding to
        ''' or removing from it does not touch any other list, but the parameter objects are shared.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim c As New List(Of SqlParameter)
                c.AddRange(SQLParameters)
                Return c
            End Get
        End Property

        ''' <summary>
        ''' Leaves every filter null, so the caller sets properties afterwards.
        ''' </summary>
        Public Sub New()


        End Sub

        ''' <summary>
        ''' Assigns all sixteen values one to one. ApplyLinq relies on this constructor to clone an
        ''' item before it overwrites the row filters.
        ''' </summary>
        Public Sub New(ByVal AssetModelID? As Integer,
        ByVal AssetSerialNo As String,
        ByVal AssetStatusID? As Integer,
        ByVal AssetTypeID? As Integer,
        ByVal ConsignmentClientID? As Integer,
        ByVal SalesOrderID? As Integer,
        ByVal ManufacturerID? As Integer,
        ByVal LocationID? As Integer,
        ByVal FilterAssetMatchTypeID? As Integer,
        ByVal StockCageStockLocationName As String,
        ByVal ServiceContractID? As Integer,
        ByVal DestructionApprovedDate? As Date,
        ByVal HandlingUnitStockLocationName As String,
        ByVal OriginatorClientID? As Integer,
        ByVal CriticalFailureCategoryID? As Integer,
        ByVal CompositeOwnerClientID? As Integer)

            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetStatusID = AssetStatusID
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.SalesOrderID = SalesOrderID
            Me.ManufacturerID = ManufacturerID
            Me.LocationID = LocationID
            Me.FilterAssetMatchTypeID = FilterAssetMatchTypeID
            Me.StockCageStockLocationName = StockCageStockLocationName
            Me.ServiceContractID = ServiceContractID
            Me.DestructionApprovedDate = DestructionApprovedDate
            Me.HandlingUnitStockLocationName = HandlingUnitStockLocationName
            Me.OriginatorClientID = OriginatorClientID
            Me.CriticalFailureCategoryID = CriticalFailureCategoryID
            Me.CompositeOwnerClientID = CompositeOwnerClientID

        End Sub

        ''' <summary>
        ''' Returns a new item and leaves Me unchanged. The eleven arguments replace the matching
        ''' filters outright. AssetTypeID, ConsignmentClientID, FilterAssetMatchTypeID,
        ''' StockCageStockLocationName and DestructionApprovedDate keep Me's values, and the Where
        ''' clause below does not use them.
        ''' </summary>
        Public Function ApplyLinq(ByVal AssetModelID? As Integer,
        ByVal AssetSerialNo As String,
        ByVal AssetStatusID? As Integer,
        ByVal SalesOrderID? As Integer,
        ByVal ManufacturerID? As Integer,
        ByVal LocationID? As Integer,
        ByVal ServiceContractID? As Integer,
        ByVal HandlingUnitStockLocationName As String,
        ByVal OriginatorClientID? As Integer,
        ByVal CriticalFailureCategoryID? As Integer,
        ByVal CompositeOwnerClientID? As Integer) As CacheItem 'Specific Selects 
            ' Copying every current value first keeps the five filters that have no argument here.
            ' Without this step they would come back null.
            Dim cacheItemReturn = New CacheItem(Me.AssetModelID,
                                                Me.AssetSerialNo,
                                                Me.AssetStatusID,
                                                Me.AssetTypeID,
                                                Me.ConsignmentClientID,
                                                Me.SalesOrderID,
                                                Me.ManufacturerID,
                                                Me.LocationID,
                                                Me.FilterAssetMatchTypeID,
                                                Me.StockCageStockLocationName,
                                                Me.ServiceContractID,
                                                Me.DestructionApprovedDate,
                                                Me.HandlingUnitStockLocationName,
                                                Me.OriginatorClientID,
                                                Me.CriticalFailureCategoryID,
                                                Me.CompositeOwnerClientID)

            ' These are overwrites, not merges. If Me.SalesOrderID is 5 and the caller passes
            ' Nothing, the result has SalesOrderID Nothing and no sales order filter.
            cacheItemReturn.AssetModelID = AssetModelID 'Row Filters
            cacheItemReturn.AssetSerialNo = AssetSerialNo 'Row Filters
            cacheItemReturn.AssetStatusID = AssetStatusID 'Row Filters
            cacheItemReturn.SalesOrderID = SalesOrderID 'Row Filters
            cacheItemReturn.ManufacturerID = ManufacturerID 'Row Filters
            cacheItemReturn.LocationID = LocationID 'Row Filters
            cacheItemReturn.ServiceContractID = ServiceContractID 'Row Filters
            cacheItemReturn.HandlingUnitStockLocationName = HandlingUnitStockLocationName 'Row Filters
            cacheItemReturn.OriginatorClientID = OriginatorClientID 'Row Filters
            cacheItemReturn.CriticalFailureCategoryID = CriticalFailureCategoryID 'Row Filters
            cacheItemReturn.CompositeOwnerClientID = CompositeOwnerClientID 'Row Filters

            ' The cache identity and timing are copied as they stand. ExpiryDateTime is not
            ' recalculated from CacheExpiryMins, so the filtered item expires at the same moment
            ' as its source.
            cacheItemReturn.CacheItemID = Me.CacheItemID
            cacheItemReturn.CacheExpiryMins = Me.CacheExpiryMins
            cacheItemReturn.ExpiryDateTime = Me.ExpiryDateTime
            cacheItemReturn.ProcName = Me.ProcName
            cacheItemReturn.RootName = Me.RootName
            cacheItemReturn.RootDisplayName = Me.RootDisplayName
            cacheItemReturn.IsMaxRows = Me.IsMaxRows

            ' Chooses between filtering the rows and copying the whole table. Each read of
            ' LinqParameters builds a fresh list, so this line builds two.
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                Dim rows As IEnumerable(Of DataRow)

                Try
                    ' Every clause is true when its filter is null, so a row must pass every
                    ' filter that is set. Integer filters compare the row's nullable column with
                    ' the filter value. The two string filters ignore case by upper-casing both
                    ' sides, and a null cell counts as an empty string. For example, a serial
                    ' filter of "ab12" matches a row holding "AB12". Column names come from
                    ' Fields.
                    rows = (From row In Me.MasterData
                           Where (If(Not cacheItemReturn.AssetModelID.HasValue, True, (row.Field(Of Integer?)(Fields.ASSETMODELID) = cacheItemReturn.AssetModelID))) AndAlso
                           (If(cacheItemReturn.AssetSerialNo Is Nothing, True, (cacheItemReturn.AssetSerialNo IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = cacheItemReturn.AssetSerialNo.ToUpper))) AndAlso
                           (If(Not cacheItemReturn.AssetStatusID.HasValue, True, (row.Field(Of Integer?)(Fields.ASSETSTATUSID) = cacheItemReturn.AssetStatusID))) AndAlso
                           (If(Not cacheItemReturn.SalesOrderID.HasValue, True, (row.Field(Of Integer?)(Fields.SALESORDERID) = cacheItemReturn.SalesOrderID))) AndAlso
                           (If(Not cacheItemReturn.ManufacturerID.HasValue, True, (row.Field(Of Integer?)(Fields.MANUFACTURERID) = cacheItemReturn.ManufacturerID))) AndAlso
                           (If(Not cacheItemReturn.LocationID.HasValue, True, (row.Field(Of Integer?)(Fields.LOCATIONID) = cacheItemReturn.LocationID))) AndAlso
                           (If(Not cacheItemReturn.ServiceContractID.HasValue, True, (row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = cacheItemReturn.ServiceContractID))) AndAlso
                           (If(cacheItemReturn.HandlingUnitStockLocationName Is Nothing, True, (cacheItemReturn.HandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.HANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = cacheItemReturn.HandlingUnitStockLocationName.ToUpper))) AndAlso
                           (If(Not cacheItemReturn.OriginatorClientID.HasValue, True, (row.Field(Of Integer?)(Fields.ORIGINATORCLIENTID) = cacheItemReturn.OriginatorClientID))) AndAlso
                           (If(Not cacheItemReturn.CriticalFailureCategoryID.HasValue, True, (row.Field(Of Integer?)(Fields.CRITICALFAILURECATEGORYID) = cacheItemReturn.CriticalFailureCategoryID))) AndAlso
                           (If(Not cacheItemReturn.CompositeOwnerClientID.HasValue, True, (row.Field(Of Integer?)(Fields.COMPOSITEOWNERCLIENTID) = cacheItemReturn.CompositeOwnerClientID)))
                           Select row).ToList()

                Catch ex As Exception

                    ' Any failure during the query is rethrown with the silo name. The original
                    ' exception is kept as the inner exception for diagnosis.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_DestructionApprovalList", ex)

                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, an empty
                ' clone with the same columns is used instead. Count and CopyToDataTable read
                ' the list that the query built inside the Try.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' CopyToDataTable builds a new table from the matching rows and their columns.
                    ' The result therefore owns its rows, separate from Me.MasterData.
                    cacheItemReturn.MasterData = rows.CopyToDataTable
                Else
                    ' Clone copies only the columns and constraints of the source table, with no
                    ' rows. Callers get a correctly shaped empty table instead of Nothing.
                    cacheItemReturn.MasterData = Me.MasterData.Clone
                End If

            Else

                ' Copy duplicates both schema and rows. Even unfiltered, the returned item never
                ' shares a DataTable with Me.
                cacheItemReturn.MasterData = Me.MasterData.Copy
            End If

            ' The caller receives a separate item. Me, including its MasterData, is exactly as it
            ' was before the call.
            Return cacheItemReturn

        End Function

    End Class

End Namespace
