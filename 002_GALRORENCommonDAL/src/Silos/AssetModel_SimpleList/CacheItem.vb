' Carries the AssetModelID, AssetTypeID and IsActive filters of the simple-list query and produces
' both the procedure parameters and filtered copies of cached rows. SQLParameters builds new Int
' and Bit input parameters on each read, and LinqParameters copies that list. ApplyLinq returns a
' new item that has the caller's filters and the source entry's identity, expiry and cap flag. Its
' MasterData is a table built from the filtered source rows, so the cached table itself is not
' handed out.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.AssetModel_SimpleList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem


    Public Property AssetModelID As Integer?
    Public Property AssetTypeID As Integer?
    ''' <summary>
    ''' A plain Boolean. False means no active filter rather than inactive only, and both ApplyLinq
    ''' and the matching in API treat it that way.
    ''' </summary>
    Public Property IsActive As Boolean
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                {ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID)},
                {ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID)},
                {ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)}
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim linqParams As New List(Of SqlParameter)
            linqParams.AddRange(SQLParameters)
            Return linqParams
        End Get
    End Property


    Public Sub New()

    End Sub

    Public Sub New(AssetModelID As Integer?,
                   AssetTypeID As Integer?,
                   IsActive As Boolean)
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.IsActive = IsActive

    End Sub

    Public Function ApplyLinq(AssetModelID As Integer?,
                              AssetTypeID As Integer?,
                              IsActive As Boolean
                              ) As CacheItem
        ' The constructor arguments are overwritten at once by the caller's filters, which drive
        ' the row filter below.
        Dim filteredCacheItem As New CacheItem(Me.AssetModelID, Me.AssetTypeID, Me.IsActive)
        filteredCacheItem.AssetModelID = AssetModelID
        filteredCacheItem.AssetTypeID = AssetTypeID
        filteredCacheItem.IsActive = IsActive


        ' ID, expiry and names are copied so that the result still identifies the cached entry it
        ' came from.
        filteredCacheItem.CacheItemID = Me.CacheItemID
        filteredCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        filteredCacheItem.ExpiryDateTime = Me.ExpiryDateTime

        filteredCacheItem.ProcName = Me.ProcName
        filteredCacheItem.RootName = Me.RootName
        filteredCacheItem.RootDisplayName = Me.RootDisplayName
        filteredCacheItem.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            'apply a filter to the returned DataTable
            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                ' Each filter passes every row when unset, meaning a Nothing ID or IsActive False.
                ' Example: AssetTypeID 3 with the others unset keeps only rows whose ASSETTYPEID
                ' is 3. ToList forces evaluation inside the Try, so a failed read is wrapped by
                ' the Catch, for example a DBNull ISACTIVE read as Boolean when IsActive is True.
                filteredRows = (From row In Me.MasterData.AsEnumerable
                               Where (filteredCacheItem.AssetModelID Is Nothing _
                               OrElse (filteredCacheItem.AssetModelID IsNot Nothing _
                               AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = filteredCacheItem.AssetModelID)) _
                               AndAlso (filteredCacheItem.AssetTypeID Is Nothing _
                               OrElse (filteredCacheItem.AssetTypeID IsNot Nothing _
                               AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = filteredCacheItem.AssetTypeID)) _
                               AndAlso (Not filteredCacheItem.IsActive _
                               OrElse (filteredCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                               Select row).ToList()

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for AssetModel_SimpleList", ex)
            End Try


            ' CopyToDataTable throws on an empty sequence, so no matches give Clone instead: the
            ' same columns with no rows.
            If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                filteredCacheItem.MasterData = filteredRows.CopyToDataTable
            Else
                'cant return nothing cos magicProfileID would get confused and junk would return
                filteredCacheItem.MasterData = Me.MasterData.Clone()
            End If
        Else
            filteredCacheItem.MasterData = Me.MasterData.Copy
        End If

        Return filteredCacheItem

    End Function

End Class
End Namespace
