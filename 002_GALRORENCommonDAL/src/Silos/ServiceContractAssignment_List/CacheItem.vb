' Carries one result of the service contract assignment list query. It holds the six optional ID
' filters it was fetched with, parameters built from them, and the rows in MasterData inherited
' from Framework.CacheItem. The API creates one per database call. It serves later requests by
' calling ApplyLinq on a cached item, which returns a new item with the requested filters and a
' separate DataTable of matching rows, leaving the cached rows untouched.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractAssignment_List

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ServiceContractID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ClientID As Integer?
        Public Property ManufacturerID As Integer?
        Public Property ModelGroupID As Integer?
        Public Property AssetModelID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, in the order and names the stored procedure receives;
        ''' Nothing IDs are passed to CreateParameter as they stand.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                    ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
                    ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID),
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A copy of SQLParameters, so it always holds six entries and ApplyLinq always takes its
        ''' filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim rtn As New List(Of SqlParameter)
                rtn.AddRange(SQLParameters)
                Return rtn
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Me.New runs the base constructor before the IDs are stored.
        ''' </summary>
        Public Sub New(ServiceContractID As Integer?, AssetTypeID As Integer?, ClientID As Integer?, ManufacturerID As Integer?, ModelGroupID As Integer?, AssetModelID As Integer?)
            Me.New()
            Me.ServiceContractID = ServiceContractID
            Me.AssetTypeID = AssetTypeID
            Me.ClientID = ClientID
            Me.ManufacturerID = ManufacturerID
            Me.ModelGroupID = ModelGroupID
            Me.AssetModelID = AssetModelID
        End Sub

        Public Function ApplyLinq(ByVal ServiceContractID As Integer?, ByVal ManufacturerID As Integer?, ByVal ModelGroupID As Integer?, ByVal AssetModelID As Integer?) As CacheItem

            ' The four filter IDs are replaced by the requested ones, while AssetTypeID and
            ' ClientID keep the cached values. Cache ID, expiry and names are copied so the result
            ' reports the same cache entry.
            Dim CacheItem As New CacheItem(Me.ServiceContractID, AssetTypeID, ClientID, Me.ManufacturerID, Me.ModelGroupID, Me.AssetModelID) With {
            .ServiceContractID = ServiceContractID,
            .ManufacturerID = ManufacturerID,
            .ModelGroupID = ModelGroupID,
            .AssetModelID = AssetModelID,
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                Dim DR As IEnumerable(Of DataRow)
                Try
                    ' A Nothing filter passes every row. Otherwise the column must equal it. With
                    ' ManufacturerID 7, rows with MANUFACTURERID 7 stay; rows with 3 or NULL drop,
                    ' because a NULL comparison yields Nothing, which Where treats as false.
                    DR = (From row As DataRow In Me.MasterData
                         Where (
                         Not CacheItem.ServiceContractID.HasValue OrElse
                         (CacheItem.ServiceContractID.HasValue AndAlso (row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = CacheItem.ServiceContractID))
                         ) AndAlso
                         (
                         Not CacheItem.ManufacturerID.HasValue OrElse
                         (CacheItem.ManufacturerID.HasValue AndAlso (row.Field(Of Integer?)(Fields.MANUFACTURERID) = CacheItem.ManufacturerID))
                         ) AndAlso
                         (
                         Not CacheItem.ModelGroupID.HasValue OrElse
                         (CacheItem.ModelGroupID.HasValue AndAlso (row.Field(Of Integer?)(Fields.MODELGROUPID) = CacheItem.ModelGroupID))
                         ) AndAlso
                         (
                         Not CacheItem.AssetModelID.HasValue OrElse
                         (CacheItem.AssetModelID.HasValue AndAlso (row.Field(Of Integer?)(Fields.ASSETMODELID) = CacheItem.AssetModelID))
                         )
                         Select row).ToList()
                Catch ex As Exception
                    ' Wraps failures such as a missing column, or one that cannot be read as
                    ' Integer?, with the query's name.
                    Throw New Exception("Linq filtering exception for ServiceContractAssignment_List", ex)
                End Try

                ' The query has already run inside the Try; here the list is counted and copied.
                If (DR IsNot Nothing) AndAlso (DR.Count > 0) Then
                    ' CopyToDataTable throws on an empty sequence, which is why the count is
                    ' checked first.
                    CacheItem.MasterData = DR.CopyToDataTable
                Else
                    ' Clone gives the same columns with no rows, so a filter with no matches
                    ' yields an empty table, not Nothing.
                    CacheItem.MasterData = Me.MasterData.Clone
                End If

            Else

                ' Copy duplicates schema and rows so the caller never shares the cached table.
                CacheItem.MasterData = Me.MasterData.Copy

            End If

            Return CacheItem

        End Function

    End Class

End Namespace
