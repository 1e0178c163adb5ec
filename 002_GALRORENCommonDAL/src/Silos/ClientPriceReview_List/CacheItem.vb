' Holds the five filter values and the cached result table for one client price review list query.
' API.Get builds it from the request arguments, turns the filters into stored procedure parameters
' through SQLParameters, and compares these properties when it searches its cache. ApplyLinq makes
' the per-request copy, with the same dates and cache metadata, the requested ClientID, and
' MasterData narrowed to that client's rows.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientPriceReview_List
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region " Properties (5) "

    Public Property ClientID() As Integer?

    Public Property NextPriceReviewDueFromDate() As Date?

    Public Property NextPriceReviewDueToDate() As Date?

    Public Property PriceReviewFromDate() As Date?

    Public Property PriceReviewToDate() As Date?

#End Region

#Region " Read Only Properties (2) "

    ''' <summary>
    ''' Holds the same parameters as SQLParameters in a new list, so its count is always five and
    ''' ApplyLinq always takes its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As Generic.List(Of SqlParameter)
        Get
            Dim para As New Generic.List(Of SqlParameter)
            para.AddRange(SQLParameters)
            Return para
        End Get
    End Property

    ''' <summary>
    ''' A new list on each read; the names must match the stored procedure parameters, and a null
    ''' filter goes to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As Generic.List(Of SqlParameter)
        Get
            Dim para As New Generic.List(Of SqlParameter)
            With para
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("NextPriceReviewDueFromDate", SqlDbType.Date, ParameterDirection.Input, Me.NextPriceReviewDueFromDate))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("NextPriceReviewDueToDate", SqlDbType.Date, ParameterDirection.Input, Me.NextPriceReviewDueToDate))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("PriceReviewFromDate", SqlDbType.Date, ParameterDirection.Input, Me.PriceReviewFromDate))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("PriceReviewToDate", SqlDbType.Date, ParameterDirection.Input, Me.PriceReviewToDate))
                .Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
            End With
            Return para
        End Get
    End Property

#End Region

#Region " Constructors and Destructors (2) "

    Public Sub New()
    End Sub

    ''' <summary>
    ''' ClientID comes last; API.Get and ApplyLinq pass their arguments in this order.
    ''' </summary>
    Public Sub New(ByVal NextPriceReviewDueFromDate As Date?, ByVal NextPriceReviewDueToDate As Date?, ByVal PriceReviewFromDate As Date?, ByVal PriceReviewToDate As Date?, ByVal ClientID As Integer?)
        Me.NextPriceReviewDueFromDate = NextPriceReviewDueFromDate
        Me.NextPriceReviewDueToDate = NextPriceReviewDueToDate
        Me.PriceReviewFromDate = PriceReviewFromDate
        Me.PriceReviewToDate = PriceReviewToDate
        Me.ClientID = ClientID
    End Sub

#End Region

#Region " Methods (1) "

    ''' <summary>
    ''' Only ClientID is replaced; the date filters stay as loaded because they were already sent to
    ''' the stored procedure.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientID As Integer?) As CacheItem

        'call linqfilter
        Dim thisItem As New CacheItem(Me.NextPriceReviewDueFromDate, Me.NextPriceReviewDueToDate, Me.PriceReviewFromDate, Me.PriceReviewToDate, Me.ClientID)

        'add the new filters
        thisItem.ClientID = ClientID

        ' Cache ID and expiry come from the cached entry so the copy reports where its data came
        ' from.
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
                ' A null ClientID keeps all rows; otherwise only rows whose CLIENTID equals it are
                ' kept. Example: a table with clients 3 and 7 and a request for 3 returns only
                ' client 3's rows.
                rows = (From row In Me.MasterData
                    Where (((thisItem.ClientID Is Nothing) OrElse (thisItem.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = thisItem.ClientID)))
                    Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ClientPriceReview_List", ex)
            End Try

            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                thisItem.MasterData = rows.CopyToDataTable()
            Else
                ' CopyToDataTable throws on an empty sequence, so an empty result becomes a Clone,
                ' with the same columns and no rows.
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
