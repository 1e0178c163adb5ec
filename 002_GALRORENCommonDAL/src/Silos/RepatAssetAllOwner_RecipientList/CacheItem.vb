' Extends the framework cache item with the IsExternal flag, which is the procedure's parameter
' and also filters its rows. SQLParameters turns the flag into a Bit parameter for the query.
' ApplyLinq builds a new item from a cached one, copying its identity, expiry and max-rows
' metadata. It attaches a table filtered for the caller's flag, so one untrimmed non-external load
' can answer both kinds of request.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.RepatAssetAllOwner_RecipientList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property IsExternal As Boolean

    ''' <summary>
    ''' A new list on each read, holding one Bit input parameter named IsExternal.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim pl As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            pl.Add(Helpers.ParameterHelper.CreateParameter("IsExternal", SqlDbType.Bit, ParameterDirection.Input, IsExternal))

            Return pl
        End Get
    End Property

    ''' <summary>
    ''' A separate list with the same parameters as SQLParameters; ApplyLinq filters only when it is
    ''' not empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim pl As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            pl.AddRange(SQLParameters)
            Return pl
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(IsExternal As Boolean)
        Me.IsExternal = IsExternal
    End Sub

    ''' <summary>
    ''' Me.IsExternal describes the cached rows and the argument describes the request; the new item
    ''' takes the request's flag.
    ''' </summary>
    Public Function ApplyLinq(IsExternal As Boolean) As CacheItem
        Dim otpt As New CacheItem(Me.IsExternal)
        otpt.IsExternal = IsExternal

        otpt.CacheItemID = CacheItemID
        otpt.CacheExpiryMins = CacheExpiryMins
        otpt.ExpiryDateTime = ExpiryDateTime
        otpt.ProcName = ProcName
        otpt.RootName = RootName
        otpt.RootDisplayName = RootDisplayName
        otpt.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim tmp As IEnumerable(Of DataRow)

            Try
                ' With IsExternal False every row is kept; with True only rows whose ISEXTERNAL
                ' column is True. A DBNull or missing ISEXTERNAL column makes Field throw, and the
                ' error is rethrown below with the original as the inner exception.
                tmp = MasterData.AsEnumerable.Where(Function(row) (Not otpt.IsExternal OrElse (otpt.IsExternal AndAlso row.Field(Of Boolean)(Fields.ISEXTERNAL)))).Select(Function(row) row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for RepatAssetAllOwner_RecipientList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone gives the
            ' same columns with no rows.
            If tmp IsNot Nothing AndAlso tmp.Count > 0 Then
                otpt.MasterData = tmp.CopyToDataTable
            Else
                otpt.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates schema and rows, so the caller never shares the cached table.
            otpt.MasterData = MasterData.Copy
        End If

        Return otpt
    End Function

End Class
End Namespace
