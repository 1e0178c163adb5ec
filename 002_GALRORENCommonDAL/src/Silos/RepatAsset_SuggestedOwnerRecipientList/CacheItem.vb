' Holds one cached set of suggested-owner recipient rows, keyed by a nullable client ID and an
' external flag, and builds filtered copies from it. The two key properties feed SQLParameters for
' the stored procedure call. ApplyLinq copies the cache bookkeeping onto a new item and narrows
' the master rows by IsExternal, leaving the cached item unchanged.
Imports Microsoft.Data

Namespace Silos.RepatAsset_SuggestedOwnerRecipientList

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Declarations"

    Public Property SuggestedOwnerClientID As Integer?

    Public Property IsExternal As Boolean

#End Region

#Region "Parameters"

    ''' <summary>
    ''' A new list is built on every read, so each caller gets its own list; a Nothing client ID is
    ''' passed to CreateParameter as it stands.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("SuggestedOwnerClientID", SqlDbType.Int, ParameterDirection.Input, SuggestedOwnerClientID),
                                                         DAL.Helpers.ParameterHelper.CreateParameter("IsExternal", SqlDbType.Bit, ParameterDirection.Input, IsExternal)}
      End Get
    End Property

    ''' <summary>
    ''' A separate list holding the same parameters as SQLParameters; ApplyLinq only checks that it
    ''' is non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

#End Region

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal SuggestedOwnerClientID As Integer?,
                   ByVal IsExternal As Boolean)
      Me.SuggestedOwnerClientID = SuggestedOwnerClientID
      Me.IsExternal = IsExternal
    End Sub

    Public Shadows Function ApplyLinq(ByVal IsExternal As Boolean) As CacheItem
      ' Starts from this item's key and then overwrites IsExternal with the requested value, so
      ' the new item describes the filtered view rather than the cached query.
      Dim cacheItem As New CacheItem(SuggestedOwnerClientID, Me.IsExternal)
      cacheItem.IsExternal = IsExternal

      'key properties
      cacheItem.CacheItemID = CacheItemID
      cacheItem.CacheExpiryMins = CacheExpiryMins
      cacheItem.ExpiryDateTime = ExpiryDateTime
      cacheItem.ProcName = ProcName
      cacheItem.RootName = RootName
      cacheItem.RootDisplayName = RootDisplayName
      cacheItem.IsMaxRows = IsMaxRows

      'filter
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim results As IEnumerable(Of DataRow)
        Try
          ' With IsExternal False every row passes; with True only rows whose ISEXTERNAL column is
          ' True remain, so 10 rows of which 3 are external give 3.
          results =
            (From row In MasterData
            Where (Not cacheItem.IsExternal _
                   OrElse cacheItem.IsExternal AndAlso row.Field(Of Boolean)(Fields.ISEXTERNAL))
            Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for RepatAsset_SuggestedOwnerRecipientList", ex)
        End Try
        'copy
        If results IsNot Nothing AndAlso results.Count > 0 Then
          cacheItem.MasterData = results.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty result keeps the schema
          ' through Clone with no rows.
          cacheItem.MasterData = MasterData.Clone
        End If
      Else
        'copy
        cacheItem.MasterData = MasterData.Copy
      End If

      Return cacheItem
    End Function

  End Class

  Public Module Fields

    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISBCC As String = "ISBCC"
    Public ISCC As String = "ISCC"
    Public SUGGESTEDOWNERCLIENTID As String = "SUGGESTEDOWNERCLIENTID"
    Public ISEXTERNAL As String = "ISEXTERNAL"

  End Module

End Namespace
