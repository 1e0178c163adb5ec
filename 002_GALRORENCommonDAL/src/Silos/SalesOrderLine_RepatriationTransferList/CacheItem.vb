' Defines the cache entry for the repatriation transfer list. Its fifteen properties hold the
' request criteria: the API compares them when reusing an entry, and they are turned into
' stored-procedure parameters in a fixed order. The API builds each new entry through the
' positional constructor, and reads the parameter list once for the item's Parameters and once for
' the command.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Namespace Silos.SalesOrderLine_RepatriationTransferList

    Partial Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Each criterion property is compared by the API's cache search. Its name also becomes the
        ''' SQL parameter name through NameOf.
        ''' </summary>
        Public Property AssetModelID As Integer?
        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        Public Property CurrentSalesOrderID As Integer?
        Public Property CurrentServiceContractID As Integer?
        Public Property FilterAssetStatusID As Integer?
        ''' <summary>
        ''' This criterion is the only non-nullable one. Its default of False is what the API's
        ''' loose match treats as "not requested".
        ''' </summary>
        Public Property IsNotPendingTransfer As Boolean
        Public Property LocationID As Integer?
        Public Property ManufacturerID As Integer?
        Public Property OwnerClientID As Integer?
        Public Property SalesOrderID As Integer?
        ''' <summary>
        ''' String criteria are sent as VarChar. A Nothing value is handed to CreateParameter
        ''' unchanged.
        ''' </summary>
        Public Property StockCageStockLocationName As String
        Public Property ConsignmentClientID As Integer?
        Public Property HandlingUnitStockLocationName As String
        Public Property CriticalFailureCategoryID As Integer?

        ''' <summary>
        ''' Builds a new list of fifteen input parameters on every read, in the order the properties
        ''' are declared. Renaming a property changes the parameter name the procedure receives.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                'build up an array of parameters (if any)
                Dim [paramArray] As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter(NameOf(AssetModelID), SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter(NameOf(AssetSerialNo), SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter(NameOf(AssetTypeID), SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter(NameOf(CurrentSalesOrderID), SqlDbType.Int, ParameterDirection.Input, CurrentSalesOrderID),
                    ParameterHelper.CreateParameter(NameOf(CurrentServiceContractID), SqlDbType.Int, ParameterDirection.Input, CurrentServiceContractID),
                    ParameterHelper.CreateParameter(NameOf(FilterAssetStatusID), SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID),
                    ParameterHelper.CreateParameter(NameOf(IsNotPendingTransfer), SqlDbType.Bit, ParameterDirection.Input, IsNotPendingTransfer),
                    ParameterHelper.CreateParameter(NameOf(LocationID), SqlDbType.Int, ParameterDirection.Input, LocationID),
                    ParameterHelper.CreateParameter(NameOf(ManufacturerID), SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
                    ParameterHelper.CreateParameter(NameOf(OwnerClientID), SqlDbType.Int, ParameterDirection.Input, OwnerClientID),
                    ParameterHelper.CreateParameter(NameOf(SalesOrderID), SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
                    ParameterHelper.CreateParameter(NameOf(StockCageStockLocationName), SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName),
                    ParameterHelper.CreateParameter(NameOf(ConsignmentClientID), SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter(NameOf(HandlingUnitStockLocationName), SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName),
                    ParameterHelper.CreateParameter(NameOf(CriticalFailureCategoryID), SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID)
               }
                Return [paramArray]
            End Get
        End Property

        ''' <summary>
        ''' Returns a copy of SQLParameters, so changes to the returned list do not affect later
        ''' reads.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim returnValues As New List(Of SqlParameter)
                returnValues.AddRange(SQLParameters)
                Return returnValues
            End Get
        End Property

        ''' <summary>
        ''' The parameterless constructor leaves every criterion at its default: Nothing, or False
        ''' for IsNotPendingTransfer.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The API passes all fifteen arguments by position. Reordering or adding parameters here
        ''' must be matched in API.Get, or values of the same type, such as two Integer? IDs, would
        ''' silently land in the wrong properties.
        ''' </summary>
        Public Sub New(assetModelID As Integer?, assetSerialNo As String, assetTypeID As Integer?, currentSalesOrderID As Integer?, currentServiceContractID As Integer?, filterAssetStatusID As Integer?, isNotPendingTransfer As Boolean, locationID As Integer?, manufacturerID As Integer?, ownerClientID As Integer?, salesOrderID As Integer?, stockCageStockLocationName As String, consignmentClientID As Integer?, handlingUnitStockLocationName As String, criticalFailureCategoryID As Integer?)
            Me.AssetModelID = assetModelID
            Me.AssetSerialNo = assetSerialNo
            Me.AssetTypeID = assetTypeID
            Me.CurrentSalesOrderID = currentSalesOrderID
            Me.CurrentServiceContractID = currentServiceContractID
            Me.FilterAssetStatusID = filterAssetStatusID
            Me.IsNotPendingTransfer = isNotPendingTransfer
            Me.LocationID = locationID
            Me.ManufacturerID = manufacturerID
            Me.OwnerClientID = ownerClientID
            Me.SalesOrderID = salesOrderID
            Me.StockCageStockLocationName = stockCageStockLocationName
            Me.ConsignmentClientID = consignmentClientID
            Me.HandlingUnitStockLocationName = handlingUnitStockLocationName
            Me.CriticalFailureCategoryID = criticalFailureCategoryID
        End Sub
    End Class

End Namespace
