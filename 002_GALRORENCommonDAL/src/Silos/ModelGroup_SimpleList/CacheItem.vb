' Carries one ModelGroup list result with the seven filter values it was requested with.
' SQLParameters turns those values into stored procedure input parameters, and LinqParameters is a
' fresh copy of that list. ApplyLinq builds a new item that shares this item's cache metadata and
' takes the caller's IsActive. It gives that item its own table of rows from MasterData, narrowed
' only by the IsActive flag.
Namespace Silos.ModelGroup_SimpleList

Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property AssetModelID As Integer?
  Public Property AssetTypeID As Integer?
  Public Property ConsignmentClientID As Integer?
  Public Property IsActive As Boolean
  Public Property OwnerClientID As Integer?
  Public Property ServiceContractID As Integer?
  Public Property WorkflowTypeID As Integer?

#Region "SQL parameters"
  ''' <summary>
  ''' Builds a new list on each read, with one input parameter per property in a fixed order. The
  ''' nullable IDs are passed as they stand.
  ''' </summary>
  Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      params.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
      params.Add(Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
      params.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
      params.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      params.Add(Helpers.ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))
      params.Add(Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
      params.Add(Helpers.ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID))
      Return params
    End Get
  End Property
#End Region


#Region "Linq functions"
  ''' <summary>
  ''' Holds the same seven parameters as SQLParameters, so ApplyLinq's count test sees a non-empty
  ''' list here.
  ''' </summary>
  Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  ''' <summary>
  ''' Leaves every ID as Nothing and IsActive False.
  ''' </summary>
  Public Sub New()
    'only here to avoid execs calling the method with the parameters
  End Sub

  Public Sub New(AssetModelID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, IsActive As Boolean, OwnerClientID As Integer?, ServiceContractID As Integer?, WorkflowTypeID As Integer?)
    Me.AssetModelID = AssetModelID
    Me.AssetTypeID = AssetTypeID
    Me.ConsignmentClientID = ConsignmentClientID
    Me.IsActive = IsActive
    Me.OwnerClientID = OwnerClientID
    Me.ServiceContractID = ServiceContractID
    Me.WorkflowTypeID = WorkflowTypeID
  End Sub

  Public Function ApplyLinq(IsActive As Boolean) As CacheItem

    ' The constructor receives the cached IsActive, but the initializer then overwrites it with
    ' the argument, so the filter below uses the caller's value.
    Dim newCacheItem = New CacheItem(AssetModelID, AssetTypeID, ConsignmentClientID, Me.IsActive, OwnerClientID, ServiceContractID, WorkflowTypeID) With {
      .IsActive = IsActive,
      .CacheItemID = CacheItemID,
      .CacheExpiryMins = CacheExpiryMins,
      .ExpiryDateTime = ExpiryDateTime,
      .ProcName = ProcName,
      .RootName = RootName,
      .RootDisplayName = RootDisplayName,
      .IsMaxRows = IsMaxRows
    }

    'handle if we have any Linq parameters
    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim ret As IEnumerable(Of DataRow)
      Try
        ' With IsActive False every row is kept. With True, only rows whose ISACTIVE column is
        ' true survive, so a cached table of 10 rows with 4 active yields 4.
        ret = (From row In MasterData
               Where (Not newCacheItem.IsActive OrElse (newCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
               Select row).ToList()
      Catch ex As Exception
        ' A missing or null ISACTIVE column makes Field(Of Boolean) throw, and that error surfaces
        ' here wrapped with the silo name.
        Throw New Exception("Linq filtering exception for ModelGroup_SimpleList", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, hence the count check.
      If ret IsNot Nothing AndAlso ret.Count > 0 Then
        newCacheItem.MasterData = ret.CopyToDataTable()
      Else
        newCacheItem.MasterData = MasterData.Clone() 'create an empty table
      End If
    Else
      newCacheItem.MasterData = MasterData.Copy()

    End If

    Return newCacheItem
  End Function

#End Region

End Class

End Namespace
