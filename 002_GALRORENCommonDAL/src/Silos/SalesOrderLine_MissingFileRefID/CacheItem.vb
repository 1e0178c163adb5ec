' Holds a result table (MasterData) for SalesOrderLine_MissingFileRefID together with the twelve
' criteria behind it. SQLParameters turns those criteria into SqlParameters. ApplyLinq does not
' query again: it builds a new item by filtering the rows already in MasterData. It copies this
' item's criteria and cache settings, replaces eight of the criteria with its arguments, and keeps
' the rows that match them. The check-in dates, stock cage name and LocationID go into the SQL
' parameters but are never used in the in-memory filter.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_MissingFileRefID
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Public Properties"
    ''' <summary>
    ''' Each criterion is nullable, and Nothing means ApplyLinq applies no filter on that column.
    ''' </summary>
    Public Property AssetModelID As Integer?
    Public Property AssetSerialNo As String
    Public Property AssetStatusID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property ConsignmentClientID As Integer?
    Public Property ManufacturerID As Integer?
    Public Property OwnerClientID As Integer?
    ''' <summary>
    ''' The check-in date range is only sent as SqlDbType.Date parameters; ApplyLinq copies it
    ''' unchanged and never compares CHECKEDINDATE.
    ''' </summary>
    Public Property CheckedInDateFrom As Date?
    Public Property CheckedInDateTo As Date?
    Public Property StockCageStockLocationName As String
    Public Property StockLayerStockLocationName As String
    Public Property LocationID As Integer?
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Leaves every criterion Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets all twelve criteria by position, and ApplyLinq relies on this order when it clones an
    ''' item, so a new criterion has to be added to both.
    ''' </summary>
    Public Sub New(
     AssetModelID As Integer?,
     AssetSerialNo As String,
     AssetStatusID As Integer?,
     AssetTypeID As Integer?,
     ConsignmentClientID As Integer?,
     ManufacturerID As Integer?,
     OwnerClientID As Integer?,
     CheckedInDateFrom As Date?,
     CheckedInDateTo As Date?,
     StockCageStockLocationName As String,
     StockLayerStockLocationName As String,
     LocationID As Integer?)

        Me.AssetModelID = AssetModelID
        Me.AssetSerialNo = AssetSerialNo
        Me.AssetStatusID = AssetStatusID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.ManufacturerID = ManufacturerID
        Me.OwnerClientID = OwnerClientID
        Me.CheckedInDateFrom = CheckedInDateFrom
        Me.CheckedInDateTo = CheckedInDateTo
        Me.StockCageStockLocationName = StockCageStockLocationName
        Me.StockLayerStockLocationName = StockLayerStockLocationName
        Me.LocationID = LocationID

    End Sub
#End Region

    ''' <summary>
    ''' Returns a new item and leaves this item's criteria and MasterData unchanged. Each argument
    ''' replaces its criterion even when it is Nothing, so Nothing clears a filter this item had
    ''' instead of keeping it. For example, if this item has AssetTypeID 3 and the call passes
    ''' AssetTypeID Nothing, the new item has no type filter.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Integer?,
                               AssetSerialNo As String,
                               AssetStatusID As Integer?,
                               AssetTypeID As Integer?,
                               ConsignmentClientID As Integer?,
                               ManufacturerID As Integer?,
                               OwnerClientID As Integer?,
                               StockLayerStockLocationName As String) As CacheItem

        ' The dates, stock cage name and LocationID come only from this item, because ApplyLinq
        ' has no arguments for them; the eight values taken from Me here are overwritten just
        ' below.
        Dim newItem = New CacheItem(Me.AssetModelID,
                               Me.AssetSerialNo,
                               Me.AssetStatusID,
                               Me.AssetTypeID,
                               Me.ConsignmentClientID,
                               Me.ManufacturerID,
                               Me.OwnerClientID,
                               CheckedInDateFrom,
                               CheckedInDateTo,
                               StockCageStockLocationName,
                               Me.StockLayerStockLocationName,
                               LocationID)

        newItem.AssetModelID = AssetModelID
        newItem.AssetSerialNo = AssetSerialNo
        newItem.AssetStatusID = AssetStatusID
        newItem.AssetTypeID = AssetTypeID
        newItem.ConsignmentClientID = ConsignmentClientID
        newItem.ManufacturerID = ManufacturerID
        newItem.OwnerClientID = OwnerClientID
        newItem.StockLayerStockLocationName = StockLayerStockLocationName

        ' Carries over the cache ID, expiry, procedure and root details, so the derived item is
        ' described in the same way as its source.
        newItem.CacheItemID = CacheItemID
        newItem.CacheExpiryMins = CacheExpiryMins
        newItem.ExpiryDateTime = ExpiryDateTime
        newItem.ProcName = ProcName
        newItem.RootName = RootName
        newItem.RootDisplayName = RootDisplayName
        newItem.IsMaxRows = IsMaxRows

        ' From here on the filter reads newItem's criteria, which now hold the arguments rather
        ' than this item's values.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim result As IEnumerable(Of DataRow)
            ' For example, with AssetSerialNo "ab12" and every other argument Nothing, a row whose
            ' ASSETSERIALNO is "AB12" is kept whatever its other columns hold.
            Try
                ' Integer filters never match a row whose column is null. String filters ignore
                ' case, and a null column counts as "", so an empty filter string matches null or
                ' empty values only. ToList runs the query here, so errors from row.Field surface
                ' in this Try rather than at result.Count or CopyToDataTable below.
                result = (From row In MasterData Where
                (Not newItem.AssetModelID.HasValue OrElse (newItem.AssetModelID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = newItem.AssetModelID)) AndAlso
                (newItem.AssetSerialNo Is Nothing OrElse (newItem.AssetSerialNo IsNot Nothing AndAlso (row.Field(Of String)(Fields.ASSETSERIALNO) & "").ToUpper = newItem.AssetSerialNo.ToUpper)) AndAlso
                (Not newItem.AssetStatusID.HasValue OrElse (newItem.AssetStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETSTATUSID) = newItem.AssetStatusID)) AndAlso
                (Not newItem.AssetTypeID.HasValue OrElse (newItem.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = newItem.AssetTypeID)) AndAlso
                (Not newItem.ConsignmentClientID.HasValue OrElse (newItem.ConsignmentClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = newItem.ConsignmentClientID)) AndAlso
                (Not newItem.ManufacturerID.HasValue OrElse (newItem.ManufacturerID.HasValue AndAlso row.Field(Of Integer?)(Fields.MANUFACTURERID) = newItem.ManufacturerID)) AndAlso
                (Not newItem.OwnerClientID.HasValue OrElse (newItem.OwnerClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.OWNERCLIENTID) = newItem.OwnerClientID)) AndAlso
                (newItem.StockLayerStockLocationName Is Nothing OrElse (newItem.StockLayerStockLocationName IsNot Nothing AndAlso (row.Field(Of String)(Fields.STOCKLAYERSTOCKLOCATIONNAME) & "").ToUpper = newItem.StockLayerStockLocationName.ToUpper))
                Select row).ToList()

            Catch ex As Exception
                ' The original error, such as a missing column or a failed cast in row.Field, is
                ' kept as InnerException.
                Throw New Exception("Linq filtering exception for SalesOrderLine_MissingFileRefID", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence. When nothing matches, Clone is used
            ' instead: it copies the schema with no rows, so the caller still gets a table with
            ' the source's columns.
            If result IsNot Nothing AndAlso result.Count > 0 Then
                newItem.MasterData = result.CopyToDataTable
            Else
                newItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, so the new item does not share this item's
            ' DataTable.
            newItem.MasterData = MasterData.Copy
        End If

        Return newItem

    End Function

#Region "Parameters"
    ''' <summary>
    ''' Builds a new list of twelve input parameters on every read, each taking the criterion's
    ''' current value and a parameter name equal to the property name.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                                                 ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                                                 ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                                                 ParameterHelper.CreateParameter("AssetStatusID", SqlDbType.Int, ParameterDirection.Input, AssetStatusID),
                                                 ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                                                 ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                                                 ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
                                                 ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID),
                                                 ParameterHelper.CreateParameter("CheckedInDateFrom", SqlDbType.Date, ParameterDirection.Input, CheckedInDateFrom),
                                                 ParameterHelper.CreateParameter("CheckedInDateTo", SqlDbType.Date, ParameterDirection.Input, CheckedInDateTo),
                                                 ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName),
                                                 ParameterHelper.CreateParameter("StockLayerStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLayerStockLocationName),
                                                 ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID)
                                                 }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same twelve entries as SQLParameters; ApplyLinq only
    ''' checks that it is non-empty before filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result = New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
#End Region

End Class
End Namespace
