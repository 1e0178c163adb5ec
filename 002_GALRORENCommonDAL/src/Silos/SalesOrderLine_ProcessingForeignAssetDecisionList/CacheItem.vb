' Represents one cached result set of the sales-order-line foreign-asset decision list, together
' with the seven criteria that produced it. The same criteria feed two paths: SQLParameters turns
' all seven into stored-procedure input parameters, and ApplyLinq narrows already-loaded
' MasterData in memory on four of them. ApplyLinq returns a new item that carries over this item's
' cache identity and expiry, so a caller gets filtered rows without touching the cached table.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ProcessingForeignAssetDecisionList
Public Class CacheItem
	Inherits Framework.CacheItem

#Region " Properties / Methods "

    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property AssetModelID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property ConsignmentClientID As Integer?
    Public Property ServiceContractID As Integer?
    Public Property ServiceTypeID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, with one input parameter per criterion in the fixed order
    ''' shown; a criterion left as Nothing is still sent as a parameter.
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
      ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)}
  End Get
End Property

    ''' <summary>
    ''' Copies the entries of SQLParameters into a separate list; ApplyLinq filters only when this
    ''' list has entries.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim result As List(Of SqlParameter) = New List(Of SqlParameter)
      result.AddRange(SQLParameters)
      Return result
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(DateFrom As Date?, DateTo As Date?, AssetModelID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, ServiceContractID As Integer?, ServiceTypeID As Integer?)
    Me.DateFrom = DateFrom
    Me.DateTo = DateTo
    Me.AssetModelID = AssetModelID
    Me.AssetTypeID = AssetTypeID
    Me.ConsignmentClientID = ConsignmentClientID
    Me.ServiceContractID = ServiceContractID
    Me.ServiceTypeID = ServiceTypeID
  End Sub


#End Region

  ''' <summary>
  ''' Derives a view of this item in which the four given IDs replace the stored ones, while
  ''' DateFrom, DateTo and ConsignmentClientID stay as loaded, because those three are not part of
  ''' the in-memory filter.
  ''' </summary>
  Public Function ApplyLinq(AssetModelID As Integer?, AssetTypeID As Integer?, ServiceContractID As Integer?, ServiceTypeID As Integer?) As CacheItem
    Dim result As CacheItem = New CacheItem(DateFrom, DateTo, Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID, Me.ServiceContractID, Me.ServiceTypeID)

    result.AssetModelID = AssetModelID
    result.AssetTypeID = AssetTypeID
    result.ServiceContractID = ServiceContractID
    result.ServiceTypeID = ServiceTypeID

    ' Carrying the cache metadata over keeps the derived item tied to the same cache entry, expiry
    ' and truncation flag as its source.
    result.CacheItemID = Me.CacheItemID
    result.CacheExpiryMins = Me.CacheExpiryMins
    result.ExpiryDateTime = Me.ExpiryDateTime
    result.ProcName = Me.ProcName
    result.RootName = Me.RootName
    result.RootDisplayName = Me.RootDisplayName
    result.IsMaxRows = Me.IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      Dim filteredData As IEnumerable(Of DataRow)
      Try
				' A criterion left as Nothing lets every row through on that column. For example,
				' with AssetTypeID 5 and the other three Nothing, only rows whose ASSETTYPEID is 5
				' are kept.
				filteredData = Me.MasterData.AsEnumerable.Where(
					Function(row) _
						If(result.AssetModelID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.ASSETMODELID) = result.AssetModelID) AndAlso
						If(result.AssetTypeID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.ASSETTYPEID) = result.AssetTypeID) AndAlso
						If(result.ServiceContractID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.SERVICECONTRACTID) = result.ServiceContractID) AndAlso
						If(result.ServiceTypeID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.SERVICETYPEID) = result.ServiceTypeID)
				).Select(Function(row) row).ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for SalesOrderLine_ProcessingForeignAssetDecisionList", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so when no row matches, Clone supplies
			' an empty table that keeps the same columns.
			If filteredData IsNot Nothing AndAlso filteredData.Count() > 0 Then
        result.MasterData = filteredData.CopyToDataTable
      Else
        result.MasterData = Me.MasterData.Clone
      End If
    Else
      ' Copy duplicates both schema and rows, so the result never shares its table with the cached
      ' item.
      result.MasterData = Me.MasterData.Copy
    End If

    Return result
  End Function

End Class
End Namespace
