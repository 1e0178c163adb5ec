' Holds five optional integer filters for cached client price item rows, turns them into SQL input
' parameters, and derives new cache items by filtering the rows already held in MasterData.
' SQLParameters builds a fresh list on every read, and LinqParameters copies that list. ApplyLinq
' copies this item's cache bookkeeping into a new item, applies the filters it is given to this
' item's MasterData, and gives the result only to the new item, so this item's table is left as it
' was.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientPriceItem
''' <summary>
''' Items for cache
''' </summary>
''' <remarks>T4 generated</remarks>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Parameters"
    ''' <summary>
    ''' Nothing in any of these means "no filter on this column" when ApplyLinq filters rows.
    ''' </summary>
    Public Property ClientPriceID As Integer?
    Public Property ClientPriceItemID As Integer?
    Public Property AssetModelID As Integer?
    Public Property HazardGroupID As Integer?
    Public Property SmartMeterGroupID As Integer?

    ''' <summary>
    ''' Built anew on each read, so a property change shows up the next time this is read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID),
                Helpers.ParameterHelper.CreateParameter("ClientPriceItemID", SqlDbType.Int, ParameterDirection.Input, ClientPriceItemID),
                Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                Helpers.ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, HazardGroupID),
                Helpers.ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, SmartMeterGroupID)
            }
        End Get
    End Property

    ''' <summary>
    ''' A new list on each read, holding the same five parameter objects that SQLParameters just
    ''' built.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim _LinqParameters As New List(Of SqlParameter)
            _LinqParameters.AddRange(SQLParameters)
            Return _LinqParameters
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' Sets all five filters in one call, in the same order SQLParameters uses.
    ''' </summary>
    Public Sub New(ClientPriceID As Integer?, ClientPriceItemID As Integer?, AssetModelID As Integer?, HazardGroupID As Integer?, SmartMeterGroupID As Integer?)

        MyBase.New()

        Me.ClientPriceID = ClientPriceID
        Me.ClientPriceItemID = ClientPriceItemID
        Me.AssetModelID = AssetModelID
        Me.HazardGroupID = HazardGroupID
        Me.SmartMeterGroupID = SmartMeterGroupID

    End Sub
#End Region

#Region "Linq"
    ''' <summary>
    ''' The new item filters on the arguments, not on this item's own filter values. For example,
    ''' ClientPriceID = 5 with the rest Nothing keeps only rows whose CLIENTPRICEID is 5.
    ''' </summary>
    Public Function ApplyLinq(ClientPriceID As Integer?, ClientPriceItemID As Integer?, AssetModelID As Integer?, HazardGroupID As Integer?, SmartMeterGroupID As Integer?) As CacheItem

        ' The values passed here are overwritten by the arguments straight after, inside the With
        ' block.
        Dim newItem As New CacheItem(Me.ClientPriceID, Me.ClientPriceItemID, Me.AssetModelID, Me.HazardGroupID, Me.SmartMeterGroupID)

        With newItem
            .ClientPriceID = ClientPriceID
            .ClientPriceItemID = ClientPriceItemID
            .AssetModelID = AssetModelID
            .HazardGroupID = HazardGroupID
            .SmartMeterGroupID = SmartMeterGroupID
            ' The new item keeps this item's cache ID, expiry, procedure and max-rows flag, so it
            ' reports the same origin as its source.
            .CacheItemID = CacheItemID
            .CacheExpiryMins = CacheExpiryMins
            .ExpiryDateTime = ExpiryDateTime
            .ProcName = ProcName
            .RootName = RootName
            .RootDisplayName = RootDisplayName
            .IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredData As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query here, so rows are read inside this Try, not at Count
                    ' and CopyToDataTable. A row with a null column never matches a filter that is set
                    ' on that column.
                    filteredData = (From row In MasterData
                                   Where (Not .ClientPriceID.HasValue OrElse (.ClientPriceID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTPRICEID) = .ClientPriceID)) _
                                       AndAlso (Not .ClientPriceItemID.HasValue OrElse (.ClientPriceItemID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTPRICEITEMID) = .ClientPriceItemID)) _
                                       AndAlso (Not .AssetModelID.HasValue OrElse (.AssetModelID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = .AssetModelID)) _
                                       AndAlso (Not .HazardGroupID.HasValue OrElse (.HazardGroupID.HasValue AndAlso row.Field(Of Integer?)(Fields.HAZARDGROUPID) = .HazardGroupID)) _
                                       AndAlso (Not .SmartMeterGroupID.HasValue OrElse (.SmartMeterGroupID.HasValue AndAlso row.Field(Of Integer?)(Fields.SMARTMETERGROUPID) = .SmartMeterGroupID)) _
                                   Select row).ToList()
                Catch ex As Exception
                    ' Wraps the failure with the silo name and keeps the original exception as
                    ' InnerException.
                    Throw New Exception("Linq filtering exception for ClientPriceItem", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so a result with no rows instead
                ' gets an empty table with the same columns.
                If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                    .MasterData = filteredData.CopyToDataTable
                Else
                    .MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both the schema and the rows, so later changes to either table
                ' do not reach the other.
                .MasterData = MasterData.Copy 'No params specified so include all data.
            End If
        End With

        Return newItem

    End Function
#End Region

End Class
End Namespace
