' Keeps one cached result of the ClientAsset summary list together with the four optional ID
' filters it was fetched with, and derives narrower results from it in memory. SQLParameters turns
' the filters into stored procedure inputs, and ApplyLinq builds a new item that copies this
' item's cache settings, takes the new filters, and keeps only the MasterData rows matching every
' filter that has a value.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientAsset_SummaryList
  Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Each filter is nullable: Nothing means the filter places no restriction on the rows.
    ''' </summary>
    Public Property AssetModelID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property ClientID As Integer?
    Public Property ManufacturerID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A new list is built on every read, with one Int input parameter per filter in a fixed
        ' order, and a filter that is Nothing is passed to CreateParameter unchanged.
        Return New List(Of SqlParameter) From
    {GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID)
    }
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters, so callers can change
    ''' it without touching a list another caller holds.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    ''' <summary>
    ''' Initialises an instance of the CacheItem class
    ''' </summary>
    ''' <remarks>This constructor is used if instantiated directly rather than through a collection method. It is obviously not specified with parameters as is the other one.</remarks>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Initialises an instance of the CacheItem class
    ''' </summary>
    ''' <remarks>This constructor is used by collection methods. It is basically using the collection method as a factory to manufacture instances of this CacheItem class.</remarks>
    Public Sub New(ByVal AssetModelID As Integer?,
                   ByVal AssetTypeID As Integer?,
                   ByVal ClientID As Integer?,
                   ByVal ManufacturerID As Integer?)
      MyBase.New()
      Me.AssetModelID = AssetModelID
      Me.AssetTypeID = AssetTypeID
      Me.ClientID = ClientID
      Me.ManufacturerID = ManufacturerID
    End Sub

    ''' <summary>
    ''' Example: if this item was cached for ClientID 7, ApplyLinq(Nothing, 3, 7, Nothing) returns
    ''' an item whose MasterData holds only the rows with ASSETTYPEID 3 and CLIENTID 7.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssetModelID As Integer?,
                            ByVal AssetTypeID As Integer?,
                            ByVal ClientID As Integer?,
                            ByVal ManufacturerID As Integer?) As CacheItem
      Dim cacheItemLinq As New CacheItem(Me.AssetModelID, Me.AssetTypeID, Me.ClientID, Me.ManufacturerID)
      cacheItemLinq.AssetModelID = AssetModelID
      cacheItemLinq.AssetTypeID = AssetTypeID
      cacheItemLinq.ClientID = ClientID
      cacheItemLinq.ManufacturerID = ManufacturerID

      cacheItemLinq.CacheItemID = Me.CacheItemID
      cacheItemLinq.CacheExpiryMins = Me.CacheExpiryMins
      cacheItemLinq.ExpiryDateTime = Me.ExpiryDateTime
      cacheItemLinq.ProcName = Me.ProcName
      cacheItemLinq.RootName = Me.RootName
      cacheItemLinq.RootDisplayName = Me.RootDisplayName
      cacheItemLinq.IsMaxRows = Me.IsMaxRows
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' When a row holds a null in a filtered column, the nullable comparison yields Nothing,
          ' which Where treats as False, so that row never matches.
          rows = (From row As DataRow In Me.MasterData
                    Where (Not cacheItemLinq.AssetModelID.HasValue OrElse (cacheItemLinq.AssetModelID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = cacheItemLinq.AssetModelID)) _
                         AndAlso (Not cacheItemLinq.AssetTypeID.HasValue OrElse (cacheItemLinq.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = cacheItemLinq.AssetTypeID)) _
                         AndAlso (Not cacheItemLinq.ClientID.HasValue OrElse (cacheItemLinq.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = cacheItemLinq.ClientID)) _
                         AndAlso (Not cacheItemLinq.ManufacturerID.HasValue OrElse (cacheItemLinq.ManufacturerID.HasValue AndAlso row.Field(Of Integer?)(Fields.MANUFACTURERID) = cacheItemLinq.ManufacturerID))
                    Select row).ToList()
        Catch ex As Exception
          ' Wraps any failure in the query, such as a missing column or a field that will not cast
          ' to Integer?, so the caller sees which silo failed.
          Throw New Exception("Linq filtering exception for ClientAsset_SummaryList", ex)
        End Try
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          ' CopyToDataTable throws on an empty sequence, which is why no matches falls through to
          ' Clone.
          cacheItemLinq.MasterData = rows.CopyToDataTable
        Else
          ' Clone copies only the schema, so an empty result still has the expected columns.
          cacheItemLinq.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy duplicates both schema and rows, so the new item never shares a table with the
        ' cached one.
        cacheItemLinq.MasterData = Me.MasterData.Copy
      End If

      Return cacheItemLinq
    End Function

  End Class

End Namespace
