' Cache entry for the asset-model query, keyed by asset type and active flag. It builds the
' stored-procedure parameters, and through ApplyLinq it derives a per-request copy of the cached
' table filtered on the ISACTIVE column. The API caches this item unfiltered and hands callers
' only the copies made by ApplyLinq.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetModel_InclAllModels
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property AssetTypeID As Integer?
        Public Property IsActive As Boolean

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' Builds new parameter objects on every read; IsActive is sent as a bit.
                Dim params As New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
                }
                Return params
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim returnItem As New List(Of SqlClient.SqlParameter)
                returnItem.AddRange(SQLParameters)
                Return returnItem
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(AssetTypeID As Integer?, IsActive As Boolean)
            Me.AssetTypeID = AssetTypeID
            Me.IsActive = IsActive
        End Sub

        Public Function ApplyLinq(IsActive As Boolean) As CacheItem

            ' The constructor receives the cached flag, and the initializer then overwrites it
            ' with the requested flag, which drives the filter below.
            Dim returnItem As New CacheItem(AssetTypeID, Me.IsActive) With {
                .IsActive = IsActive,
                .CacheItemID = Me.CacheItemID
            }
            With returnItem
                ' Expiry, procedure names and max-rows status are carried over, so the copy
                ' reports the cached entry's state.
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows
                If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                    Dim filterTable As IEnumerable(Of DataRow)
                    Try
                        ' A requested False keeps every row, and True keeps only rows whose
                        ' ISACTIVE is True. Example: 10 cached rows with 7 active give 7 rows for
                        ' True and 10 for False. A null ISACTIVE makes Field(Of Boolean) throw,
                        ' and that error is wrapped below.
                        filterTable = Me.MasterData.AsEnumerable.Where(Function(row) (.IsActive = False OrElse (.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))).Select(Function(row) row).ToList()
                    Catch ex As Exception
                        Throw New Exception($"Linq filtering exception for AssetModel_InclAllModels", ex)
                    End Try
                    ' CopyToDataTable throws on an empty sequence, so when no row passes, an empty
                    ' Clone with the same columns is used instead.
                    If filterTable IsNot Nothing AndAlso filterTable.Count > 0 Then .MasterData = filterTable.CopyToDataTable Else .MasterData = Me.MasterData.Clone
                Else
                    ' Copy duplicates both schema and rows, so the returned table stays separate
                    ' from the cached one.
                    .MasterData = Me.MasterData.Copy
                End If
            End With
            Return returnItem
        End Function

    End Class
End Namespace
