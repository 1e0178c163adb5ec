' Caches client invoice query rows for one nullable ClientInvoiceQueryID and builds the
' stored-procedure parameter for it. ApplyLinq looks up the user's permitted client IDs through
' row security. It then returns a new item that carries the same cache metadata but holds only the
' permitted rows, so a caller never receives the cached table itself. Fields supplies the column
' names read from those rows.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity
Imports GALROREN.Common.DAL.Silos.RowSecurity
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceQuery
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property ClientInvoiceQueryID As Integer?
    ''' <summary>
    ''' Every read builds a new list and a new parameter from the current ClientInvoiceQueryID, so
    ''' no SqlParameter instance is shared between commands; ADO.NET refuses to add one parameter to
    ''' a second collection.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          CreateParameter("ClientInvoiceQueryID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceQueryID)
        }
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim _LinqParameters = New List(Of SqlParameter)
        _LinqParameters.AddRange(SQLParameters)
        Return _LinqParameters
      End Get
    End Property
    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ClientInvoiceQueryID? As Integer)
      MyBase.New()
      Me.ClientInvoiceQueryID = ClientInvoiceQueryID
    End Sub
    Public Function ApplyLinq(WebUID? As Integer) As CacheItem
      Dim _allowedClientIDs = New List(Of Integer?)
      If WebUID.HasValue Then
        _allowedClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If
      Dim filteredRows As IEnumerable(Of DataRow)
      Dim filteredItem As New CacheItem(ClientInvoiceQueryID:=ClientInvoiceQueryID)
      filteredItem.CacheItemID = CacheItemID
      filteredItem.CacheExpiryMins = CacheExpiryMins
      filteredItem.ExpiryDateTime = ExpiryDateTime
      filteredItem.ProcName = ProcName
      filteredItem.RootName = RootName
      filteredItem.RootDisplayName = RootDisplayName
      filteredItem.IsMaxRows = IsMaxRows
      If WebUID.HasValue Then
        Try
          ' A row is kept when its CLIENTID is null or is one of the allowed IDs. For example,
          ' with allowed IDs {3, 7}, rows whose CLIENTID is 3, 5 and null leave only the 3 and
          ' null rows.
          filteredRows =
            (From row In MasterData.AsEnumerable
             Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, _allowedClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
             Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ClientInvoiceQuery", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when no row passes the filter, Clone
        ' supplies an empty table with the same columns.
        If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
          filteredItem.MasterData = filteredRows.CopyToDataTable
        Else
          filteredItem.MasterData = MasterData.Clone
        End If
      Else
        filteredItem.MasterData = MasterData.Copy
      End If
      Return filteredItem
    End Function
  End Class
  ''' <summary>
  ''' Column names used to read values from MasterData rows; CLIENTID drives the row-security
  ''' filter.
  ''' </summary>
  Public Module Fields
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public CLIENTINVOICEQUERYID As String = "CLIENTINVOICEQUERYID"
    Public QUERYCLOSEDBYUID As String = "QUERYCLOSEDBYUID"
    Public QUERYCLOSEDNOTES As String = "QUERYCLOSEDNOTES"
    Public QUERYNOTES As String = "QUERYNOTES"
    Public ISCLOSED As String = "ISCLOSED"
    Public QUERYBYTEXT As String = "QUERYBYTEXT"
    Public CLIENTID As String = "CLIENTID"
    Public QUERYCLOSEDBYUSERDISPLAYNAME As String = "QUERYCLOSEDBYUSERDISPLAYNAME"
    Public HASDEBITORCREDITLINE As String = "HASDEBITORCREDITLINE"
    Public STATEMENTVERSIONNO As String = "STATEMENTVERSIONNO"
    Public SUBITLETEXT As String = "SUBITLETEXT"
  End Module
End Namespace
