' Holds cached client invoice query list rows for one nullable ClientInvoiceID, the key that the
' list API matches cache entries on. SQLParameters turns that ID into the single procedure
' argument. ApplyLinq produces a per-user view: it takes the distinct CLIENTID values row security
' grants the WebUID and keeps only rows within them. It copies the cache metadata onto a new item,
' so filtering never changes the cached entry.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity
Imports GALROREN.Common.DAL.Silos.RowSecurity
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceQuery_List
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property ClientInvoiceID As Integer?
    ''' <summary>
    ''' Every access builds a new parameter from the current ClientInvoiceID, so the API can take
    ''' one list for item.Parameters and another for the command without the two sharing
    ''' SqlParameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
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
    Public Sub New(ClientInvoiceID? As Integer)
      MyBase.New()
      Me.ClientInvoiceID = ClientInvoiceID
    End Sub
    Public Function ApplyLinq(WebUID? As Integer) As CacheItem
      Dim _allowedClientIDs = New List(Of Integer?)
      If WebUID.HasValue Then
        ' This list is filled only when a user is given, which is also the only case in which the
        ' filter below consults it.
        _allowedClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
      End If
      Dim filteredRows As IEnumerable(Of DataRow)
      ' The new item keeps the cache ID, expiry, procedure and root names and the max-rows flag,
      ' so callers can still see whether the list was capped.
      Dim filteredItem As New CacheItem(ClientInvoiceID:=ClientInvoiceID)
      filteredItem.CacheItemID = CacheItemID
      filteredItem.CacheExpiryMins = CacheExpiryMins
      filteredItem.ExpiryDateTime = ExpiryDateTime
      filteredItem.ProcName = ProcName
      filteredItem.RootName = RootName
      filteredItem.RootDisplayName = RootDisplayName
      filteredItem.IsMaxRows = IsMaxRows
      If WebUID.HasValue Then
        Try
          ' Rows without a CLIENTID are kept, and the other rows must match a permitted ID. For
          ' example, with permitted {12}, rows whose CLIENTID is 12, 40 and null leave the 12 and
          ' null rows.
          filteredRows =
            (From row In MasterData.AsEnumerable
             Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, _allowedClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
             Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ClientInvoiceQuery_List", ex)
        End Try
        ' An empty result is given an empty Clone of the schema, because CopyToDataTable cannot
        ' build a table from zero rows.
        If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
          filteredItem.MasterData = filteredRows.CopyToDataTable
        Else
          filteredItem.MasterData = MasterData.Clone
        End If
      Else
        ' With no user there is no filtering, but Copy still hands out a separate table.
        filteredItem.MasterData = MasterData.Copy
      End If
      Return filteredItem
    End Function
  End Class
  ''' <summary>
  ''' Column names used to read values from list rows; CLIENTID is what the row-security filter
  ''' reads.
  ''' </summary>
  Public Module Fields
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public CLIENTINVOICEQUERYID As String = "CLIENTINVOICEQUERYID"
    Public QUERYCLOSEDDATETIME As String = "QUERYCLOSEDDATETIME"
    Public QUERYCLOSEDSHORTNOTES As String = "QUERYCLOSEDSHORTNOTES"
    Public QUERYSHORTNOTES As String = "QUERYSHORTNOTES"
    Public CLIENTINVOICEQUERYSTATUSNAME As String = "CLIENTINVOICEQUERYSTATUSNAME"
    Public QUERYBYTEXT As String = "QUERYBYTEXT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public STATEMENTVERSIONNO As String = "STATEMENTVERSIONNO"
    Public CLIENTID As String = "CLIENTID"
    Public QUERYCLOSEDBYUSERDISPLAYNAME As String = "QUERYCLOSEDBYUSERDISPLAYNAME"
    Public CLIENTINVOICEQUERYFILECOUNT As String = "CLIENTINVOICEQUERYFILECOUNT"
    Public QUERYNO As String = "QUERYNO"
  End Module
End Namespace
