' Holds one cached result of the dispatch and destruction list, together with the client ID it was
' fetched for. SQLParameters turns that ID into the stored-procedure parameter. ApplyLinq builds a
' new item whose MasterData holds only the rows for a requested client ID, and leaves the cached
' table as it was.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_RepatAssetDispatchDestructionList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Sub New()
    End Sub

    Public Sub New(CompositeOwnerClientID As Integer?)
        _CompositeOwnerClientID = CompositeOwnerClientID
    End Sub

    Public Property CompositeOwnerClientID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Each read calls CreateParameter again and builds a new list holding one parameter.
            Return New List(Of SqlParameter) From {CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID)}
        End Get
    End Property

    ''' <summary>
    ''' Always holds the same single parameter as SQLParameters, so the filtering branch in
    ''' ApplyLinq is always the one taken.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim ReturnValue As New List(Of SqlParameter)
            ReturnValue.AddRange(SQLParameters)
            Return ReturnValue
        End Get
    End Property

    Public Function ApplyLinq(ByVal CompositeOwnerClientID As Integer?) As CacheItem

        ' The constructor's ID is replaced on the next line, so the new item carries the requested
        ' ID and not the cached one.
        Dim ReturnValue As New CacheItem(Me.CompositeOwnerClientID)

        ReturnValue.CompositeOwnerClientID = CompositeOwnerClientID
        ReturnValue.CacheItemID = Me.CacheItemID
        ReturnValue.CacheExpiryMins = Me.CacheExpiryMins
        ReturnValue.ExpiryDateTime = Me.ExpiryDateTime
        ReturnValue.ProcName = Me.ProcName
        ReturnValue.RootName = Me.RootName
        ReturnValue.RootDisplayName = Me.RootDisplayName
        ReturnValue.IsMaxRows = Me.IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)

            Try
                ' ToList runs the query inside the Try, so a missing column or a value that is not
                ' an integer is wrapped below. Rows with a null client ID never match a requested
                ' ID. For example, cached IDs 7, 7 and 9 with a request for 7 keep two rows.
                rows = (From row As DataRow In Me.MasterData Where (ReturnValue.CompositeOwnerClientID Is Nothing OrElse (Not ReturnValue.CompositeOwnerClientID Is Nothing AndAlso row.Field(Of Integer?)(Fields.COMPOSITEOWNERCLIENTID) = ReturnValue.CompositeOwnerClientID)) Select row).ToList()
            Catch ex As Exception
                Throw New Exception($"Linq filtering exception for SalesOrderLine_RepatAssetDispatchDestructionList", ex)
            End Try

            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                ReturnValue.MasterData = rows.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so an empty result becomes an empty
                ' clone that keeps the cached table's columns.
                ReturnValue.MasterData = Me.MasterData.Clone
            End If
        Else
            ReturnValue.MasterData = Me.MasterData.Copy
        End If

        Return ReturnValue
    End Function


End Class
End Namespace
