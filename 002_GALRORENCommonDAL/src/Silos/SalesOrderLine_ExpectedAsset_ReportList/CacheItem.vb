Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ExpectedAsset_ReportList
''' <summary>
''' SalesOrderLine_ExpectedAsset_ReportList Cache Item.
''' </summary>
''' <remarks></remarks>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Public Properties"
    ''' <summary>
    ''' ApplyLinq treats False as no restriction on the flag and True as keeping only rows whose
    ''' column is True.
    ''' </summary>
    Public Property IsDisposal As Boolean
    Public Property IsTriageRefurbishment As Boolean
    ''' <summary>
    ''' Nothing is sent to the stored procedure as the value. Cache lookup compares this field with
    ''' ExactMatch.
    ''' </summary>
    Public Property SalesOrderID As Integer?
#End Region

#Region "Public Methods/Functions"
    '''<summary>
    ''' The set of SQL 'where clause' parameters used when querying the database.
    ''' Note: Try to avoid using nullable type values.
    ''' Nullable values can mess with indexes and severely affect performance.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list with new SqlParameter objects is built on every read, so each command
            ' gets instances that belong to no other collection.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("IsDisposal", SqlDbType.Bit, ParameterDirection.Input, IsDisposal),
                ParameterHelper.CreateParameter("IsTriageRefurbishment", SqlDbType.Bit, ParameterDirection.Input, IsTriageRefurbishment),
                ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
                }
        End Get
    End Property

    ''' <summary>
    ''' Returns the full list of parameters passed through to the 'ApplyLinq' function.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            '-----------------------------------------------------------------------------------------------
            'If the data stored in the DAL cache is a subset of a rootDataSet(because the search was
            'refined on a Client or Server information object) then specify each of the parameter that could have been
            'used to refine the search...
            '-----------------------------------------------------------------------------------------------
            parameters.AddRange(SQLParameters)
            ' The count is always three here, so ApplyLinq always takes its filtering branch.
            Return parameters
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' These request values are sent to the stored procedure and compared during cache lookup.
    ''' </summary>
    Public Sub New(IsDisposal As Boolean, IsTriageRefurbishment As Boolean, SalesOrderID As Integer?)
        Me.IsDisposal = IsDisposal
        Me.IsTriageRefurbishment = IsTriageRefurbishment
        Me.SalesOrderID = SalesOrderID
    End Sub
#End Region

#Region "Linq Function/Methods"
    ''' <summary>
    ''' Applies search parameters to the Linq expression on the rootDataSet
    ''' </summary>
    ''' <param name="IsDisposal"></param>
    ''' <param name="IsTriageRefurbishment"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Filters from another information object do not apply in the rootDataSet.
    ''' </remarks>
    Public Shadows Function ApplyLinq(IsDisposal As Boolean, IsTriageRefurbishment As Boolean) As CacheItem

        'This section applies an action filter to the data in the local cache...
        Dim retItem As New CacheItem(Me.IsDisposal, Me.IsTriageRefurbishment, Me.SalesOrderID) With {
            .IsDisposal = IsDisposal,
            .IsTriageRefurbishment = IsTriageRefurbishment,
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }

        ' retItem carries the requested flags, not the cached ones. Example: a set cached with
        ' IsDisposal False and requested with True keeps only the rows whose ISDISPOSAL is True.
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then   'Apply the search parameters...
            Dim source As IEnumerable(Of DataRow)
            Try
                ' ToList reads the rows here, before source is counted and copied below, so
                ' errors from row.Field, such as a DBNull flag, arise inside this Try and are
                ' wrapped.
                source = (From row In Me.MasterData
                         Where _
                            (Not retItem.IsDisposal OrElse (retItem.IsDisposal AndAlso row.Field(Of Boolean)(Fields.ISDISPOSAL))) AndAlso _
                            (Not retItem.IsTriageRefurbishment OrElse (retItem.IsTriageRefurbishment AndAlso row.Field(Of Boolean)(Fields.ISTRIAGEREFURBISHMENT)))
                         Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SalesOrderLine_ExpectedAsset_ReportList", ex)
            End Try

            ' CopyToDataTable throws when there are no rows, so an empty result falls back to
            ' Clone, which keeps the columns but holds no rows.
            If source IsNot Nothing AndAlso source.Count > 0 Then
                retItem.MasterData = source.CopyToDataTable
            Else
                retItem.MasterData = Me.MasterData.Clone
            End If
        Else
            retItem.MasterData = Me.MasterData.Copy
        End If
        ' Every branch builds a new DataTable, so changes made by callers do not reach the cached
        ' MasterData.
        Return retItem
    End Function
#End Region

End Class
End Namespace
