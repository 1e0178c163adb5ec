' Narrows a cached failure-category table to the rows matching a set of filter values and returns
' a new cache item, leaving the source item's data untouched. ApplyLinq copies the cache metadata
' onto the new item, filters MasterData using the column names in the Fields module, and falls
' back to an empty table with the same columns when nothing matches.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.FailureCategory_List

#Region "CacheItem Class"

Partial Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' The new item is seeded from this item's filter values and then overwritten with the
    ''' arguments, so it describes the requested filter rather than the cached query.
    ''' </summary>
    Public Function ApplyLinq(FailureCategoryID As Nullable(Of Integer), IsActive As Boolean, ServiceItemTypeID As Nullable(Of Integer)) As CacheItem
        Dim cn As New CacheItem(Me.FailureCategoryID, Me.IsActive, Me.ServiceItemTypeID, Me.DBSearchText)
        cn.FailureCategoryID = FailureCategoryID
        cn.IsActive = IsActive
        cn.ServiceItemTypeID = ServiceItemTypeID
        cn.CacheItemID = CacheItemID
        cn.CacheExpiryMins = CacheExpiryMins
        cn.ExpiryDateTime = ExpiryDateTime
        cn.ProcName = ProcName
        cn.RootName = RootName
        cn.RootDisplayName = RootDisplayName
        cn.IsMaxRows = IsMaxRows
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nothing FailureCategoryID or ServiceItemTypeID means no filter on that column,
                ' and IsActive filters only when True: True keeps rows whose ISACTIVE is True,
                ' while False keeps active and inactive rows alike.
                rows = (From row In MasterData Where (cn.FailureCategoryID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.FAILURECATEGORYID) = cn.FailureCategoryID) _
                And If(cn.IsActive, row.Field(Of Boolean)(Fields.ISACTIVE) = cn.IsActive, True) And (cn.ServiceItemTypeID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.SERVICEITEMTYPEID) = cn.ServiceItemTypeID)).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for FailureCategory_List", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so no matches takes the Clone branch
            ' instead.
            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                cn.MasterData = rows.CopyToDataTable
            Else
                cn.MasterData = MasterData.Clone
            End If
        Else
            cn.MasterData = MasterData.Copy
        End If
        Return cn
    End Function
End Class

#End Region

#Region "Fields Module"

''' <summary>
''' Column names that ApplyLinq passes to row.Field when filtering.
''' </summary>
Public Module Fields
    Public FAILURECATEGORYID As String = "FAILURECATEGORYID"
    Public FAILURECATEGORYNAME As String = "FAILURECATEGORYNAME"
    Public FAILURECATEGORYSHORTDESC As String = "FAILURECATEGORYSHORTDESC"
    Public FAILURECODE As String = "FAILURECODE"
    Public ISACTIVE As String = "ISACTIVE"
    Public SERVICEITEMTYPEID As String = "SERVICEITEMTYPEID"
    Public FAILURECATEGORYDESC As String = "FAILURECATEGORYDESC"
    Public SERVICEITEMTYPENAME As String = "SERVICEITEMTYPENAME"
    Public ISINVOICEASMAJORREPAIR As String = "ISINVOICEASMAJORREPAIR"
    Public ISINVOICEASPAINTREPAIRBOSS As String = "ISINVOICEASPAINTREPAIRBOSS"
    Public ISINVOICEASPAINTREPAIRCANNISTER As String = "ISINVOICEASPAINTREPAIRCANNISTER"
End Module

#End Region

End Namespace
