Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_StockCageCount
''' <summary>
''' Holds the filter values that both key the cache and feed the stored procedure, plus the fetched
''' result inherited from the base item.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Nothing on this and the other Integer? filters marks the filter as unset; set or not, the
    ''' value goes straight into its parameter in SQLParameters, and this class applies no default
    ''' to it.
    ''' </summary>
    Public Property LocationID As Integer?
    Public Property StockCageServiceContractID As Integer?
    ''' <summary>
    ''' The Boolean filters are not nullable, so they are always sent as a bit value and never as
    ''' "no filter".
    ''' </summary>
    Public Property IsStockCageForeignAsset As Boolean
    Public Property ConsignmentClientID As Integer?
    ''' <summary>
    ''' Like IsStockCageForeignAsset and IsStockCageRepatriation, this starts as False, so a caller
    ''' that never sets it still sends 0 for it rather than leaving the filter out.
    ''' </summary>
    Public Property IsInternal As Boolean
    Public Property StockCageAssetModelID As Integer?
    Public Property StockCageAssetStatusID As Integer?
    Public Property StockCageFailureCategoryID As Integer?
    Public Property StockCageModelGroupID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property IsStockCageRepatriation As Boolean
    Public Property StockCageOwnerClientID As Integer?
    Public Property StockCageReturnReasonID As Integer?
    ''' <summary>
    ''' Parameter names must match the stored procedure's parameter names. Nullable filters pass
    ''' Nothing to CreateParameter when unset.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Each read builds a new list, calling CreateParameter thirteen times in the order the
            ' properties are declared, with the values the properties hold at that moment. For
            ' example, a default-constructed item with only LocationID set to 5 yields LocationID
            ' 5, nine other Int parameters carrying Nothing, and three Bit parameters carrying
            ' False. Adding a filter needs a property, a constructor argument and an entry here.
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageServiceContractID", SqlDbType.Int, ParameterDirection.Input, StockCageServiceContractID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsStockCageForeignAsset", SqlDbType.Bit, ParameterDirection.Input, IsStockCageForeignAsset),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, IsInternal),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageAssetModelID", SqlDbType.Int, ParameterDirection.Input, StockCageAssetModelID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageAssetStatusID", SqlDbType.Int, ParameterDirection.Input, StockCageAssetStatusID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, StockCageFailureCategoryID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageModelGroupID", SqlDbType.Int, ParameterDirection.Input, StockCageModelGroupID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsStockCageRepatriation", SqlDbType.Bit, ParameterDirection.Input, IsStockCageRepatriation),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageOwnerClientID", SqlDbType.Int, ParameterDirection.Input, StockCageOwnerClientID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageReturnReasonID", SqlDbType.Int, ParameterDirection.Input, StockCageReturnReasonID)
            }
        End Get
    End Property
    ''' <summary>
    ''' Returns another new list holding the parameters that SQLParameters yields.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Because SQLParameters rebuilds its list on every read, ret is filled from one fresh
            ' build, and adding or removing entries in the returned list changes neither
            ' SQLParameters nor the result of another read.
            Dim ret As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Leaves every nullable filter as Nothing and every Boolean as False.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The thirteen arguments follow the property declaration order, so positional callers depend
    ''' on that order; inserting a filter in the middle shifts every later argument, which can go
    ''' unnoticed where the shifted types still line up.
    ''' </summary>
    Public Sub New(LocationID? As Integer, StockCageServiceContractID? As Integer, IsStockCageForeignAsset As Boolean, ConsignmentClientID? As Integer, IsInternal As Boolean, StockCageAssetModelID? As Integer, StockCageAssetStatusID? As Integer, StockCageFailureCategoryID? As Integer, StockCageModelGroupID? As Integer, AssetTypeID? As Integer, IsStockCageRepatriation As Boolean, StockCageOwnerClientID? As Integer, StockCageReturnReasonID? As Integer)
        ' Me is needed on each of these assignments because every parameter has the same name as
        ' its property; without it the line would assign the parameter to itself and leave the
        ' property at its default.
        Me.LocationID = LocationID
        Me.StockCageServiceContractID = StockCageServiceContractID
        Me.IsStockCageForeignAsset = IsStockCageForeignAsset
        Me.ConsignmentClientID = ConsignmentClientID
        Me.IsInternal = IsInternal
        Me.StockCageAssetModelID = StockCageAssetModelID
        Me.StockCageAssetStatusID = StockCageAssetStatusID
        Me.StockCageFailureCategoryID = StockCageFailureCategoryID
        Me.StockCageModelGroupID = StockCageModelGroupID
        Me.AssetTypeID = AssetTypeID
        Me.IsStockCageRepatriation = IsStockCageRepatriation
        Me.StockCageOwnerClientID = StockCageOwnerClientID
        Me.StockCageReturnReasonID = StockCageReturnReasonID

    End Sub

End Class
End Namespace
