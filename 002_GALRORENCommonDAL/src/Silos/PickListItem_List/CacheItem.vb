' A cache entry for the pick list item list holds two filter values, a pick list id and an item
' status id, and turns them into stored procedure parameters. ApplyLinq derives a second entry for
' another status by filtering this entry's MasterData rows in memory rather than querying again.
' The new entry gets this entry's cache settings and a freshly built table, so the source entry's
' data is left as it was.
Imports Microsoft.Data

Namespace Silos.PickListItem_List

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property PickListID As Integer?
        Public Property PickListItemStatusID As Integer?

        ''' <summary>
        ''' A new list is built on each read, holding one Int input parameter per filter, in the
        ''' order PickListID then PickListItemStatusID.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.Input, PickListID),
                    Helpers.ParameterHelper.CreateParameter("PickListItemStatusID", SqlDbType.Int, ParameterDirection.Input, PickListItemStatusID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list holding the SQLParameters entries, so a caller can add to it without
        ''' changing the list ApplyLinq tests.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim returnList As New List(Of SqlClient.SqlParameter)
                returnList.AddRange(SQLParameters)
                Return returnList
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal PickListID As Integer?, ByVal PickListItemStatusID As Integer?)
            Me.PickListID = PickListID
            Me.PickListItemStatusID = PickListItemStatusID
        End Sub

        ''' <summary>
        ''' Example: given status 3 over rows with statuses 3, 5 and Nothing, the new item keeps
        ''' only the status 3 row; given Nothing, the where clause passes every row. PickListID
        ''' stays as this item's value.
        ''' </summary>
        Public Function ApplyLinq(PickListItemStatusID As Integer?) As CacheItem

            Dim item As New CacheItem(Me.PickListID, Me.PickListItemStatusID)
            item.PickListItemStatusID = PickListItemStatusID

            item.CacheItemID = CacheItemID
            item.CacheExpiryMins = CacheExpiryMins
            item.ExpiryDateTime = ExpiryDateTime
            item.ProcName = ProcName
            item.RootName = RootName
            item.RootDisplayName = RootDisplayName
            item.IsMaxRows = IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                Dim rawFilteredTable As IEnumerable(Of DataRow)
                Try
                    ' A row with a null status never matches a given status. The query runs
                    ' here (ToList), inside the Try, before Count and CopyToDataTable below.
                    rawFilteredTable = (From row In Me.MasterData
                                Where (item.PickListItemStatusID Is Nothing OrElse If(item.PickListItemStatusID Is Nothing, False, row.Field(Of Integer?)(Fields.PICKLISTITEMSTATUSID) = item.PickListItemStatusID))
                                Select row).ToList()
                Catch ex As Exception
                    ' Any failure while reading a row, such as a missing or non-integer status
                    ' column, reaches the caller wrapped with this message.
                    Throw New Exception("Linq filtering exception for PickListItem_List", ex)
                End Try


                ' CopyToDataTable throws on an empty sequence, so zero matches take Clone instead,
                ' which keeps the columns but has no rows.
                If rawFilteredTable IsNot Nothing AndAlso rawFilteredTable.Count > 0 Then
                    item.MasterData = rawFilteredTable.CopyToDataTable
                Else
                    item.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates schema and rows, so later edits to either item's table stay
                ' separate.
                item.MasterData = Me.MasterData.Copy
            End If

            Return item
            
        End Function

    End Class

End Namespace
