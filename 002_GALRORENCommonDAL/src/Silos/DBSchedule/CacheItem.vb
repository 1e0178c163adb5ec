Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBSchedule
  ''' <summary>
  ''' Represents a set of records retrieved using a particular set of parameters with 
  ''' methods to extract various forms of the record set.
  ''' </summary>
  ''' <remarks>
  ''' A CacheItem object is stored in the CacheItemList (a memory-based collection of
  ''' CacheItem objects). Each CacheItem can be queried in many 
  ''' different ways to filter and return information.
  ''' </remarks>
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ScheduleID As Integer?
    Public Property SchedulerID As Integer?

    ''' <summary>
    ''' Both IDs are always sent, including ones that are Nothing. A new list is built on each read,
    ''' so no SqlParameter is shared between commands.
    ''' </summary>
    ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameterList As New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID),
          ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID)
        }
        Return parameterList
      End Get
    End Property

    ''' <summary>
    ''' Always holds two entries, so ApplyLinq always takes the filtering branch.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameterList As New List(Of SqlParameter)
        parameterList.AddRange(SQLParameters)
        Return parameterList
      End Get
    End Property

    ''' <summary>
    ''' Leaves both IDs as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets members on a new cache item ready for the application of the Linq command to the parameters
    ''' used to create this cache item
    ''' </summary>
    ''' <param name="ScheduleID"></param>
    ''' <param name="SchedulerID"></param>
    Public Sub New(ScheduleID As Integer?,
                   SchedulerID As Integer?)
      Me.ScheduleID = ScheduleID
      Me.SchedulerID = SchedulerID
    End Sub

    ''' <summary>
    ''' Returns a list of results based on the given cache filter fields.
    ''' </summary>
    ''' <remarks>
    ''' The instance object of CacheItem which calls ApplyLinq() represents the source data to which
    ''' the Linq will be applied.  If multiple Linq operations are required (eg a call to a set of rows
    ''' with a call to retreive items from each row) then do not call ApplyLinq() twice because this
    ''' involes a copy of the data which is expensive.  Instead, construct a guard clause to 
    ''' ensure that only the requested rows are retrieved.
    ''' </remarks>
    Public Function ApplyLinq(ScheduleID As Integer?,
                              SchedulerID As Integer?) As CacheItem
      ' The With block overwrites the cached IDs with the requested ones, so the result describes
      ' the request rather than the cache entry.
      Dim filteredItem As New CacheItem(Me.ScheduleID, Me.SchedulerID) With {
        .ScheduleID = ScheduleID,
        .SchedulerID = SchedulerID
      }

      ' Copied so callers see the cache entry's ID, expiry and truncation flag. The table itself
      ' is copied below.
      filteredItem.CacheItemID = CacheItemID
      filteredItem.CacheExpiryMins = CacheExpiryMins
      filteredItem.ExpiryDateTime = ExpiryDateTime
      filteredItem.ProcName = ProcName
      filteredItem.RootName = RootName
      filteredItem.RootDisplayName = RootDisplayName
      filteredItem.IsMaxRows = IsMaxRows


      If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

        Dim selection As IEnumerable(Of DataRow)
        Try
          ' A Nothing ID keeps every row; otherwise the column must equal the ID. Example:
          ' ScheduleID Nothing with SchedulerID 7 keeps every row whose SCHEDULERID is 7.
          selection = (From row In MasterData
                       Where
                        (If(filteredItem.ScheduleID.HasValue = False, True, If(filteredItem.ScheduleID Is Nothing, False, row.Field(Of Nullable(Of Integer))(Fields.SCHEDULEID) = filteredItem.ScheduleID))) AndAlso
                        (If(filteredItem.SchedulerID.HasValue = False, True, If(filteredItem.SchedulerID Is Nothing, False, row.Field(Of Nullable(Of Integer))(Fields.SCHEDULERID) = filteredItem.SchedulerID)))
                       Select row).ToList()
        Catch ex As Exception
          ' Adds the silo name to the message and keeps the original error as InnerException.
          Throw New Exception($"Linq filtering exception for DBSchedule", ex)
        End Try

        ' Copy filtered datatable to the results set
        If Not selection Is Nothing AndAlso selection.Count > 0 Then
          ' Populate CacheItem with a table containing the requested rows
          filteredItem.MasterData = selection.CopyToDataTable()
        Else
          ' We need to represent the possibility of no data rowss being returned from Linq in case this
          ' is the path the code taked in the caller. So we create an empty table so that when
          ' we call .Count on it no error is thrown, provided the caller has coded the .MasterData.Count
          ' test properly.
          ' Safer than returning nothing (null) which would give calling code scope for runtime error
          ' if not tested properly.
          filteredItem.MasterData = MasterData.Clone()
        End If
      Else
        ' Return everything
        filteredItem.MasterData = MasterData.Copy()
      End If
      ' Always a new item with its own table, so edits to it never reach the cached MasterData.
      Return filteredItem
    End Function

  End Class
End Namespace
