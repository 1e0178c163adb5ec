' Holds the filter values for one suggested stock-cage check-in query and turns them into
' stored-procedure input parameters. The ten filter properties are set one by one after the
' parameterless constructor, or all at once by the full constructor. SQLParameters then builds its
' list from their values at the moment it is read, and LinqParameters copies that list. Nullable
' IDs stay Nothing until set.
Namespace Silos.StockLocation_SuggestedStockCageCheckIn

  Partial Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property AssetMatchTypeID As Integer?
    Public Property AssetModelID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property ConsignmentClientID As Integer?
    ''' <summary>
    ''' Unlike the IDs this flag is not nullable, so it defaults to False and a value is always
    ''' supplied for the Bit parameter.
    ''' </summary>
    Public Property HasCheckInPhoto As Boolean
    Public Property LocationID As Integer?
    Public Property SalesOrderID As Integer?
    Public Property ServiceContractID As Integer?
    Public Property CompositeOwnerClientID As Integer?
    Public Property ReturnReasonID As Integer?

    ''' <summary>
    ''' A new list is built by calling CreateParameter for every property on each read, in the order
    ''' shown, so a list read earlier does not follow later property changes.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("AssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, AssetMatchTypeID),
          Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
          Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
          Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
          Helpers.ParameterHelper.CreateParameter("HasCheckInPhoto", SqlDbType.Bit, ParameterDirection.Input, HasCheckInPhoto),
          Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
          Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
          Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
          Helpers.ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID),
          Helpers.ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same entries as SQLParameters, so adding or removing
    ''' items here leaves SQLParameters untouched.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim _LinqParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        _LinqParameters.AddRange(SQLParameters)
        Return _LinqParameters
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' VB calls the base parameterless constructor implicitly here; Me is needed because every
    ''' argument has the same name as the property it sets.
    ''' </summary>
    Public Sub New(AssetMatchTypeID As Integer?, AssetModelID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, HasCheckInPhoto As Boolean, LocationID As Integer?, SalesOrderID As Integer?, ServiceContractID As Integer?, CompositeOwnerClientID As Integer?, ReturnReasonID As Integer?)
      Me.AssetMatchTypeID = AssetMatchTypeID
      Me.AssetModelID = AssetModelID
      Me.AssetTypeID = AssetTypeID
      Me.ConsignmentClientID = ConsignmentClientID
      Me.HasCheckInPhoto = HasCheckInPhoto
      Me.LocationID = LocationID
      Me.SalesOrderID = SalesOrderID
      Me.ServiceContractID = ServiceContractID
      Me.CompositeOwnerClientID = CompositeOwnerClientID
      Me.ReturnReasonID = ReturnReasonID
    End Sub

  End Class

End Namespace
