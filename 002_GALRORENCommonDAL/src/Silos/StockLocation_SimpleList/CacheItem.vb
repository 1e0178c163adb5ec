' Holds one stock location simple-list result together with the three filters that produced it or
' will narrow it. SQLParameters turns the filters into stored-procedure inputs for API.Get.
' ApplyLinq copies a cached item into a new one whose rows are filtered to another request's
' values.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.StockLocation_SimpleList
Public Class CacheItem
  Inherits Framework.CacheItem

#Region " Properties "

    Public Property StockLocationID As Integer?
    Public Property IsActive As Boolean
    Public Property StockLocationName As String

#End Region

#Region " "

    ''' <summary>
    ''' Builds new parameter objects on each read. The list stored in Parameters and the one added
    ''' to the command are therefore separate instances reflecting the current property values.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID),
                ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName)
            }
        End Get
    End Property
#End Region

#Region " "

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim TmpList As New List(Of SqlParameter)
            TmpList.AddRange(SQLParameters)
            Return TmpList
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal StockLocationID As Integer?, ByVal IsActive As Boolean, ByVal StockLocationName As String)
        MyBase.New

        Me.StockLocationID = StockLocationID
        Me.IsActive = IsActive
        Me.StockLocationName = StockLocationName

    End Sub

  ''' <summary>
  ''' The new item keeps the cached item's ID, expiry, names and max-rows flag, but takes the
  ''' requested filters, which drive the row filter below.
  ''' </summary>
  Public Function ApplyLinq(ByVal StockLocationID As Integer?, ByVal IsActive As Boolean, ByVal StockLocationName As String) As CacheItem

    Dim _CacheItem As New CacheItem(Me.StockLocationID, Me.IsActive, Me.StockLocationName)
    _CacheItem.StockLocationID = StockLocationID
    _CacheItem.IsActive = IsActive
    _CacheItem.StockLocationName = StockLocationName
    _CacheItem.CacheItemID = Me.CacheItemID
    _CacheItem.CacheExpiryMins = Me.CacheExpiryMins
    _CacheItem.ExpiryDateTime = Me.ExpiryDateTime
    _CacheItem.ProcName = Me.ProcName
    _CacheItem.RootName = Me.RootName
    _CacheItem.RootDisplayName = Me.RootDisplayName
    _CacheItem.IsMaxRows = Me.IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

      Dim TmpEnum As IEnumerable(Of DataRow)

      Try
        ' An unset ID or name, or IsActive False, lets every row through on that field, while
        ' IsActive True keeps only active rows. Names compare case-insensitively, with a null
        ' column read as an empty string; for example, "dock" matches "DOCK".
        TmpEnum = (From row As DataRow In Me.MasterData
                  Where (_CacheItem.StockLocationID Is Nothing OrElse (_CacheItem.StockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONID) = _CacheItem.StockLocationID)) AndAlso
                        (_CacheItem.IsActive = False OrElse (_CacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                        (_CacheItem.StockLocationName Is Nothing OrElse (_CacheItem.StockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), "").ToUpper = _CacheItem.StockLocationName.ToUpper))
                  Select row).ToList()
      Catch ex As Exception
        ' Any failure while reading rows surfaces as one exception naming this list, with the
        ' cause kept as the inner exception.
        Throw New Exception("Linq filtering exception for StockLocation_SimpleList", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so when nothing matches the code falls back
      ' to Clone, which gives the same columns with no rows.
      If (TmpEnum IsNot Nothing AndAlso TmpEnum.Count > 0) Then
        _CacheItem.MasterData = TmpEnum.CopyToDataTable
      Else
        _CacheItem.MasterData = Me.MasterData.Clone
      End If

    Else
      _CacheItem.MasterData = Me.MasterData.Copy
    End If

    Return _CacheItem

  End Function

End Class
End Namespace
