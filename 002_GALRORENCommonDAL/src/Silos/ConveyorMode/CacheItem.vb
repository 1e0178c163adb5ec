' Holds one cached ConveyorMode result with its mode-id and output-flag filters, and builds the
' two procedure parameters from them. API.Get caches items with full results and answers each
' request with the new item ApplyLinq builds, so the cached table is never returned directly.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient


Namespace Silos.ConveyorMode

Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Silo Specific"


#End Region


#Region " Parameterised properties"

''' <summary>
''' Nothing means no mode filter, both in the procedure parameter and in ApplyLinq.
''' </summary>
Public Property ConveyorModeID As Integer?
Public Property IsConveyorOutput As Boolean

#End Region


#Region " Sql Parameters "

  Sub New(ByVal ConveyorModeID As Integer?, ByVal IsConveyorOutput As Boolean)
    Me.ConveyorModeID = ConveyorModeID
    Me.IsConveyorOutput = IsConveyorOutput
  End Sub

  Sub New()

  End Sub

  ''' <summary>
  ''' Each read builds new parameter objects: the mode id as Int and the output flag as Bit.
  ''' </summary>
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter) From
       {
         ParameterHelper.CreateParameter("ConveyorModeID", SqlDbType.Int, ParameterDirection.Input, ConveyorModeID),
         ParameterHelper.CreateParameter("IsConveyorOutput", SqlDbType.Bit, ParameterDirection.Input, IsConveyorOutput)
       }

      Return params
    End Get
  End Property


  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      params.AddRange(SQLParameters)

      Return params
    End Get
  End Property


  ''' <summary>
  ''' The arguments overwrite the filter values the constructor was given, so only the requested
  ''' values take effect. LinqParameters always has two entries, so the filtering branch runs.
  ''' </summary>
  Public Function ApplyLinq(ByVal ConveyorModeID As Integer?, ByVal IsConveyorOutput As Boolean) As CacheItem
    Dim CacheItemFilter As New CacheItem(Me.ConveyorModeID, Me.IsConveyorOutput)
    Dim FilteredData As IEnumerable(Of Data.DataRow)

    CacheItemFilter.ConveyorModeID = ConveyorModeID
    CacheItemFilter.IsConveyorOutput = IsConveyorOutput

    CacheItemFilter.CacheItemID = Me.CacheItemID
    CacheItemFilter.CacheExpiryMins = Me.CacheExpiryMins
    CacheItemFilter.ExpiryDateTime = Me.ExpiryDateTime
    CacheItemFilter.ProcName = Me.ProcName
    CacheItemFilter.RootName = Me.RootName
    CacheItemFilter.RootDisplayName = Me.RootDisplayName
    CacheItemFilter.IsMaxRows = Me.IsMaxRows

    If Not (LinqParameters Is Nothing OrElse LinqParameters.Count = 0) Then

      Try
        ' A row is kept when no mode id is requested or its CONVEYORMODEID equals the requested
        ' one, and when the output flag is False or the row's ISCONVEYOROUTPUT is True. Example:
        ' (5, True) keeps only mode 5 rows marked as output.
        FilteredData = Me.MasterData.AsEnumerable.Where(Function(row) ((CacheItemFilter.ConveyorModeID Is Nothing OrElse (Not CacheItemFilter.ConveyorModeID Is Nothing AndAlso row.Field(Of Integer?)(Fields.CONVEYORMODEID) = CacheItemFilter.ConveyorModeID))) AndAlso (Not CacheItemFilter.IsConveyorOutput OrElse (CacheItemFilter.IsConveyorOutput AndAlso row.Field(Of Boolean)(Fields.ISCONVEYOROUTPUT)))).Select(Function(row) row).ToList()
      Catch ex As Exception
        Throw New Exception($"Linq filtering exception for ConveyorMode", ex)
      End Try

      If Not FilteredData Is Nothing AndAlso FilteredData.Count > 0 Then
        CacheItemFilter.MasterData = FilteredData.CopyToDataTable
      Else
        ' CopyToDataTable throws on an empty sequence, so an empty result becomes a schema-only
        ' Clone of the table.
        CacheItemFilter.MasterData = Me.MasterData.Clone
      End If

    Else
      CacheItemFilter.MasterData = Me.MasterData.Copy
    End If

    Return CacheItemFilter
  End Function

#End Region

End Class
End Namespace
