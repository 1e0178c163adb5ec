' Defines the cache entry for YNAnswer_YesNo: the optional YNAnswerID parameter, the stored
' procedure's parameter list and a filter that produces a new item holding only the matching rows.
' Fields names the columns the filter and callers read.
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.YNAnswer_YesNo

  Public Class CacheExpiry

  End Class

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties for DB Procedure"
    ''' <summary>
    ''' Parameters
    ''' </summary>
    Public Property YNAnswerID As Integer? '(ID)
#End Region

#Region " Properties required for DB API"
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A single Int input parameter; a Nothing ID is passed through as the parameter value.
        Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("YNAnswerID", System.Data.SqlDbType.Int, ParameterDirection.Input, YNAnswerID)
        }
      End Get
    End Property
#End Region

#Region " Properties required for local filtering/linq"
    ''' <summary>
    ''' List of parameters for linq. All must be specified - set to Nothing if not required
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        ' A new list is built so that callers can change it without touching SQLParameters.
        Dim Params As New List(Of SqlParameter)
        Params.AddRange(SQLParameters)
        Return Params
      End Get
    End Property
#End Region

    Public Sub New()
    End Sub

    Public Sub New(YNAnswerID As Integer?)
      Me.YNAnswerID = YNAnswerID
    End Sub

#Region " Public Functions"

    ''' <summary>
    ''' Apply filtering for all parameters
    ''' </summary>
    Public Function ApplyLinq(YNAnswerID As Integer?) As CacheItem

      'Create a new cache item
      Dim newCacheItem As New CacheItem(Me.YNAnswerID)
      ' The new item reports the requested ID rather than the cached one, while the copied
      ' metadata keeps expiry and truncation state.
      newCacheItem.YNAnswerID = YNAnswerID
      newCacheItem.CacheItemID = CacheItemID
      newCacheItem.CacheExpiryMins = CacheExpiryMins
      newCacheItem.ExpiryDateTime = ExpiryDateTime
      newCacheItem.ProcName = ProcName
      newCacheItem.RootName = RootName
      newCacheItem.RootDisplayName = RootDisplayName
      newCacheItem.IsMaxRows = IsMaxRows

      'Get the rows we want
      If LinqParameters Is Nothing OrElse LinqParameters.Count = 0 Then
        newCacheItem.MasterData = MasterData.Copy
      Else
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' A request with no ID keeps all rows; for example, ID 2 keeps only rows whose
          ' YNANSWERID is 2.
          rows = MasterData.AsEnumerable.
          Where(Function(row As DataRow) (Not newCacheItem.YNAnswerID.HasValue OrElse row.Field(Of Integer?)(Fields.YNANSWERID) = newCacheItem.YNAnswerID)
                 ).Select(Function(row) row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for YNAnswer_YesNo", ex)
        End Try
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          newCacheItem.MasterData = rows.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so no matches yield an empty clone with
          ' the same columns.
          newCacheItem.MasterData = MasterData.Clone
        End If
      End If

      'Return
      Return newCacheItem

    End Function
#End Region

  End Class

  ''' <summary>
  ''' Column names as returned by usp_GetYNAnswer_YesNo, used when reading rows.
  ''' </summary>
  Public Module Fields
    Public YNANSWERID As String = "YNANSWERID"
    Public YNANSWERNAME As String = "YNANSWERNAME"
    Public ISNO As String = "ISNO"
    Public ISYES As String = "ISYES"
  End Module

End Namespace
