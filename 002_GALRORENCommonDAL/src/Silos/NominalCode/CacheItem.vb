' Adds the IsActive flag to the framework cache item and uses it in two places. It is the single
' input parameter of the nominal code query, and it is the filter ApplyLinq puts on cached rows.
' API fills MasterData once per cached item and hands callers the result of ApplyLinq: a new item
' with the cached metadata but its own table.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.NominalCode

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property IsActive As Boolean

    ''' <summary>
    ''' Builds new SqlParameter objects on every read, because a SqlParameter can belong to only one
    ''' parameter collection at a time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal IsActive As Boolean)
      MyBase.New
      Me.IsActive = IsActive
    End Sub

    ''' <summary>
    ''' Keeps every row when the given flag is False, and only rows whose ISACTIVE column is True
    ''' when it is True. The new item takes the given flag, not the cached one. Example: cached rows
    ''' with ISACTIVE True, False, True and a True request give two rows.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem

      Dim ReturnData As IEnumerable(Of DataRow)
      Dim ci As New CacheItem(Me.IsActive)

      ci.IsActive = IsActive
      ci.CacheItemID = CacheItemID
      ci.CacheExpiryMins = CacheExpiryMins
      ci.ExpiryDateTime = ExpiryDateTime
      ci.ProcName = ProcName
      ci.RootName = RootName
      ci.RootDisplayName = RootDisplayName
      ci.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Try
          ReturnData = (From row In MasterData
                        Where (Not (ci.IsActive) OrElse (ci.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                        Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for NominalCode", ex)
        End Try

        If ReturnData IsNot Nothing AndAlso ReturnData.Count > 0 Then
          ci.MasterData = ReturnData.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so when no rows match, the result is a
          ' schema-only clone of the cached table.
          ci.MasterData = Me.MasterData.Clone
        End If

      Else

        ci.MasterData = Me.MasterData.Copy

      End If

      Return ci

    End Function

  End Class

End Namespace
