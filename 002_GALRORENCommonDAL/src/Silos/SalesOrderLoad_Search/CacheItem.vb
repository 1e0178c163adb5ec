' Holds one cached search: its three request values, which SQLParameters turns into the
' procedure's inputs, plus the result table and cache settings of the framework item. API.Get
' stores one of these per query and calls ApplyLinq on it. ApplyLinq builds a new item that
' carries the caller's IsActive and SalesOrderLoadID and a new table with only the matching rows.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLoad_Search
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property DBSearchText As String
    Public Property IsActive As Boolean
    Public Property SalesOrderLoadID As Integer?

    ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A new list is built on every read.
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
          ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
          ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLoadID)
        }
      End Get
    End Property

    ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim _LinqParameters As New List(Of SqlParameter)
        _LinqParameters.AddRange(SQLParameters)
        Return _LinqParameters
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal DBSearchText As String, ByVal IsActive As Boolean, ByVal SalesOrderLoadID As Integer?)

      With Me
        .DBSearchText = DBSearchText
        .IsActive = IsActive
        .SalesOrderLoadID = SalesOrderLoadID
      End With

    End Sub

    Public Function ApplyLinq(ByVal IsActive As Boolean, ByVal SalesOrderLoadID As Integer?) As CacheItem

      ' Starts from the cached search text, then replaces IsActive and SalesOrderLoadID with the
      ' requested values that the filter below uses.
      Dim _CacheItem As New CacheItem(DBSearchText, Me.IsActive, Me.SalesOrderLoadID)

      _CacheItem.IsActive = IsActive
      _CacheItem.SalesOrderLoadID = SalesOrderLoadID

      _CacheItem.CacheItemID = CacheItemID
      _CacheItem.CacheExpiryMins = CacheExpiryMins
      _CacheItem.ExpiryDateTime = ExpiryDateTime
      _CacheItem.ProcName = ProcName
      _CacheItem.RootName = RootName
      _CacheItem.RootDisplayName = RootDisplayName
      _CacheItem.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Dim query As IEnumerable(Of DataRow)

        Try

          ' A row passes when IsActive is False or its ISACTIVE column is True, and when no ID is
          ' requested or SALESORDERLOADID equals it. Example: request (True, 5) over rows (True,
          ' 5), (False, 5) and (True, 7) keeps only the first.
          query = (From row In MasterData
                  Where (Not _CacheItem.IsActive OrElse (_CacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) _
                  AndAlso (If(_CacheItem.SalesOrderLoadID Is Nothing,
                    True,
                    If(_CacheItem.SalesOrderLoadID Is Nothing,
                    False,
                    row.Field(Of Integer?)(Fields.SALESORDERLOADID) = _CacheItem.SalesOrderLoadID)))
                  Select row).ToList()

        Catch ex As Exception

          ' Wraps failures such as a missing column or a null ISACTIVE value read as Boolean.
          Throw New Exception("Linq filtering exception for SalesOrderLoad_Search", ex)

        End Try

        If query IsNot Nothing AndAlso query.Count > 0 Then
          _CacheItem.MasterData = query.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so no match gives an empty table with the
          ' same columns instead.
          _CacheItem.MasterData = MasterData.Clone
        End If

      Else

        _CacheItem.MasterData = MasterData.Copy

      End If

      Return _CacheItem

    End Function

  End Class
End Namespace
