Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceSummaryLine_PendingList

    ''' <summary>
    ''' Cache entry for one filter set of the pending invoice summary lines. All but ClientID are also narrowed in memory by ApplyLinq.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        Public Property AssetTypeID As Integer?
        ''' <summary>
        ''' ClientID is only a server-side filter. ApplyLinq keeps the source's value, so an item
        ''' can be narrowed only within the client it was loaded for.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property HazardousBatteryConsignmentClientID As Integer?
        Public Property InvoiceLineTypeID As Integer?
        Public Property ClientInvoiceGroupID As Integer?
        Public Property SalesOrderID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds new SqlParameter objects on each read, one for each filter, in constructor order.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID),
                    ParameterHelper.CreateParameter("HazardousBatteryConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.HazardousBatteryConsignmentClientID),
                    ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, Me.InvoiceLineTypeID),
                    ParameterHelper.CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceGroupID),
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderID)
                }
            End Get
        End Property

        ''' <summary>
        ''' ApplyLinq checks that this copy of SQLParameters is not empty before it filters in
        ''' memory.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' The parameterless form leaves every filter Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Takes the filters in SQLParameters order; ApplyLinq clones an item through this
        ''' constructor.
        ''' </summary>
        Public Sub New(AssetTypeID As Integer?, ClientID As Integer?, HazardousBatteryConsignmentClientID As Integer?, InvoiceLineTypeID As Integer?, ClientInvoiceGroupID As Integer?, SalesOrderID As Integer?)
            Me.AssetTypeID = AssetTypeID
            Me.ClientID = ClientID
            Me.HazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
            Me.InvoiceLineTypeID = InvoiceLineTypeID
            Me.ClientInvoiceGroupID = ClientInvoiceGroupID
            Me.SalesOrderID = SalesOrderID
        End Sub

        ''' <summary>
        ''' Returns a new item narrowed by five filters without changing this item's MasterData;
        ''' ClientID and the cache metadata come from the source. Example: InvoiceLineTypeID 2 with
        ''' the rest Nothing keeps only rows whose INVOICELINETYPEID is 2.
        ''' </summary>
        Public Function ApplyLinq(AssetTypeID As Integer?, HazardousBatteryConsignmentClientID As Integer?, InvoiceLineTypeID As Integer?, ClientInvoiceGroupID As Integer?, SalesOrderID As Integer?) As CacheItem
            Dim CacheItemInstance As New CacheItem(Me.AssetTypeID, Me.ClientID, Me.HazardousBatteryConsignmentClientID, Me.InvoiceLineTypeID, Me.ClientInvoiceGroupID, Me.SalesOrderID)

            ' The arguments overwrite the source's values, so the derived item's filters describe
            ' its narrowed rows.
            CacheItemInstance.AssetTypeID = AssetTypeID
            CacheItemInstance.HazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
            CacheItemInstance.InvoiceLineTypeID = InvoiceLineTypeID
            CacheItemInstance.ClientInvoiceGroupID = ClientInvoiceGroupID
            CacheItemInstance.SalesOrderID = SalesOrderID

            ' The derived item has the same ID, expiry, procedure and max-rows flag as its source.
            CacheItemInstance.CacheItemID = Me.CacheItemID
            CacheItemInstance.CacheExpiryMins = Me.CacheExpiryMins
            CacheItemInstance.ExpiryDateTime = Me.ExpiryDateTime
            CacheItemInstance.ProcName = Me.ProcName
            CacheItemInstance.RootName = Me.RootName
            CacheItemInstance.RootDisplayName = Me.RootDisplayName
            CacheItemInstance.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' Each Nothing filter passes every row. A set filter needs an equal column
                    ' value, and a DBNull column never matches because the comparison yields
                    ' Nothing. A row stays only if all five conditions hold.
                    filteredRows = (From row In Me.MasterData
                                   Where (If(CacheItemInstance.AssetTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETTYPEID) = CacheItemInstance.AssetTypeID)) _
                                   AndAlso (If(CacheItemInstance.HazardousBatteryConsignmentClientID Is Nothing, True, row.Field(Of Integer?)(Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTID) = CacheItemInstance.HazardousBatteryConsignmentClientID)) _
                                   AndAlso (If(CacheItemInstance.InvoiceLineTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.INVOICELINETYPEID) = CacheItemInstance.InvoiceLineTypeID)) _
                                   AndAlso (If(CacheItemInstance.ClientInvoiceGroupID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTINVOICEGROUPID) = CacheItemInstance.ClientInvoiceGroupID)) _
                                   AndAlso (If(CacheItemInstance.SalesOrderID Is Nothing, True, row.Field(Of Integer?)(Fields.SALESORDERID) = CacheItemInstance.SalesOrderID))
                                   Select row).ToList()
                Catch Ex As Exception
                    ' Query failures are rethrown with the silo's name, and the original is kept
                    ' as the inner exception.
                    Throw New Exception("Linq filtering exception for ClientInvoiceSummaryLine_PendingList", Ex)
                End Try

                ' CopyToDataTable cannot build a table from no rows, so an empty result falls back
                ' to Clone, which keeps only the columns.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    CacheItemInstance.MasterData = filteredRows.CopyToDataTable
                Else
                    CacheItemInstance.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so the two items never share a table.
                CacheItemInstance.MasterData = Me.MasterData.Copy
            End If

            Return CacheItemInstance

        End Function

#End Region

    End Class

End Namespace
