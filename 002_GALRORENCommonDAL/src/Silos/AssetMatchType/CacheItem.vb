' Extends the base cache item with the IsAllCheckedInAsset flag. The flag is sent to the procedure
' as a bit parameter and is also used to filter rows in memory. ApplyLinq produces a new item that
' copies the cached item's metadata. The new item holds either the rows that match the requested
' flag or a copy of the table.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetMatchType
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property IsAllCheckedInAsset As Boolean
    ''' <summary>
    ''' Builds a new single-parameter list on every read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim l As New List(Of SqlParameter)
            l.Add(ParameterHelper.CreateParameter("IsAllCheckedInAsset", SqlDbType.Bit, ParameterDirection.Input, IsAllCheckedInAsset))
            Return l
        End Get
    End Property

    ''' <summary>
    ''' Holds the same single parameter, so it is never empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim l As New List(Of SqlParameter)
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal IsAllCheckedInAsset As Boolean)
        Me.IsAllCheckedInAsset = IsAllCheckedInAsset
    End Sub

    Public Function ApplyLinq(ByVal IsAllCheckedInAsset As Boolean) As CacheItem

        Dim cachedItem As New CacheItem(Me.IsAllCheckedInAsset)
        Dim rows As IEnumerable(Of DataRow)

        ' Overwrites the flag passed to the constructor with the requested one, which the filter
        ' below uses.
        cachedItem.IsAllCheckedInAsset = IsAllCheckedInAsset

        cachedItem.CacheItemID = Me.CacheItemID
        cachedItem.CacheExpiryMins = Me.CacheExpiryMins
        cachedItem.ExpiryDateTime = Me.ExpiryDateTime

        cachedItem.ProcName = Me.ProcName
        cachedItem.RootName = Me.RootName
        cachedItem.RootDisplayName = Me.RootDisplayName
        cachedItem.IsMaxRows = Me.IsMaxRows


        If (Me.LinqParameters IsNot Nothing) AndAlso (Me.LinqParameters.Count > 0) Then


            Try

                ' When the requested flag is False, all rows pass. When it is True, only rows
                ' whose ISALLCHECKEDINASSET column is true pass.
                rows = (From row As DataRow In Me.MasterData
                       Where ( _
                           Not cachedItem.IsAllCheckedInAsset OrElse _
                           (cachedItem.IsAllCheckedInAsset AndAlso row.Field(Of Boolean)(Fields.ISALLCHECKEDINASSET)) _
                       ) Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for AssetMatchType" & "", ex)
            End Try

            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                ' CopyToDataTable fails on an empty sequence, so an empty result goes to the else
                ' branch instead.
                cachedItem.MasterData = rows.CopyToDataTable
            Else
                ' Clone keeps the columns but no rows, giving an empty table with the right
                ' schema.
                cachedItem.MasterData = Me.MasterData.Clone
            End If

        Else
            ' Copy keeps both the schema and all rows, separate from the cached table.
            cachedItem.MasterData = Me.MasterData.Copy
        End If


        Return cachedItem

    End Function

End Class
End Namespace
