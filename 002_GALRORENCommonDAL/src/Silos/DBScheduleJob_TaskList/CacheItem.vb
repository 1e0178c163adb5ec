Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBScheduleJob_TaskList
''' <summary>
''' Cache entry for one SchedulerID filter of the task list.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property SchedulerID As Integer?

    ''' <summary>
    ''' A new list and parameter on every read, so each command gets parameters no other collection
    ''' holds.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID)}
        End Get
    End Property

    ''' <summary>
    ''' Always one entry, because SQLParameters always holds one. ApplyLinq therefore always takes
    ''' its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
            _LinqParameters.AddRange(Me.SQLParameters)
            Return _LinqParameters
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(SchedulerID As Integer?)
        Me.SchedulerID = SchedulerID
        ' *** COMMENT (2) *** SCHEDULERID is a table value 
    End Sub

    ''' <summary>
    ''' Builds a separate item holding only the rows for the requested SchedulerID. The entry this
    ''' is called on is not modified.
    ''' </summary>
    Public Function ApplyLinq(SchedulerID As Integer?) As CacheItem

        Dim _cacheItem As New CacheItem(Me.SchedulerID)
        With _cacheItem

            ' Replaces the cached entry's SchedulerID so the result reports the filter that was
            ' asked for.
            .SchedulerID = SchedulerID

            ' *** COMMENT (2) *** SCHEDULERID is a table value 

            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                ' Part A - GET FILTERED ENUMERABLE 
                ' *** NOTE *** NEEDS TO HANDLE NULL PARAM VALUES ***

                Dim filteredEnumerable As IEnumerable(Of DataRow)
                Try
                    ' With a filter, rows whose SCHEDULERID is null are dropped. ToList runs the
                    ' query here, so errors in it surface inside this Try.
                    filteredEnumerable = (From row In ' from the master data 
                                              Me.MasterData.AsEnumerable
                                          Where ' apply parameter filters as required
                                              (SchedulerID Is Nothing OrElse (Not (row.Field(Of Integer?)(Fields.SCHEDULERID)) Is Nothing AndAlso row.Field(Of Integer?)(Fields.SCHEDULERID) = SchedulerID)) _
                                          Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for DBScheduleJob_TaskList", ex)
                End Try

                ' Part B - SET CACHE ITEM DATA 
                If filteredEnumerable IsNot Nothing AndAlso filteredEnumerable.Count > 0 Then
                    ' convert the enumerable(s) back to datable(s)
                    _cacheItem.MasterData = filteredEnumerable.CopyToDataTable
                Else
                    ' Clone keeps the columns with no rows, because CopyToDataTable throws on an
                    ' empty sequence.
                    _cacheItem.MasterData = Me.MasterData.Clone
                End If

                ' End Part B

            Else

                _cacheItem.MasterData = Me.MasterData.Copy

            End If

            ' End Part A & B


        End With

        Return _cacheItem

    End Function

End Class
End Namespace
