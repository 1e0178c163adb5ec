' Holds one cached ConveyorLane_List result together with its IsError filter, and builds the
' procedure parameters from that filter. ApplyLinq derives a new item holding the rows a request
' asked for, so API.Get never returns the cached table itself.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient


Namespace Silos.ConveyorLane_List

Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Silo Specific"


#End Region


#Region " Parameterised properties"

Public Property IsError As Boolean

#End Region


#Region " Sql Parameters "

  Sub New(ByVal IsError As Boolean)
    Me.IsError = IsError
  End Sub

  Sub New()

  End Sub

  ''' <summary>
  ''' Each read returns a new list holding one IsError bit parameter.
  ''' </summary>
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter) From
       {
         ParameterHelper.CreateParameter("IsError", SqlDbType.Bit, ParameterDirection.Input, IsError)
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
  ''' The filter flag comes from the argument; Me.IsError only seeds the constructor. LinqParameters
  ''' always holds one entry, so the filtering branch is the one that runs.
  ''' </summary>
  Public Function ApplyLinq(ByVal IsError As Boolean) As CacheItem
    Dim CacheItemFilter As New CacheItem(Me.IsError)
    Dim FilteredData As IEnumerable(Of Data.DataRow)

    CacheItemFilter.IsError = IsError

    CacheItemFilter.CacheItemID = Me.CacheItemID
    CacheItemFilter.CacheExpiryMins = Me.CacheExpiryMins
    CacheItemFilter.ExpiryDateTime = Me.ExpiryDateTime
    CacheItemFilter.ProcName = Me.ProcName
    CacheItemFilter.RootName = Me.RootName
    CacheItemFilter.RootDisplayName = Me.RootDisplayName
    CacheItemFilter.IsMaxRows = Me.IsMaxRows

    If Not (LinqParameters Is Nothing OrElse LinqParameters.Count = 0) Then

      Try
        ' False keeps every row, and True keeps the rows whose ISERROR column is True. A DBNull in
        ' that column makes Field throw, and the error is rethrown below.
        FilteredData = Me.MasterData.AsEnumerable.Where(Function(row) (Not CacheItemFilter.IsError OrElse (CacheItemFilter.IsError AndAlso row.Field(Of Boolean)(Fields.ISERROR)))).Select(Function(row) row).ToList()
      Catch ex As Exception
        Throw New Exception($"Linq filtering exception for ConveyorLane_List", ex)
      End Try

      If Not FilteredData Is Nothing AndAlso FilteredData.Count > 0 Then
        CacheItemFilter.MasterData = FilteredData.CopyToDataTable
      Else
        ' Clone gives the schema with no rows, because CopyToDataTable throws on an empty
        ' sequence.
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
