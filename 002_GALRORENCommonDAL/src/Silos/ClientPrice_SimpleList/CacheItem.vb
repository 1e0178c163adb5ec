' Holds one cached result of the simple-list procedure together with the six filter keys used to
' fetch it, on top of the framework item that carries data and expiry. SQLParameters turns the
' keys into stored-procedure inputs. ApplyLinq builds a separate item whose table keeps only the
' rows matching the requested asset model, asset type, hazard group and smart meter group, leaving
' the cached table unchanged.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.ClientPrice_SimpleList
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property AssetModelID As Int32?
        Public Property AssetTypeID As Int32?
        Public Property ClientID As Int32?
        Public Property HazardGroupID As Int32?
        Public Property InvoiceLineTypeID As Int32?
        Public Property SmartMeterGroupID As Int32?

        ''' <summary>
        ''' Builds a new list of six Int input parameters on each read, one per key, passing Nothing
        ''' keys through as values.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
            ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, HazardGroupID),
                ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID),
                ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, SmartMeterGroupID)}
            End Get
        End Property

        ''' <summary>
        ''' Always holds the six parameters copied from SQLParameters, so the count check in
        ''' ApplyLinq always passes.
        ''' </summary>
        ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _response As New List(Of SqlParameter)
                _response.AddRange(SQLParameters)
                'Replace any parameters required for linq filtering
                Return _response
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(AssetModelID As Int32?, AssetTypeID As Int32?, ClientID As Int32?, HazardGroupID As Int32?, InvoiceLineTypeID As Int32?, SmartMeterGroupID As Int32?)
            Me.AssetModelID = AssetModelID
            Me.AssetTypeID = AssetTypeID
            Me.ClientID = ClientID
            Me.HazardGroupID = HazardGroupID
            Me.InvoiceLineTypeID = InvoiceLineTypeID
            Me.SmartMeterGroupID = SmartMeterGroupID
        End Sub

        ''' <summary>
        ''' The four arguments replace the cached keys in the result; ClientID and InvoiceLineTypeID
        ''' are kept from this item.
        ''' </summary>
        Public Function ApplyLinq(AssetModelID As Int32?, AssetTypeID As Int32?, HazardGroupID As Int32?, SmartMeterGroupID As Int32?) As CacheItem
            'This is where you can filter down the cachedItemList

            Dim lCached As New CacheItem(Me.AssetModelID, Me.AssetTypeID, ClientID, Me.HazardGroupID, InvoiceLineTypeID, Me.SmartMeterGroupID)
            ' The copy reports the keys that were asked for, not those the cached data was fetched
            ' with.
            lCached.AssetModelID = AssetModelID
            lCached.AssetTypeID = AssetTypeID
            lCached.HazardGroupID = HazardGroupID
            lCached.SmartMeterGroupID = SmartMeterGroupID

            ' Carries over identity, expiry, naming and truncation state; timeout, row limit and
            ' parameters are not copied.
            lCached.CacheItemID = CacheItemID
            lCached.CacheExpiryMins = CacheExpiryMins
            lCached.ExpiryDateTime = ExpiryDateTime
            lCached.ProcName = ProcName
            lCached.RootName = RootName
            lCached.RootDisplayName = RootDisplayName
            lCached.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim lData As IEnumerable(Of DataRow) = Nothing
                Try
                    ' A key without a value leaves its column unfiltered. A row whose column is
                    ' null never matches a set key, because the comparison yields Nothing, which
                    ' Where treats as False. For example, AssetTypeID 7 keeps only rows whose
                    ' ASSETTYPEID is 7.
                    lData = (From row In MasterData Where (Not lCached.AssetModelID.HasValue OrElse (lCached.AssetModelID.HasValue AndAlso row.Field(Of Int32?)(Fields.ASSETMODELID) = lCached.AssetModelID)) AndAlso (Not lCached.AssetTypeID.HasValue OrElse (lCached.AssetTypeID.HasValue AndAlso row.Field(Of Int32?)(Fields.ASSETTYPEID) = lCached.AssetTypeID)) AndAlso (Not lCached.HazardGroupID.HasValue OrElse (lCached.HazardGroupID.HasValue AndAlso row.Field(Of Int32?)(Fields.HAZARDGROUPID) = lCached.HazardGroupID)) AndAlso (Not lCached.SmartMeterGroupID.HasValue OrElse (lCached.SmartMeterGroupID.HasValue AndAlso row.Field(Of Int32?)(Fields.SMARTMETERGROUPID) = lCached.SmartMeterGroupID)) Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ClientPrice_SimpleList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone is
                ' used instead to keep the columns with no rows.
                If lData IsNot Nothing AndAlso lData.Count > 0 Then
                    lCached.MasterData = lData.CopyToDataTable
                Else
                    lCached.MasterData = MasterData.Clone
                End If
            Else
                ' A full copy, so callers never share the cached table.
                lCached.MasterData = MasterData.Copy
            End If

            Return lCached
        End Function

    End Class
End Namespace
