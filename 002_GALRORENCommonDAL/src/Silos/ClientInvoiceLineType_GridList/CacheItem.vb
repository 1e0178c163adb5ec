' Holds one cached grid list result: the request's ClientID and IsSelected, the SQL parameters
' built from them, and the fetched table inherited as MasterData. API.Get sends SQLParameters to
' the procedure and stores the item. Callers receive the output of ApplyLinq, which builds a fresh
' item whose table is a filtered copy.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientInvoiceLineType_GridList
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property IsSelected As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Builds a new list and new parameter objects on every read, because an SqlParameter can
        ' belong to only one command's collection.
        Return New List(Of SqlClient.SqlParameter) From {
             Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
             Helpers.ParameterHelper.CreateParameter("IsSelected", SqlDbType.Bit, ParameterDirection.Input, IsSelected)
        }
      End Get
    End Property

    ''' <summary>
    ''' ApplyLinq checks this count to decide whether to filter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal ClientID As Integer?, ByVal IsSelected As Boolean)
      MyBase.New()
      Me.ClientID = ClientID
      Me.IsSelected = IsSelected
    End Sub

    ''' <summary>
    ''' The result keeps this item's ClientID and base properties but takes IsSelected from the
    ''' argument, and the row filter uses that value.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsSelected As Boolean) As CacheItem

      Dim result As New CacheItem(Me.ClientID, Me.IsSelected)
      result.IsSelected = IsSelected
      'copy base properties here
      result.CacheItemID = Me.CacheItemID
      result.CacheExpiryMins = Me.CacheExpiryMins
      result.ExpiryDateTime = Me.ExpiryDateTime
      result.ProcName = Me.ProcName
      result.RootName = Me.RootName
      result.RootDisplayName = Me.RootDisplayName
      result.IsMaxRows = Me.IsMaxRows

      If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
        'original table remains untouched...!
        Dim filter As IEnumerable(Of DataRow)
        Try
          ' With IsSelected False every row is kept; with True only rows whose ISSELECTED column
          ' is True are kept. A null in that column makes Field(Of Boolean) throw, and the
          ' exception is wrapped below.
          filter = Me.MasterData.AsEnumerable.Where(Function(row) (Not result.IsSelected OrElse (result.IsSelected AndAlso row.Field(Of Boolean)(Fields.ISSELECTED)))).Select(Function(row) row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ClientInvoiceLineType_GridList", ex)
        End Try

        If Not filter Is Nothing AndAlso filter.Count > 0 Then
          result.MasterData = filter.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so when nothing matches the result gets a
          ' Clone: the schema with zero rows.
          result.MasterData = Me.MasterData.Clone
        End If

      Else
        ' Copy duplicates both schema and rows, so the caller cannot change the cached table.
        result.MasterData = Me.MasterData.Copy
      End If

      Return result

    End Function

  End Class

End Namespace
