' Holds one set of optional filter values for the Asset_MissingStockLocationID data. It can turn
' those values into SQL parameters, or apply them to rows already held in memory. SQLParameters
' supplies fourteen input parameters. ApplyLinq builds a new CacheItem that copies this item's
' settings, replaces eleven filter values with its arguments, and filters the inherited MasterData
' table into it. Column names come from the Fields module, and a filter left as Nothing places no
' restriction on its column.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Asset_MissingStockLocationID
''' <summary>
''' MasterData and the cache settings copied in ApplyLinq (CacheItemID, ProcName, the expiry values
''' and others) come from Framework.CacheItem.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' In ApplyLinq, a filter property left as Nothing means its column is not tested.
    ''' </summary>
    Public Property AssetModelID As Integer?
    Public Property AssetSerialNo As String
    Public Property AssetTypeID As Integer?
    Public Property ConsignmentClientID As Integer?
    Public Property OwnerClientID As Integer?
    Public Property LastProcessedByUID As Integer?
    ''' <summary>
    ''' The date range and FilterAssetStatusID are sent as SQL parameters and carried over by
    ''' ApplyLinq, but the in-memory filter does not test them.
    ''' </summary>
    Public Property LastProcessedDateFrom As Date?
    Public Property LastProcessedDateTo As Date?
    Public Property LocationID As Integer?
    Public Property ModelGroupID As Integer?
    Public Property ServiceContractID As Integer?
    Public Property FilterAssetStatusID As Integer?
    Public Property ReturnReasonID As Integer?
    Public Property WorkflowTypeID As Integer?
    ''' <summary>
    ''' Builds a new list on every read, so a caller can change the result without affecting this
    ''' item. Parameter names match the property names. The serial number goes as VarChar, the two
    ''' range bounds as Date (date part only) and the rest as Int.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            Dim lParmeters As New List(Of SqlParameter) From {
               ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                 ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                 ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                 ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                 ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID),
                 ParameterHelper.CreateParameter("LastProcessedByUID", SqlDbType.Int, ParameterDirection.Input, LastProcessedByUID),
                 ParameterHelper.CreateParameter("LastProcessedDateFrom", SqlDbType.Date, ParameterDirection.Input, LastProcessedDateFrom),
                 ParameterHelper.CreateParameter("LastProcessedDateTo", SqlDbType.Date, ParameterDirection.Input, LastProcessedDateTo),
                 ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                 ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID),
                 ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                   ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID),
                 ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID),
                 ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID)
           }

            Return lParmeters

        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the fourteen parameter objects that SQLParameters has just
    ''' built, so its count comes from SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)

        Get
            Dim lParameters As New List(Of SqlParameter)
            lParameters.AddRange(SQLParameters)
            Return lParameters
        End Get
    End Property

    ''' <summary>
    ''' Takes every filter value in property order; the base-class cache settings are not set here.
    ''' </summary>
    Public Sub New(ByVal AssetModelID As Integer?, ByVal AssetSerialNo As String, ByVal AssetTypeID As Integer?, ByVal ConsignmentClientID As Integer?, ByVal OwnerClientID As Integer?, ByVal LastProcessedByUID As Integer?, ByVal LastProcessedDateFrom As Date?, ByVal LastProcessedDateTo As Date?, ByVal LocationID As Integer?, ByVal ModelGroupID As Integer?, ByVal ServiceContractID As Integer?, ByVal FilterAssetStatusID As Integer?, ByVal ReturnReasonID As Integer?, ByVal WorkflowTypeID As Integer?)
        Me.AssetModelID = AssetModelID
        Me.AssetSerialNo = AssetSerialNo
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.OwnerClientID = OwnerClientID
        Me.LastProcessedByUID = LastProcessedByUID
        Me.LastProcessedDateFrom = LastProcessedDateFrom
        Me.LastProcessedDateTo = LastProcessedDateTo
        Me.LocationID = LocationID
        Me.ModelGroupID = ModelGroupID
        Me.ServiceContractID = ServiceContractID
        Me.FilterAssetStatusID = FilterAssetStatusID
        Me.ReturnReasonID = ReturnReasonID
        Me.WorkflowTypeID = WorkflowTypeID
    End Sub

    ''' <summary>
    ''' Leaves every filter as Nothing.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Returns a new item and leaves this one unchanged. The arguments replace the eleven filters
    ''' they name, and passing Nothing clears that filter. Inside this method those eleven names
    ''' refer to the arguments, while names that are not parameters, such as LastProcessedDateFrom
    ''' or MasterData, refer to this item's own members.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssetModelID As Integer?, ByVal AssetSerialNo As String, ByVal AssetTypeID As Integer?, ByVal ConsignmentClientID As Integer?, ByVal OwnerClientID As Integer?, ByVal LastProcessedByUID As Integer?, ByVal LocationID As Integer?, ByVal ModelGroupID As Integer?, ByVal ServiceContractID As Integer?, ByVal ReturnReasonID As Integer?, ByVal WorkflowTypeID As Integer?) As CacheItem

        ' Starts from all fourteen current values so that the three values without an argument
        ' (the date range and FilterAssetStatusID) survive into the result.
        Dim lCacheMatchingGood = New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.ConsignmentClientID, Me.OwnerClientID, Me.LastProcessedByUID, LastProcessedDateFrom, LastProcessedDateTo, Me.LocationID, Me.ModelGroupID, Me.ServiceContractID, FilterAssetStatusID, Me.ReturnReasonID, Me.WorkflowTypeID)

        lCacheMatchingGood.AssetModelID = AssetModelID
        lCacheMatchingGood.AssetSerialNo = AssetSerialNo
        lCacheMatchingGood.AssetTypeID = AssetTypeID
        lCacheMatchingGood.ConsignmentClientID = ConsignmentClientID
        lCacheMatchingGood.OwnerClientID = OwnerClientID
        lCacheMatchingGood.LastProcessedByUID = LastProcessedByUID
        lCacheMatchingGood.LocationID = LocationID
        lCacheMatchingGood.ModelGroupID = ModelGroupID
        lCacheMatchingGood.ServiceContractID = ServiceContractID
        lCacheMatchingGood.ReturnReasonID = ReturnReasonID
        lCacheMatchingGood.WorkflowTypeID = WorkflowTypeID

        'copy base properties
        lCacheMatchingGood.CacheItemID = CacheItemID
        lCacheMatchingGood.CacheExpiryMins = CacheExpiryMins
        lCacheMatchingGood.ExpiryDateTime = ExpiryDateTime
        lCacheMatchingGood.ProcName = ProcName
        lCacheMatchingGood.RootName = RootName
        lCacheMatchingGood.RootDisplayName = RootDisplayName
        lCacheMatchingGood.IsMaxRows = IsMaxRows

        ' Filtering runs only when LinqParameters returns a non-empty list; otherwise the whole
        ' table is copied below.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim lstdata As IEnumerable(Of DataRow)
            ' Each condition passes when its filter is Nothing and otherwise needs an equal column
            ' value, so all set filters must match together. For example, AssetModelID = 5 with
            ' every other filter Nothing keeps only rows whose ASSETMODELID is 5. The serial
            ' number is matched ignoring case by upper-casing both sides, so "ab12" keeps a row
            ' holding "AB12". A null serial column is replaced before ToUpper so that it does not
            ' throw.
            Try
                ' A null column value compared with a non-null filter gives Nothing, which Where
                ' treats as False. For example, with AssetTypeID = 3, a row whose ASSETTYPEID is
                ' null is dropped. ToList runs the query here, inside the Try.
                lstdata = (From row In MasterData
                                Where (lCacheMatchingGood.AssetModelID Is Nothing OrElse
                                        (lCacheMatchingGood.AssetModelID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = lCacheMatchingGood.AssetModelID)
                                )AndAlso
                        (
                        lCacheMatchingGood.AssetSerialNo Is Nothing OrElse
                        ((If(row.Field(Of String)(Fields.ASSETSERIALNO), "")).ToUpper = lCacheMatchingGood.AssetSerialNo.ToUpper)
                        )AndAlso
                        (
                        lCacheMatchingGood.AssetTypeID Is Nothing OrElse
                        (lCacheMatchingGood.AssetTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = lCacheMatchingGood.AssetTypeID)
                        )AndAlso
                        (
                        lCacheMatchingGood.ConsignmentClientID Is Nothing OrElse
                        (lCacheMatchingGood.ConsignmentClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = lCacheMatchingGood.ConsignmentClientID)
                        )AndAlso
                        (
                        lCacheMatchingGood.OwnerClientID Is Nothing OrElse
                        (lCacheMatchingGood.OwnerClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.OWNERCLIENTID) = lCacheMatchingGood.OwnerClientID)
                        )AndAlso
                        (
                        lCacheMatchingGood.LastProcessedByUID Is Nothing OrElse
                            (lCacheMatchingGood.LastProcessedByUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.LASTPROCESSEDBYUID) = lCacheMatchingGood.LastProcessedByUID)
                        )AndAlso
                         (
                        lCacheMatchingGood.LocationID Is Nothing OrElse
                        (lCacheMatchingGood.LocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = lCacheMatchingGood.LocationID)
                        )AndAlso
                         (
                        lCacheMatchingGood.ModelGroupID Is Nothing OrElse
                        (lCacheMatchingGood.ModelGroupID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MODELGROUPID) = lCacheMatchingGood.ModelGroupID)
                        )AndAlso
                         (
                        lCacheMatchingGood.ServiceContractID Is Nothing OrElse
                        (lCacheMatchingGood.ServiceContractID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = lCacheMatchingGood.ServiceContractID)
                        )AndAlso
                         (
                        lCacheMatchingGood.ReturnReasonID Is Nothing OrElse
                        (lCacheMatchingGood.ReturnReasonID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.RETURNREASONID) = lCacheMatchingGood.ReturnReasonID)
                        )AndAlso
                         (
                        lCacheMatchingGood.WorkflowTypeID Is Nothing OrElse
                        (lCacheMatchingGood.WorkflowTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = lCacheMatchingGood.WorkflowTypeID)
                        )
                                Select row).ToList()
            Catch ex As Exception
                ' Any failure in the query, such as a missing column or a column whose type does
                ' not suit the Field call, is rethrown with the silo name and the original
                ' exception as InnerException.
                Throw New Exception("Linq filtering exception for Asset_MissingStockLocationID", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so the no-match case goes to the Else
            ' branch instead.
            If Not lstdata Is Nothing AndAlso lstdata.Count > 0 Then
                ' Builds a new table from the matched rows, taking its columns from their source
                ' table.
                lCacheMatchingGood.MasterData = lstdata.CopyToDataTable()
            Else
                ' Clone copies only the schema, so a search with no matches still returns a table
                ' with every column and no rows.
                lCacheMatchingGood.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates schema and rows, so the result does not share a table with this
            ' item.
            lCacheMatchingGood.MasterData = MasterData.Copy
        End If
        ' The result holds this item's cache settings, the new filter values and its own
        ' MasterData table.
        Return lCacheMatchingGood

    End Function
End Class
End Namespace
