' Holds the filter values and the cached result table for one full-list client price review query,
' on top of the shared framework cache item. The filter properties feed SQLParameters, which turns
' them into typed input parameters for a stored procedure. ApplyLinq builds a new item from a
' loaded one. It copies the filters and cache metadata, replaces ClientID with the requested
' value, and narrows MasterData in memory to the matching rows, so the caller gets its own table
' rather than the loaded one.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientPriceReview_FullList
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region " Properties (6) "

    Public Property ClientID() As Integer?

    Public Property FilterClientPriceReviewStatusID() As Integer?

    Public Property LastPriceReviewFromDate() As Date?

    Public Property LastPriceReviewToDate() As Date?

    Public Property NextPriceReviewDueFromDate() As Date?

    Public Property NextPriceReviewDueToDate() As Date?

#End Region

#Region " Read Only Properties (2) "

    ''' <summary>
    ''' Returns a new list with the same parameters as SQLParameters, so it always holds six entries
    ''' and ApplyLinq always takes its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As Generic.List(Of SqlParameter)
        Get
            Dim para As New Generic.List(Of SqlParameter)
            para.AddRange(SQLParameters)
            Return para
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on every read, one input parameter per filter, and passes a null filter to
    ''' CreateParameter unchanged; the names must match the stored procedure's parameter names.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As Generic.List(Of SqlParameter)
        Get
            Dim para As New Generic.List(Of SqlParameter)
            With para
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("LastPriceReviewFromDate", SqlDbType.Date, ParameterDirection.Input, Me.LastPriceReviewFromDate))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("LastPriceReviewToDate", SqlDbType.Date, ParameterDirection.Input, Me.LastPriceReviewToDate))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("NextPriceReviewDueFromDate", SqlDbType.Date, ParameterDirection.Input, Me.NextPriceReviewDueFromDate))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("NextPriceReviewDueToDate", SqlDbType.Date, ParameterDirection.Input, Me.NextPriceReviewDueToDate))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("FilterClientPriceReviewStatusID", SqlDbType.Int, ParameterDirection.Input, Me.FilterClientPriceReviewStatusID))
            End With
            Return para
        End Get
    End Property

#End Region

#Region " Constructors and Destructors (2) "

    Public Sub New()
    End Sub

    Public Sub New(ByVal LastPriceReviewFromDate As Date?, _
                   ByVal LastPriceReviewToDate As Date?, _
                   ByVal NextPriceReviewDueFromDate As Date?, _
                   ByVal NextPriceReviewDueToDate As Date?, _
                   ByVal ClientID As Integer?, _
                   ByVal FilterClientPriceReviewStatusID As Integer?)
        Me.LastPriceReviewFromDate = LastPriceReviewFromDate
        Me.LastPriceReviewToDate = LastPriceReviewToDate
        Me.NextPriceReviewDueFromDate = NextPriceReviewDueFromDate
        Me.NextPriceReviewDueToDate = NextPriceReviewDueToDate
        Me.ClientID = ClientID
        Me.FilterClientPriceReviewStatusID = FilterClientPriceReviewStatusID
    End Sub

#End Region

#Region " Methods (1) "

    ''' <summary>
    ''' Only ClientID changes here; the status and date filters are carried over as they were sent
    ''' to the stored procedure when the table was loaded.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientID As Integer?) As CacheItem

        'call linqfilter
        Dim thisItem As New CacheItem(Me.LastPriceReviewFromDate, Me.LastPriceReviewToDate, Me.NextPriceReviewDueFromDate, Me.NextPriceReviewDueToDate, Me.ClientID, FilterClientPriceReviewStatusID)

        'add the new filters
        thisItem.ClientID = ClientID

        ' Cache ID and expiry are copied so the returned item still reports the entry its data
        ' came from.
        thisItem.CacheItemID = Me.CacheItemID
        thisItem.CacheExpiryMins = Me.CacheExpiryMins
        thisItem.ExpiryDateTime = Me.ExpiryDateTime

        thisItem.ProcName = Me.ProcName
        thisItem.RootName = Me.RootName
        thisItem.RootDisplayName = Me.RootDisplayName
        thisItem.IsMaxRows = Me.IsMaxRows

        'now we check for a change in the linq params
        'if something has changed, rebuild the datatable with current linq filters
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As Generic.IEnumerable(Of DataRow) = Nothing
            Try
                ' A null ClientID keeps every row; otherwise only rows whose CLIENTID equals it
                ' are kept. Example: a table with clients 3 and 7 filtered with 7 keeps only
                ' client 7's rows.
                rows = (From row In Me.MasterData
                    Where (((thisItem.ClientID Is Nothing) OrElse (thisItem.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = thisItem.ClientID)))
                    Select row).ToList()
            Catch ex As Exception
                ' A missing or non-integer CLIENTID column fails here and is rethrown with the
                ' silo name and the original as inner exception.
                Throw New Exception("Linq filtering exception for ClientPriceReview_FullList", ex)
            End Try

            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the Else
                ' uses Clone, which gives the same columns with no rows.
                thisItem.MasterData = rows.CopyToDataTable()
            Else
                thisItem.MasterData = Me.MasterData.Clone()
            End If

        Else
            'no change. just clone the master
            thisItem.MasterData = Me.MasterData.Copy()

        End If

        'return
        Return thisItem

    End Function

#End Region

End Class
End Namespace
