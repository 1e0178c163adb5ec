' Defines the DBSecurityGroup cache entry and the column names of its rows. CacheItem keeps the
' request flag and builds the single SQL parameter sent to the database. ApplyLinq turns a cached
' entry into a per-request copy filtered on the ISUSERCONFIGURABLE column.
Option Explicit On
Option Strict On

Imports Microsoft.Data.SqlClient

Namespace Silos.DBSecurityGroup

''' <summary>
''' Has no members; API.Get performs this silo's expiry sweep itself.
''' </summary>
Public Class CacheExpiry

End Class

''' <summary>
''' Description of CacheItem.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem
#Region " Properties "

    Public Property IsUserConfigurable As Boolean

    ''' <summary>
    ''' Builds new parameter objects on every read, so each command receives its own instances.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            'Place the extra parameter that is required only when connecting to the database
            Dim params As New List(Of SqlParameter)
            params.Add(Helpers.ParameterHelper.CreateParameter("IsUserConfigurable", SqlDbType.Bit, ParameterDirection.Input, IsUserConfigurable))
            Return params
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lParams As New List(Of SqlParameter)
            lParams.AddRange(SQLParameters)
            Return lParams
        End Get
    End Property
#End Region
#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(IsUserConfigurable As Boolean)
        MyBase.New()

        Me.IsUserConfigurable = IsUserConfigurable
    End Sub

#End Region
#Region " Methods "
    Public Function ApplyLinq(IsUserConfigurable As Boolean) As CacheItem
        ' The constructor's flag is replaced at once by the caller's, so the copy reflects the
        ' request rather than the fetch.
        Dim item As New CacheItem(Me.IsUserConfigurable)
        item.IsUserConfigurable = IsUserConfigurable
        'copy the cache details, then filter the cached rows on the IsUserConfigurable flag
        item.CacheItemID = CacheItemID
        item.CacheExpiryMins = CacheExpiryMins
        item.ExpiryDateTime = ExpiryDateTime
        item.ProcName = ProcName
        item.RootName = RootName
        item.RootDisplayName = RootDisplayName
        item.IsMaxRows = IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim dataRows As IEnumerable(Of DataRow)

            Try
                ' False keeps every row, and True keeps rows whose ISUSERCONFIGURABLE is true.
                ' Field(Of Boolean) throws on a missing column or DBNull, which surfaces as the
                ' wrapped exception.
                dataRows = (From row In MasterData Where Not item.IsUserConfigurable OrElse (item.IsUserConfigurable AndAlso row.Field(Of Boolean)(Fields.ISUSERCONFIGURABLE)) Select row).ToList()
            Catch ex As Exception
                Throw New Exception($"Linq filtering exception for DBSecurityGroup", ex)
            End Try

            If Not dataRows Is Nothing AndAlso dataRows.Count > 0 Then
                item.MasterData = dataRows.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so an empty result becomes a Clone
                ' with the schema but no rows.
                item.MasterData = MasterData.Clone
            End If
        Else
            item.MasterData = MasterData.Copy
        End If

        Return item
    End Function

#End Region

End Class

''' <summary>
''' Column names of the result rows; ApplyLinq filters on ISUSERCONFIGURABLE.
''' </summary>
Public Module Fields

    Public ADMINNAME As String = "ADMINNAME"
    Public ISSYSTEM As String = "ISSYSTEM"
    Public ISUNIVERSALFULLACCESS As String = "ISUNIVERSALFULLACCESS"
    Public SECURITYGROUPID As String = "SECURITYGROUPID"
    Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
    Public ISUSERCONFIGURABLE As String = "ISUSERCONFIGURABLE"
    Public APPINSTANCEID As String = "APPINSTANCEID"

End Module

End Namespace
