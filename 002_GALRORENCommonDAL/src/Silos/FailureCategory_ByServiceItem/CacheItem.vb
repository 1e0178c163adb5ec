' Keys a ByServiceItem request by failure code, service item and sales order line, and turns those
' keys into stored-procedure parameters. It also derives per-request results from cached data.
' API.Get fills MasterData on a miss and then calls ApplyLinq, which copies the cache metadata
' into a new item. ApplyLinq keeps only rows whose COMPOSITEFAILURECODE, named in Fields, matches
' the requested code.
Namespace Silos.FailureCategory_ByServiceItem
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property CompositeFailureCode As String
    Public Property ServiceItemID As Integer?
    Public Property SalesOrderLineID As Integer?

#Region " SQL Parameters "
    ''' <summary>
    ''' Each read builds a new list of three input parameters in a fixed order.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim params As New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            params.Add(Helpers.ParameterHelper.CreateParameter("CompositeFailureCode", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, CompositeFailureCode))
            params.Add(Helpers.ParameterHelper.CreateParameter("ServiceItemID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ServiceItemID))
            params.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, SalesOrderLineID))
            Return params
        End Get
    End Property

    Public Overloads ReadOnly Property LinqParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim params As New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            params.AddRange(Me.SQLParameters)
            Return params
        End Get
    End Property
#End Region

    Public Sub New()
        ' Specify no parameters
    End Sub

    Public Sub New([CompositeFailureCode] As String, [ServiceItemID] As Integer?, [SalesOrderLineID] As Integer?)
        Me.CompositeFailureCode = [CompositeFailureCode]
        Me.ServiceItemID = [ServiceItemID]
        Me.SalesOrderLineID = [SalesOrderLineID]
    End Sub

    ''' <summary>
    ''' The constructor copies this item's keys, then the argument replaces the code, so a cached
    ''' entry with no code is returned labelled with the requested code. QueryTimeout, MaxRows and
    ''' Parameters are not copied.
    ''' </summary>
    Public Function ApplyLinq([CompositeFailureCode] As String) As CacheItem
        Dim newItem As New CacheItem(Me.CompositeFailureCode, Me.ServiceItemID, Me.SalesOrderLineID)
        newItem.CompositeFailureCode = [CompositeFailureCode]

        ' Copy cache item details
        newItem.CacheItemID = Me.CacheItemID
        newItem.CacheExpiryMins = Me.CacheExpiryMins
        newItem.ExpiryDateTime = Me.ExpiryDateTime
        newItem.ProcName = Me.ProcName
        newItem.RootName = Me.RootName
        newItem.RootDisplayName = Me.RootDisplayName
        newItem.IsMaxRows = Me.IsMaxRows

        ' LinqParameters always holds three entries, so this test is always true and the filtering
        ' branch runs.
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            ' Filter dataset using Linq
            Dim linqRows As System.Collections.Generic.IEnumerable(Of DataRow)
            ' When the requested code is Nothing, the condition is True for every row, so all
            ' cached rows come through.
            Try
                ' The comparison is case-insensitive, so "ab1" matches "AB1". A null column counts
                ' as "". ToList runs the query here, inside the Try, not at Count and CopyToDataTable below.
                linqRows = (From row In Me.MasterData
                            Where (If(newItem.CompositeFailureCode IsNot Nothing, If(row.Field(Of String)(Fields.COMPOSITEFAILURECODE), "").ToUpper = newItem.CompositeFailureCode.ToUpper, True))
                           Select row).ToList()
            Catch ex As Exception
                ' Wraps the error with the silo name and keeps the original as InnerException.
                Throw New Exception("Linq filtering exception for FailureCategory_ByServiceItem", ex)
            End Try

            ' Copy rows into new dataset (if any)
            If linqRows IsNot Nothing AndAlso linqRows.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, so the no-match case clones the
                ' schema instead, giving an empty table with the same columns. Example: code "ZZ9"
                ' with no matching rows returns zero rows rather than an error.
                newItem.MasterData = linqRows.CopyToDataTable
            Else
                newItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' No filtering necessary
            newItem.MasterData = Me.MasterData.Copy
        End If

        Return newItem
    End Function
End Class

Public Module Fields
    Public COMPOSITEFAILURECODE As String = "COMPOSITEFAILURECODE"
    Public SERVICEITEMID As String = "SERVICEITEMID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public ISCRITICAL As String = "ISCRITICAL"
    Public ISPASS As String = "ISPASS"
End Module

End Namespace
