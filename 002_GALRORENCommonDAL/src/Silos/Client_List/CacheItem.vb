' Holds one Client_List request's parameters together with its cached result, and turns that
' result into filtered copies for callers. The eight properties feed SQLParameters for
' usp_GetClient_List and are also the keys the API compares when searching its cache. ApplyLinq
' makes a new CacheItem carrying the caller's flags and this item's cache metadata, then filters
' MasterData on the Boolean columns named in Fields.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Framework.CacheItem
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Client_List
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Nothing passes through to the Int parameter; the cache search compares this value with
    ''' ExactMatch in both of its match paths.
    ''' </summary>
    Public Property ClientTypeID As Integer?
    ''' <summary>
    ''' For each Boolean flag, False means no restriction on its column and True keeps only rows
    ''' where that column is True.
    ''' </summary>
    Public Property IsActive As Boolean
    Public Property DBSearchText As String
    Public Property IsInstaller As Boolean
    Public Property IsOwner As Boolean
    Public Property HasActiveConfirmedServiceContract As Boolean
    Public Property IsManufacturer As Boolean
    Public Property IsOther As Boolean

    ''' <summary>
    ''' Rebuilt from the current property values on each read, always eight entries in a fixed
    ''' order.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get

            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
            { _
                ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID), _
                ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive), _
                ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText), _
                ParameterHelper.CreateParameter("IsInstaller", SqlDbType.Bit, ParameterDirection.Input, IsInstaller), _
                ParameterHelper.CreateParameter("IsOwner", SqlDbType.Bit, ParameterDirection.Input, IsOwner), _
                ParameterHelper.CreateParameter("HasActiveConfirmedServiceContract", SqlDbType.Bit, ParameterDirection.Input, HasActiveConfirmedServiceContract), _
                ParameterHelper.CreateParameter("IsManufacturer", SqlDbType.Bit, ParameterDirection.Input, IsManufacturer), _
                ParameterHelper.CreateParameter("IsOther", SqlDbType.Bit, ParameterDirection.Input, IsOther) _
            }

        End Get
    End Property

    ''' <summary>
    ''' A new list holding SQLParameters' entries; ApplyLinq only checks that it is non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get

            Dim params As List(Of Microsoft.Data.SqlClient.SqlParameter) = New List(Of Microsoft.Data.SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params

        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New( _
        ByVal ClientTypeID As Integer?, _
        ByVal IsActive As Boolean, _
        ByVal DBSearchText As String, _
        ByVal IsInstaller As Boolean, _
        ByVal IsOwner As Boolean, _
        ByVal HasActiveConfirmedServiceContract As Boolean, _
        ByVal IsManufacturer As Boolean, _
        ByVal IsOther As Boolean)

        Me.ClientTypeID = ClientTypeID
        Me.IsActive = IsActive
        Me.DBSearchText = DBSearchText
        Me.IsInstaller = IsInstaller
        Me.IsOwner = IsOwner
        Me.HasActiveConfirmedServiceContract = HasActiveConfirmedServiceContract
        Me.IsManufacturer = IsManufacturer
        Me.IsOther = IsOther

    End Sub

    ''' <summary>
    ''' Returns a new item instead of changing this one, so the cached entry keeps its flags and
    ''' table. ClientTypeID and DBSearchText come from this item because the cache search already
    ''' required them to match the request.
    ''' </summary>
    Public Function ApplyLinq( _
        ByVal IsActive As Boolean, _
        ByVal IsInstaller As Boolean, _
        ByVal IsOwner As Boolean, _
        ByVal HasActiveConfirmedServiceContract As Boolean, _
        ByVal IsManufacturer As Boolean, _
        ByVal IsOther As Boolean) As CacheItem

        ' Seeded with this item's values; the six flags are then overwritten with the caller's.
        Dim item As CacheItem = New CacheItem(ClientTypeID, Me.IsActive, DBSearchText, Me.IsInstaller, Me.IsOwner, Me.HasActiveConfirmedServiceContract, Me.IsManufacturer, Me.IsOther)

        item.IsActive = IsActive
        item.IsInstaller = IsInstaller
        item.IsOwner = IsOwner
        item.HasActiveConfirmedServiceContract = HasActiveConfirmedServiceContract
        item.IsManufacturer = IsManufacturer
        item.IsOther = IsOther
        ' Keeps the cached entry's id so callers can check it with CacheExists.
        item.CacheItemID = Me.CacheItemID
        item.CacheExpiryMins = Me.CacheExpiryMins
        item.ExpiryDateTime = Me.ExpiryDateTime
        item.ProcName = Me.ProcName
        item.RootName = Me.RootName
        item.RootDisplayName = Me.RootDisplayName
        item.IsMaxRows = Me.IsMaxRows
        ' SQLParameters always yields eight entries, so this test passes and the filter branch
        ' runs.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            ' Each clause passes when its flag is False, or when it is True and the row's column
            ' is True. Example: IsActive and IsOwner True, others False, keeps only rows where
            ' ISACTIVE and ISOWNER are both True. A missing column or a Nothing MasterData also
            ' fails inside this Try.
            Try
                ' ToList runs the query here, so row values are read inside this Try, not at
                ' rows.Count and CopyToDataTable below. Field(Of Boolean) throws on a DBNull column value.
                rows = MasterData.AsEnumerable.Where(Function(row) _
                    ( _
                        ( _
                            item.IsActive = False
                        ) OrElse ( _
                            item.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = True _
                        ) _
                    ) AndAlso ( _
                        ( _
                            item.IsInstaller = False
                        ) OrElse ( _
                            item.IsInstaller AndAlso row.Field(Of Boolean)(Fields.ISINSTALLER) = True _
                        ) _
                    ) AndAlso ( _
                        ( _
                            item.IsOwner = False
                        ) OrElse ( _
                            item.IsOwner AndAlso row.Field(Of Boolean)(Fields.ISOWNER) = True _
                        ) _
                    ) AndAlso ( _
                        ( _
                            item.HasActiveConfirmedServiceContract = False
                        ) OrElse ( _
                            item.HasActiveConfirmedServiceContract AndAlso row.Field(Of Boolean)(Fields.HASACTIVECONFIRMEDSERVICECONTRACT) = True _
                        ) _
                    ) AndAlso ( _
                        ( _
                            item.IsManufacturer = False
                        ) OrElse ( _
                            item.IsManufacturer AndAlso row.Field(Of Boolean)(Fields.ISMANUFACTURER) = True _
                        ) _
                    ) AndAlso ( _
                        ( _
                            item.IsOther = False
                        ) OrElse ( _
                            item.IsOther AndAlso row.Field(Of Boolean)(Fields.ISOTHER) = True _
                        ) _
                    ) _
                ).ToList()
            Catch ex As Exception
                ' The original error is kept as InnerException.
                Throw New Exception("Linq filtering exception for Client_List", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so no matches fall back to Clone, which
            ' copies the schema without rows.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                item.MasterData = rows.CopyToDataTable
            Else
                item.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates schema and rows, so the caller still gets a separate table.
            item.MasterData = MasterData.Copy
        End If

        Return item

    End Function

End Class
End Namespace
