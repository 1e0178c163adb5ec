Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBScheduler
''' <summary>
''' Cache entry for one SchedulerName filter.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Read anew each time SQLParameters is read, so a change made after construction shows up in
    ''' the next parameter list.
    ''' </summary>
    Public Property SchedulerName As String

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Passed as VarChar; a new parameter is built on every read.
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("SchedulerName", SqlDbType.VarChar, ParameterDirection.Input, SchedulerName)}
        End Get
    End Property

    ''' <summary>
    ''' Copies the single SchedulerName parameter into a fresh list, so items a caller adds to it
    ''' never reach later reads.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
            _LinqParameters.AddRange(Me.SQLParameters)
            Return _LinqParameters
        End Get
    End Property

    ''' <summary>
    ''' Leaves SchedulerName as Nothing until it is set.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(SchedulerName As String)
        Me.SchedulerName = SchedulerName
    End Sub

End Class
End Namespace
