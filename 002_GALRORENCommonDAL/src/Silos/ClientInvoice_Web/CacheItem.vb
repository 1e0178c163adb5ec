' Cache entry for the ClientInvoice_Web silo, extending Framework.CacheItem with a single
' ClientInvoiceID criterion. API.Get builds one, passes SQLParameters to the stored procedure and
' compares ClientInvoiceID to find cached matches. ApplyLinq then builds the result handed to
' callers: a new item with the same metadata and a copy of MasterData. When a WebUID is given,
' that copy is cut down to the web user's permitted clients.
Imports Microsoft.Data
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoice_Web

Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property ClientInvoiceID As Integer?

    ''' <summary>
    ''' Builds a new one-item list on every access, holding the ClientInvoiceID value as an Int
    ''' input parameter.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
            }
        End Get
    End Property

    ''' <summary>
    ''' A separate list on each call that holds the SQLParameters entries, so adding to it leaves
    ''' SQLParameters unchanged.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim listOfParams As New List(Of SqlClient.SqlParameter)
            listOfParams.AddRange(SQLParameters)
            Return listOfParams
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientInvoiceID As Integer?)
        Me.ClientInvoiceID = ClientInvoiceID
    End Sub


#Region "LINQ"
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        ' Copies only the listed metadata fields; MasterData is set below according to WebUID.
        Dim filteredCacheItem As New CacheItem(Me.ClientInvoiceID)
        With filteredCacheItem
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows
        End With
        Dim clientIDListForWebUser As New List(Of Integer?)
        If WebUID.HasValue Then
            ' The client IDs the web user may see, taken as the distinct CLIENTID values from row
            ' security.
            clientIDListForWebUser = APSV.DataLayer.RowSecurity.Get(DBUserID:=WebUID).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)

        End If
        'do any filtering here using LINQ

        If WebUID.HasValue Then
            Dim filteredData As IEnumerable(Of DataRow)
            Try
                ' Keeps rows with no CLIENTID or with a permitted one. For example, with permitted
                ' clients {5, 7} and rows whose CLIENTID is 5, 9 and null, the rows for 5 and null
                ' are kept.
                filteredData = Me.MasterData.AsEnumerable.Where(Function(row) WebUID.HasValue = False OrElse row.Field(Of Integer?)(Fields.CLIENTID).HasValue = False OrElse clientIDListForWebUser.Contains(row.Field(Of Integer?)(Fields.CLIENTID))).[Select](Function([row]) row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ClientInvoice_Web", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no rows are left an empty clone
            ' with the same columns is returned instead.
            If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                filteredCacheItem.MasterData = filteredData.CopyToDataTable()
            Else
                filteredCacheItem.MasterData = Me.MasterData.Clone()
            End If
        Else
            ' Without a web user every row is returned, still as a copy of the cached table.
            filteredCacheItem.MasterData = Me.MasterData.Copy()
        End If

        Return filteredCacheItem
    End Function

#End Region
End Class

End Namespace
