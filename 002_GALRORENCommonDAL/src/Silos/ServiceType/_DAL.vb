Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.ServiceType

  ''' <summary>
  ''' Cache item for service types. Its ServiceTypeID is both the stored procedure parameter and the
  ''' local filter applied by ApplyLinq.
  ''' </summary>
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Props and Fields"
    ''' <summary>
    ''' Nothing means no filter: ApplyLinq keeps every row.
    ''' </summary>
    Public Property ServiceTypeID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
        DAL.Helpers.ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
        }
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim _List As New List(Of SqlParameter)
        _List.AddRange(SQLParameters)

        Return _List
      End Get
    End Property
#End Region


#Region "Constructors"
    Sub New()
      MyBase.New

    End Sub
    Sub New(ServiceTypeID As Integer?)
      MyBase.New
      'To allow the Cache system to execute a cache item, a new instance must be returned with the init params of the parent item populated.

      _ServiceTypeID = ServiceTypeID
    End Sub

    Public Overloads Function ApplyLinq(ServiceTypeID As Integer?) As CacheItem
      Dim result As CacheItem

      ' The new item takes the filter value passed in, not the parent's, so its parameters
      ' describe the filtered subset it holds.
      result = New CacheItem(_ServiceTypeID)
      'Copy the parameters of the parent item that instantiated this version, so that the correct params are output during Linq method calls
      result.ServiceTypeID = ServiceTypeID

      result.CacheItemID = Me.CacheItemID
      result.CacheExpiryMins = Me.CacheExpiryMins
      result.ExpiryDateTime = Me.ExpiryDateTime
      result.ProcName = Me.ProcName
      result.RootName = Me.RootName
      result.RootDisplayName = Me.RootDisplayName
      result.IsMaxRows = Me.IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim _results As IEnumerable(Of DataRow)

        'All data filtering is carried out in the linq process, although any number of other 'Where' parms may be added, although some coding may be necessary

        Try
          ' Inside this query ServiceTypeID is the method argument, not the property. Rows whose
          ' column is null never match a non-null filter, because the nullable comparison yields
          ' Nothing. ToList runs the query here, not at Count and CopyToDataTable below, so errors
          ' raised while reading rows surface inside this Try.
          _results = (From row In MasterData
                     Where (ServiceTypeID Is Nothing OrElse (Not ServiceTypeID Is Nothing AndAlso row.Field(Of Integer?)(Fields.SERVICETYPEID) = ServiceTypeID))
                     Select row).ToList()

        Catch ex As Exception
          Throw New Exception($"Linq filtering exception for ServiceType", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence. When no rows match, Clone is used instead,
        ' which gives the same columns with no rows.
        If Not _results Is Nothing AndAlso _results.Count > 0 Then
          result.MasterData = _results.CopyToDataTable
        Else
          result.MasterData = MasterData.Clone
        End If
      Else
        'If no linq parms supplied, just copy everything...!
        result.MasterData = MasterData.Copy
      End If

      Return result
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Column names as returned by the procedure. row.Field throws ArgumentException if a name does
  ''' not match a column.
  ''' </summary>
  Public Module Fields
    Public SERVICETYPEID As String = "SERVICETYPEID"
    Public SERVICETYPENAME As String = "SERVICETYPENAME"
    Public ISSTORAGE As String = "ISSTORAGE"
    Public ISQUARANTINE As String = "ISQUARANTINE"

  End Module


End Namespace
