' Holds the filter values for model group items, turns them into SQL parameters, and filters
' already loaded data in memory. A caller sets the IDs and flags through the constructor or the
' properties. SQLParameters packs them as input parameters for a database call. ApplyLinq takes
' new filter values and returns a new CacheItem whose MasterData holds only the matching rows of
' this instance's MasterData, and it leaves the source instance unchanged.
Imports Microsoft.Data.SqlClient

Namespace Silos.ModelGroupItem

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' The nullable IDs act as optional filters in ApplyLinq: Nothing places no restriction on that
    ''' column.
    ''' </summary>
    Public Property AssetTypeID As Integer?
    Public Property ClientID As Integer?
    Public Property ModelGroupID As Integer?
    Public Property ServiceContractID As Integer?
    ''' <summary>
    ''' Each flag narrows ApplyLinq's result only when True; False leaves that column unfiltered
    ''' rather than requiring False.
    ''' </summary>
    Public Property IsForeignAssetModelGroup As Boolean
    Public Property IsServiceContractModelGroup As Boolean
    Public Property IsRepatAssetModelGroup As Boolean
    Public Property IsNotDefault As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list is built on every read, so callers can add to or change it without
            ' affecting later calls.
            Return New List(Of SqlParameter) From {
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsForeignAssetModelGroup", SqlDbType.Bit, ParameterDirection.Input, IsForeignAssetModelGroup),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsServiceContractModelGroup", SqlDbType.Bit, ParameterDirection.Input, IsServiceContractModelGroup),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsRepatAssetModelGroup", SqlDbType.Bit, ParameterDirection.Input, IsRepatAssetModelGroup),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsNotDefault", SqlDbType.Bit, ParameterDirection.Input, IsNotDefault)
        }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Returns a separate list object holding the same parameter instances as
            ' SQLParameters.
            Dim p As New List(Of SqlParameter)
            p.AddRange(SQLParameters)
            Return p
        End Get
    End Property

    ''' <summary>
    ''' Lets callers create an empty item and set the properties one by one.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(AssetTypeID As Integer?, ClientID As Integer?, ModelGroupID As Integer?, ServiceContractID As Integer?, IsForeignAssetModelGroup As Boolean, IsServiceContractModelGroup As Boolean, IsRepatAssetModelGroup As Boolean, IsNotDefault As Boolean)
        Me.AssetTypeID = AssetTypeID
        Me.ClientID = ClientID
        Me.ModelGroupID = ModelGroupID
        Me.ServiceContractID = ServiceContractID
        Me.IsForeignAssetModelGroup = IsForeignAssetModelGroup
        Me.IsServiceContractModelGroup = IsServiceContractModelGroup
        Me.IsRepatAssetModelGroup = IsRepatAssetModelGroup
        Me.IsNotDefault = IsNotDefault

    End Sub

    Public Function ApplyLinq(AssetTypeID As Integer?, ModelGroupID As Integer?, ServiceContractID As Integer?, IsForeignAssetModelGroup As Boolean, IsServiceContractModelGroup As Boolean, IsRepatAssetModelGroup As Boolean, IsNotDefault As Boolean) As CacheItem
        ' ClientID is not a parameter, so it is carried over from this instance unchanged and
        ' takes no part in the filter below.
        Dim ret As New CacheItem(Me.AssetTypeID, Me.ClientID, Me.ModelGroupID, Me.ServiceContractID, Me.IsForeignAssetModelGroup, Me.IsServiceContractModelGroup, Me.IsRepatAssetModelGroup, Me.IsNotDefault)
        ret.AssetTypeID = AssetTypeID
        ret.ModelGroupID = ModelGroupID
        ret.ServiceContractID = ServiceContractID
        ret.IsForeignAssetModelGroup = IsForeignAssetModelGroup
        ret.IsServiceContractModelGroup = IsServiceContractModelGroup
        ret.IsRepatAssetModelGroup = IsRepatAssetModelGroup
        ret.IsNotDefault = IsNotDefault
        ' Copies the inherited cache settings so the filtered result behaves like the source entry
        ' apart from its data.
        ret.CacheItemID = Me.CacheItemID
        ret.CacheExpiryMins = Me.CacheExpiryMins
        ret.ExpiryDateTime = Me.ExpiryDateTime
        ret.ProcName = Me.ProcName
        ret.RootName = Me.RootName
        ret.RootDisplayName = Me.RootDisplayName
        ret.IsMaxRows = Me.IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filtRows As IEnumerable(Of DataRow)
            Try
                ' A row must pass every clause. For example, with AssetTypeID 5, ModelGroupID
                ' Nothing and only IsNotDefault True, a row survives only if its ASSETTYPEID is 5
                ' and its ISNOTDEFAULT is true. A DBNull ID fails a set ID filter, and calling
                ' ToList here runs the query inside the Try.
                filtRows = (From row In MasterData
                     Where (ret.AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = ret.AssetTypeID) _
                       AndAlso (ret.ModelGroupID Is Nothing OrElse row.Field(Of Integer?)(Fields.MODELGROUPID) = ret.ModelGroupID) _
                       AndAlso (ret.ServiceContractID Is Nothing OrElse row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = ret.ServiceContractID) _
                       AndAlso (Not ret.IsForeignAssetModelGroup OrElse (ret.IsForeignAssetModelGroup AndAlso row.Field(Of Boolean)(Fields.ISFOREIGNASSETMODELGROUP))) _
                       AndAlso (Not ret.IsServiceContractModelGroup OrElse (ret.IsServiceContractModelGroup AndAlso row.Field(Of Boolean)(Fields.ISSERVICECONTRACTMODELGROUP))) _
                       AndAlso (Not ret.IsRepatAssetModelGroup OrElse (ret.IsRepatAssetModelGroup AndAlso row.Field(Of Boolean)(Fields.ISREPATASSETMODELGROUP))) _
                       AndAlso (Not ret.IsNotDefault OrElse (ret.IsNotDefault AndAlso row.Field(Of Boolean)(Fields.ISNOTDEFAULT)))
                     Select row).ToList()
            Catch ex As Exception
                ' Field(Of Boolean) throws on a DBNull flag column, and a misnamed column also
                ' throws; either error surfaces here, wrapped with the original as the inner
                ' exception.
                Throw New Exception("Linq filtering exception for ModelGroupItem", ex)
            End Try
            If filtRows IsNot Nothing AndAlso filtRows.Count > 0 Then
                ret.MasterData = filtRows.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so a schema-only clone gives
                ' callers the same columns with zero rows.
                ret.MasterData = MasterData.Clone
            End If
        Else
            ret.MasterData = MasterData.Copy
        End If
        Return ret
    End Function

End Class

End Namespace
