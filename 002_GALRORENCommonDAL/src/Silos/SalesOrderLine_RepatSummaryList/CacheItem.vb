' Holds one cached result of the repat summary query together with the three filter values it was
' loaded with. SQLParameters turns those values into stored-procedure parameters for API.Get.
' ApplyLinq produces a new item whose table holds only the rows matching a request's filters, so
' cached data can serve narrower requests.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_RepatSummaryList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property CompositeOwnerClientID As Integer?
    Public Property HasSuggestedOwnerEmailNotSent As Boolean
    Public Property HasActiveRepatAssetSuggestedOwnerRecipient As Boolean

    ''' <summary>
    ''' Builds new SqlParameter objects on every read, so each command gets its own instances, since
    ''' a SqlParameter cannot belong to two commands' collections at once.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID),
                ParameterHelper.CreateParameter("HasSuggestedOwnerEmailNotSent", SqlDbType.Bit, ParameterDirection.Input, HasSuggestedOwnerEmailNotSent),
                ParameterHelper.CreateParameter("HasActiveRepatAssetSuggestedOwnerRecipient", SqlDbType.Bit, ParameterDirection.Input, HasActiveRepatAssetSuggestedOwnerRecipient)
            }
        End Get
    End Property

    ''' <summary>
    ''' Holds copies of the same three parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(CompositeOwnerClientID As Integer?, HasSuggestedOwnerEmailNotSent As Boolean, HasActiveRepatAssetSuggestedOwnerRecipient As Boolean)
        Me.CompositeOwnerClientID = CompositeOwnerClientID
        Me.HasSuggestedOwnerEmailNotSent = HasSuggestedOwnerEmailNotSent
        Me.HasActiveRepatAssetSuggestedOwnerRecipient = HasActiveRepatAssetSuggestedOwnerRecipient
    End Sub

    Public Function ApplyLinq(CompositeOwnerClientID As Integer?, HasSuggestedOwnerEmailNotSent As Boolean, HasActiveRepatAssetSuggestedOwnerRecipient As Boolean) As CacheItem

        ' The constructor values are overwritten at once by the request's filters, so the returned
        ' item describes the request rather than the cached load.
        Dim filteredCI As New CacheItem(Me.CompositeOwnerClientID, Me.HasSuggestedOwnerEmailNotSent, Me.HasActiveRepatAssetSuggestedOwnerRecipient)
        filteredCI.CompositeOwnerClientID = CompositeOwnerClientID
        filteredCI.HasSuggestedOwnerEmailNotSent = HasSuggestedOwnerEmailNotSent
        filteredCI.HasActiveRepatAssetSuggestedOwnerRecipient = HasActiveRepatAssetSuggestedOwnerRecipient
        filteredCI.CacheItemID = CacheItemID
        filteredCI.CacheExpiryMins = CacheExpiryMins
        filteredCI.ExpiryDateTime = ExpiryDateTime
        filteredCI.ProcName = ProcName
        filteredCI.RootName = RootName
        filteredCI.RootDisplayName = RootDisplayName
        ' IsMaxRows is carried over so the caller can tell the data was truncated.
        filteredCI.IsMaxRows = IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nothing client ID or a False flag applies no filter. A set client ID must
                ' equal the row's value, and a True flag keeps only rows whose column is True. For
                ' example, (Nothing, True, False) keeps every row whose
                ' HASSUGGESTEDOWNEREMAILNOTSENT is True. A DBNull in a tested Boolean column makes
                ' Field throw, and that exception is rethrown wrapped.
                rows = (From row In MasterData.AsEnumerable
                       Where (If(filteredCI.CompositeOwnerClientID Is Nothing, True, If(filteredCI.CompositeOwnerClientID Is Nothing, False, row.Field(Of Integer?)(Fields.COMPOSITEOWNERCLIENTID) = filteredCI.CompositeOwnerClientID))) _
                         AndAlso If(Not filteredCI.HasSuggestedOwnerEmailNotSent = Nothing, If(Not filteredCI.HasSuggestedOwnerEmailNotSent = Nothing, row.Field(Of Boolean)(Fields.HASSUGGESTEDOWNEREMAILNOTSENT) = filteredCI.HasSuggestedOwnerEmailNotSent, False), True) _
                             AndAlso If(Not filteredCI.HasActiveRepatAssetSuggestedOwnerRecipient = Nothing, If(Not filteredCI.HasActiveRepatAssetSuggestedOwnerRecipient = Nothing, row.Field(Of Boolean)(Fields.HASACTIVEREPATASSETSUGGESTEDOWNERRECIPIENT) = filteredCI.HasActiveRepatAssetSuggestedOwnerRecipient, False), True)
                       Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SalesOrderLine_RepatSummaryList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, an empty Clone
            ' that keeps the column schema is used instead.
            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                filteredCI.MasterData = rows.CopyToDataTable
            Else
                filteredCI.MasterData = MasterData.Clone
            End If
        Else
            filteredCI.MasterData = MasterData.Copy
        End If

        Return filteredCI

    End Function

End Class
End Namespace
