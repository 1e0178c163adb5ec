' Holds one cached DispatchLoadOrder result, keyed by two nullable IDs, on top of the framework
' cache item. The keys build SQLParameters, which the caller binds to the stored procedure. Later,
' ApplyLinq narrows the cached MasterData table to the rows a caller asked for. It leaves the
' cached item unchanged and returns a new item with the requested keys and a filtered table, so
' one broad cached result can serve narrower requests.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.DispatchLoadOrder

    Partial Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ' Primary key props
        Public Property DispatchLoadID As Int32? = Nothing
        Public Property DispatchOrderID As Int32? = Nothing





#Region " Getters "

  ''' <summary>
  ''' Each read builds a new list of new SqlParameter objects, so every command owns its own
  ''' parameters; a Nothing key is handed to CreateParameter as it is.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID),
        ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID)
        }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim returnValue As New List(Of SqlParameter)
      returnValue.AddRange(SQLParameters)
      Return returnValue
    End Get
  End Property

  Public Sub New()

  End Sub

  Public Sub New(
     ByVal DispatchLoadID As Integer?,
     ByVal DispatchOrderID As Integer?
  )
    Me.DispatchLoadID = DispatchLoadID
    Me.DispatchOrderID = DispatchOrderID
  End Sub

  ''' <summary>
  ''' Only the methods get used in Linq as the methods are evaluated, properties aren't, hence the work round. All cache properties referenced must be initialised to values passed in as parameters if the item is to be retrieved from the result cache
  ''' </summary>
  Public Function ApplyLinq(
     ByVal DispatchLoadID As Integer?,
     ByVal DispatchOrderID As Integer?
  ) As CacheItem

    ' The constructor's key values are overwritten just below by the requested keys, so the
    ' returned item describes the request rather than the cached query.
    Dim returnValue As New CacheItem(Me.DispatchLoadID, Me.DispatchOrderID)

    returnValue.DispatchLoadID = DispatchLoadID
    returnValue.DispatchOrderID = DispatchOrderID
    returnValue.CacheItemID = Me.CacheItemID
    returnValue.CacheExpiryMins = Me.CacheExpiryMins
    returnValue.ExpiryDateTime = Me.ExpiryDateTime
    returnValue.ProcName = Me.ProcName
    returnValue.RootName = Me.RootName
    returnValue.RootDisplayName = Me.RootDisplayName
    returnValue.IsMaxRows = Me.IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

      Dim filteredResult As IEnumerable(Of Data.DataRow)

      Try
        ' A Nothing key matches every row, and a set key keeps only rows whose column equals it.
        ' For example, load 5 with order Nothing keeps every row of load 5, whatever its order.
        filteredResult = (From row In Me.MasterData
                          Where
                            (Not returnValue.DispatchLoadID.HasValue OrElse (returnValue.DispatchLoadID.HasValue AndAlso returnValue.DispatchLoadID = row.Field(Of Nullable(Of Integer))(Fields.DISPATCHLOADID))) AndAlso
                                (Not returnValue.DispatchOrderID.HasValue OrElse (returnValue.DispatchOrderID.HasValue AndAlso returnValue.DispatchOrderID = row.Field(Of Nullable(Of Integer))(Fields.DISPATCHORDERID)))
                          Select row).ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for DispatchLoadOrder", ex)
      End Try

      If filteredResult IsNot Nothing AndAlso filteredResult.Count > 0 Then
        returnValue.MasterData = filteredResult.CopyToDataTable
      Else
        ' When no row matches, Clone gives a table with the same columns and no rows, because
        ' CopyToDataTable cannot build a table from an empty sequence.
        returnValue.MasterData = Me.MasterData.Clone
      End If

    Else
      returnValue.MasterData = Me.MasterData.Copy
    End If

    Return returnValue

  End Function

#End Region

    End Class

End Namespace
