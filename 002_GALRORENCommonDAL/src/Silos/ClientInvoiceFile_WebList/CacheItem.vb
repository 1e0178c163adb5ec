Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceFile_WebList
''' <summary>
''' Cache entry keyed by ClientInvoiceID; ApplyLinq turns it into a per-user copy before it leaves
''' the API.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientInvoiceID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim listOfParameters As New List(Of SqlParameter)
            listOfParameters.AddRange(SQLParameters)
            Return listOfParameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientInvoiceID As Integer?)
        Me.ClientInvoiceID = ClientInvoiceID
    End Sub

    ''' <summary>
    ''' Returns a new item sharing this entry's ID, expiry and names but never this entry's table.
    ''' With WebUID Nothing, every row is returned.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

#Region "Linq"
        '******************************************************************************************
        'Linq will fail on null column values. You have to check that the column allows null values
        'The 3rd parameter determines whether the same null value row should be returned or excluded
        'When processing a parent with children, the parent will only be processed when the Field is
        'is False.When excluding nulls this means only one call is required to be made to return both
        'parents and children
        'When revising strongly typed linq ensure that .Value is added to Null-NotNull fields
        '******************************************************************************************

        Dim linqCacheItem As CacheItem

        ' MaxRows, QueryTimeout and Parameters are not copied and keep their defaults on the
        ' returned item.
        linqCacheItem = New CacheItem(ClientInvoiceID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        '********************************************************************************************************************
        'Pass BY VALUE parent data for all new ProcNames. It is used to determine security into lower levels not in RowSecurity
        '********************************************************************************************************************
        Dim allowedClients As New List(Of Integer?)
        
        '********************************************************************************
        'When WebUID is nothing, no value will be returned and no checking is required 
        'When WebUID is a customer then a value will be returned and must be in allowed 
        'When WebUID is a user, a value will be returned and must be in allowed 
        'When WebUID is a DBAdmin then no value will be returned and no checking is required 
        '********************************************************************************
        If WebUID IsNot Nothing Then
            ' Stays empty when WebUID is Nothing; the filter below is then skipped.
            allowedClients = APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)

        End If
        '*******************************************************************************************************************
        'Because Linq WhereIn is more complex, we use Linq function DistinctValues to create the list by return type
        'It is faster to create the list WebUID level in RowSecurity than select from master data
        'It is also easier to manually deal with single values as in clientID we we KISS where the result is a small table
        '*******************************************************************************************************************
        If WebUID IsNot Nothing Then
            Dim selectedRows As IEnumerable(Of DataRow)
            ' ToList runs the predicate here, inside the Try, not when the rows are counted below.
            Try
                ' Rows with no CLIENTID are always kept. With allowed clients 5 and 9, rows for 5,
                ' 7 and an empty CLIENTID leave 5 and the empty one.
                selectedRows = MasterData.AsEnumerable.Where(Function(row) (If(WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, allowedClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))).Select(Function(row) row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ClientInvoiceFile_WebList", ex)
            End Try

            
            ' CopyToDataTable throws on an empty sequence, so no match yields an empty clone that
            ' keeps the columns.
            If selectedRows IsNot Nothing AndAlso selectedRows.Count > 0 Then
                linqCacheItem.MasterData = selectedRows.CopyToDataTable
            Else
                linqCacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Without WebUID, every cached row is copied unfiltered.
            linqCacheItem.MasterData = MasterData.Copy
        End If
        


        Return linqCacheItem

#End Region

    End Function

End Class

End Namespace
