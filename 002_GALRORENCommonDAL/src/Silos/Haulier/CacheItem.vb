' Holds the filter values for one haulier query, together with the result table it inherits from
' the framework cache item. SQLParameters turns the filters into procedure parameters for a
' database fetch. ApplyLinq narrows a cached table to a caller's filters and returns a new item,
' so the cached item is never modified.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers.ParameterHelper

Namespace Silos.Haulier
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property HaulierTypeID As Integer?
    Public Property IsActive As Boolean
    ''' <summary>
    ''' Builds new SqlParameter objects on every read, so each command gets its own instances.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim parameterList As New List(Of SqlParameter)

            parameterList.Add(CreateParameter("HaulierTypeID", SqlDbType.Int, ParameterDirection.Input, HaulierTypeID))
            parameterList.Add(CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

            Return parameterList
        End Get
    End Property
    ''' <summary>
    ''' Holds the same parameters as SQLParameters in a separate list, and ApplyLinq filters only
    ''' when this list is non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim parameterList As New List(Of SqlParameter)

            parameterList.AddRange(SQLParameters)

            Return parameterList
        End Get
    End Property

    Public Sub New()
    End Sub
    Public Sub New(
        HaulierTypeID As Integer?,
        IsActive As Boolean
    )
        Me.HaulierTypeID = HaulierTypeID
        Me.IsActive = IsActive
    End Sub

    Public Function ApplyLinq(
        HaulierTypeID As Integer?,
        IsActive As Boolean
    ) As CacheItem
        ' The constructor values are overwritten just below, so the result carries the requested
        ' filters rather than the ones the cache was fetched with.
        Dim cachedItem As New CacheItem(
            HaulierTypeID:=Me.HaulierTypeID,
            IsActive:=Me.IsActive
        )
        cachedItem.HaulierTypeID = HaulierTypeID
        cachedItem.IsActive = IsActive

        cachedItem.CacheItemID = CacheItemID
        cachedItem.CacheExpiryMins = CacheExpiryMins
        cachedItem.ExpiryDateTime = ExpiryDateTime

        cachedItem.ProcName = ProcName
        cachedItem.RootName = RootName
        cachedItem.RootDisplayName = RootDisplayName
        cachedItem.IsMaxRows = IsMaxRows

        If (Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0) Then
            Dim filteredData As IEnumerable(Of DataRow)

            Try
                ' A Nothing type or a False IsActive turns that condition off. Example: a request
                ' for type 3 with active True keeps rows whose HAULIERTYPEID is 3 and ISACTIVE is
                ' True, while (Nothing, False) keeps every row.
                filteredData = MasterData.AsEnumerable() _
                    .Where(Function(row)
                               Return (cachedItem.HaulierTypeID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.HAULIERTYPEID) = cachedItem.HaulierTypeID) _
                               AndAlso (cachedItem.IsActive = False OrElse row.Field(Of Boolean)(Fields.ISACTIVE) = cachedItem.IsActive)
                           End Function) _
                    .Select(Function(row) row).ToList()
            Catch ex As Exception
                ' Wraps any failure while reading columns, such as a DBNull in ISACTIVE read as
                ' Boolean.
                Throw New Exception("Linq filtering exception for Haulier", ex)
            End Try

            If Not filteredData Is Nothing AndAlso filteredData.Count > 0 Then
                cachedItem.MasterData = filteredData.CopyToDataTable()
            Else
                ' CopyToDataTable throws on an empty sequence, so when nothing matches, the result
                ' is an empty table with the same columns.
                cachedItem.MasterData = MasterData.Clone
            End If
        Else
            cachedItem.MasterData = MasterData.Copy
        End If

        Return cachedItem
    End Function
End Class
End Namespace
