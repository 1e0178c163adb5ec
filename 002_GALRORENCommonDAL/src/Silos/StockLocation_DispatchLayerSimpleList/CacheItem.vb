' Holds the two request values for the simple list, builds the matching stored procedure
' parameters, and turns a cached table into a filtered copy for the caller. ApplyLinq copies the
' cache metadata onto a new item and keeps only active rows when asked.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.StockLocation_DispatchLayerSimpleList
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Declarations"
    Public Property DispatchPalletStockLocationID As Integer?
    Public Property IsActive As Boolean
#End Region

#Region "New"
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(DispatchPalletStockLocationID As Integer?, IsActive As Boolean)
      MyBase.New()
      Me.DispatchPalletStockLocationID = DispatchPalletStockLocationID
      Me.IsActive = IsActive
    End Sub
#End Region

#Region "SQL Parameters"
    ''' <summary>
    ''' Builds new parameter objects on each read, with IsActive sent as a bit.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("DispatchPalletStockLocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DispatchPalletStockLocationID),
          ParameterHelper.CreateParameter("IsActive", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsActive)
        }
      End Get
    End Property
#End Region

#Region "Linq Paremeters"
    ''' <summary>
    ''' A separate list holding the same two parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim l As New List(Of SqlParameter)
        l.AddRange(SQLParameters)
        Return l
      End Get
    End Property
#End Region

#Region "ApplyLinq"
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem

      ' Clone the item
      Dim applyItem As New CacheItem(DispatchPalletStockLocationID, Me.IsActive) With {.IsActive = IsActive}
      applyItem.CacheItemID = CacheItemID
      applyItem.CacheExpiryMins = CacheExpiryMins
      applyItem.ExpiryDateTime = ExpiryDateTime
      applyItem.ProcName = ProcName
      applyItem.RootName = RootName
      applyItem.RootDisplayName = RootDisplayName
      applyItem.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        ' Apply Linq
        Dim filteredData As IEnumerable(Of DataRow)

        ' When IsActive is False every row passes; when it is True only rows whose ISACTIVE column
        ' is true are kept. A missing or null ISACTIVE value makes Field(Of Boolean) throw, and
        ' that error is wrapped with the silo name.
        Try
          ' ToList runs the query here, so row access happens inside this Try, not at Count
          ' and CopyToDataTable below.
          filteredData = _
            (From row In MasterData.AsEnumerable
             Where ' WARNING! Any changes made here must be reflected in the DataHelper.ImplementsLinqFilter function
                (Not applyItem.IsActive OrElse (applyItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
             Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for StockLocation_DispatchLayerSimpleList", ex)
        End Try

        If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
          applyItem.MasterData = filteredData.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone to give the
          ' schema with no rows.
          applyItem.MasterData = MasterData.Clone
        End If

      Else

        ' Copy duplicates both schema and rows, so the caller's table is separate from the cached
        ' one.
        applyItem.MasterData = MasterData.Copy
      End If

      Return applyItem

    End Function
#End Region

  End Class
End Namespace
