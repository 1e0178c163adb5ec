' Holds the filter values for a client invoice line summary cache entry and turns them into named
' SQL input parameters. ApplyLinq builds a narrowed copy of the entry by filtering the rows
' already held in MasterData in memory, using the column names in the Fields module. The inherited
' cache settings are copied onto the new entry, so the derived item carries the same identity and
' expiry as its source.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DTO
Imports GALROREN.Common.Utils.Extensions
Imports GALROREN.Common.Utils
Imports System.Data


Namespace Silos.ClientInvoiceLine_Summary

''' <summary>
''' Filter values live in the properties; the inherited members (MasterData, CacheItemID, expiry and
''' names) hold the cached result and its settings.
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem

#Region " Props "
		''' <summary>
		''' ApplyLinq never changes or filters on ProcessedFromDate, ProcessedToDate or ClientID, so
		''' a derived item keeps its source's date range and client.
		''' </summary>
		Public Property ProcessedFromDate As Date?
		Public Property ProcessedToDate As Date?
		Public Property AssetModelID As Integer?
		Public Property AssetTypeID As Integer?
		Public Property ClientID As Integer?
		Public Property ClientPriceID As Integer?
		''' <summary>
		''' These two flags are non-nullable; in ApplyLinq False means no restriction and True keeps
		''' only rows whose matching column is True, so setting both keeps only rows with both
		''' columns True.
		''' </summary>
		Public Property HasClientPrice As Boolean
		Public Property HasNoClientPrice As Boolean
		Public Property HazardGroupID As Integer?
		Public Property InvoiceLineTypeID As Integer?
		Public Property SmartMeterGroupID As Integer?
	Public Property ClientInvoiceID As Integer?
	Public Property HazardousBatteryConsignmentClientID As Integer?
#End Region

	''' <summary>
	''' Each read builds a new list of thirteen new SqlParameter objects, so a returned list can be
	''' added to a command without sharing parameter instances with another collection.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
				Return New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter("ProcessedFromDate", SqlDbType.Date, ParameterDirection.Input, ProcessedFromDate),
					ParameterHelper.CreateParameter("ProcessedToDate", SqlDbType.Date, ParameterDirection.Input, ProcessedToDate),
					ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
					ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
					ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
					ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID),
					ParameterHelper.CreateParameter("HasClientPrice", SqlDbType.Bit, ParameterDirection.Input, HasClientPrice),
					ParameterHelper.CreateParameter("HasNoClientPrice", SqlDbType.Bit, ParameterDirection.Input, HasNoClientPrice),
					ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, HazardGroupID),
					ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID),
					ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, SmartMeterGroupID),
					ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID),
				ParameterHelper.CreateParameter("HazardousBatteryConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, HazardousBatteryConsignmentClientID)
				}
		End Get
	End Property

	''' <summary>
	''' Returns a separate list filled from a fresh SQLParameters call, so callers may change it
	''' without affecting later reads.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
				Dim ListSQLParams = New List(Of SqlParameter)
				ListSQLParams.AddRange(SQLParameters)
				Return ListSQLParams
		End Get
	End Property


	''' <summary>
	''' Lets callers set properties one by one through the object initialiser.
	''' </summary>
	Public Sub New()

	End Sub

	''' <summary>
	''' Copies all thirteen filter values; ApplyLinq uses this overload to clone the current filter
	''' before replacing parts of it.
	''' </summary>
	Public Sub New(ProcessedFromDate As Date?, ProcessedToDate As Date?, AssetModelID As Integer?, AssetTypeID As Integer?, ClientID As Integer?, ClientPriceID As Integer?, HasClientPrice As Boolean, HasNoClientPrice As Boolean, HazardGroupID As Integer?, InvoiceLineTypeID As Integer?, SmartMeterGroupID As Integer?, ClientInvoiceID As Integer?, HazardousBatteryConsignmentClientID As Integer?)
			Me.ProcessedFromDate = ProcessedFromDate
			Me.ProcessedToDate = ProcessedToDate
			Me.AssetModelID = AssetModelID
			Me.AssetTypeID = AssetTypeID
			Me.ClientID = ClientID
			Me.ClientPriceID = ClientPriceID
			Me.HasClientPrice = HasClientPrice
			Me.HasNoClientPrice = HasNoClientPrice
			Me.HazardGroupID = HazardGroupID
			Me.InvoiceLineTypeID = InvoiceLineTypeID
			Me.SmartMeterGroupID = SmartMeterGroupID
		Me.ClientInvoiceID = ClientInvoiceID
		Me.HazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
	End Sub

    ''' <summary>
    ''' The ten arguments replace the matching filters rather than adding to them, so passing
    ''' Nothing clears a filter the source had; rows are still taken from this item's MasterData,
    ''' which this method does not change. Example: AssetTypeID 5, all other IDs Nothing and both
    ''' flags False keeps only rows whose ASSETTYPEID equals 5.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Integer?, AssetTypeID As Integer?, ClientPriceID As Integer?, HasClientPrice As Boolean, HasNoClientPrice As Boolean, HazardGroupID As Integer?, InvoiceLineTypeID As Integer?, SmartMeterGroupID As Integer?, ClientInvoiceID As Integer?, HazardousBatteryConsignmentClientID As Integer?) As CacheItem

        ' Starting from a full copy keeps the three values that have no argument (the two dates
        ' and ClientID).
        Dim nci = New CacheItem(Me.ProcessedFromDate, Me.ProcessedToDate, Me.AssetModelID, Me.AssetTypeID, Me.ClientID, Me.ClientPriceID, Me.HasClientPrice, Me.HasNoClientPrice, Me.HazardGroupID, Me.InvoiceLineTypeID, Me.SmartMeterGroupID, Me.ClientInvoiceID, Me.HazardousBatteryConsignmentClientID)
        nci.AssetModelID = AssetModelID
        nci.AssetTypeID = AssetTypeID
        nci.ClientPriceID = ClientPriceID
        nci.HasClientPrice = HasClientPrice
        nci.HasNoClientPrice = HasNoClientPrice
        nci.HazardGroupID = HazardGroupID
        nci.InvoiceLineTypeID = InvoiceLineTypeID
        nci.SmartMeterGroupID = SmartMeterGroupID
        nci.ClientInvoiceID = ClientInvoiceID
        nci.HazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID

        ' Without these copies the narrowed item would lose the source's cache identity, expiry,
        ' procedure and root names and the max-rows flag.
        nci.CacheItemID = CacheItemID
        nci.CacheExpiryMins = CacheExpiryMins
        nci.ExpiryDateTime = ExpiryDateTime
        nci.ProcName = ProcName
        nci.RootName = RootName
        nci.RootDisplayName = RootDisplayName
        nci.IsMaxRows = IsMaxRows

        ' Each read of LinqParameters rebuilds the full parameter list before its count is
        ' checked.
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim lst As IEnumerable(Of DataRow)
            Try
                ' ToList runs the query inside this Try. Errors from row.Field, such as a missing
                ' column or a DBNull in a Boolean column, are raised here and wrapped.
                lst = (From row In Me.MasterData.AsEnumerable() _
                      Where If(AssetModelID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETMODELID) = AssetModelID) _
                        AndAlso If(AssetTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETTYPEID) = AssetTypeID) _
                        AndAlso If(ClientPriceID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTPRICEID) = ClientPriceID) _
                        AndAlso If(nci.HasClientPrice, row.Field(Of Boolean)(Fields.HASCLIENTPRICE), True) _
                        AndAlso If(nci.HasNoClientPrice, row.Field(Of Boolean)(Fields.HASNOCLIENTPRICE), True) _
                        AndAlso If(HazardGroupID Is Nothing, True, row.Field(Of Integer?)(Fields.HAZARDGROUPID) = HazardGroupID) _
                        AndAlso If(InvoiceLineTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.INVOICELINETYPEID) = InvoiceLineTypeID) _
                        AndAlso If(SmartMeterGroupID Is Nothing, True, row.Field(Of Integer?)(Fields.SMARTMETERGROUPID) = SmartMeterGroupID) _
                        AndAlso If(ClientInvoiceID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTINVOICEID) = ClientInvoiceID) _
                        AndAlso If(HazardousBatteryConsignmentClientID Is Nothing, True, row.Field(Of Integer?)(Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTID) = HazardousBatteryConsignmentClientID)
                      Select row).ToList()

            Catch ex As Exception
                ' The original error stays available as the inner exception.
                Throw New Exception("Linq filtering exception for ClientInvoiceLine_Summary", ex)
            End Try

            ' The filter has already run once inside the Try; Count and CopyToDataTable read the
            ' list.
            If lst IsNot Nothing AndAlso lst.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, which is why the count is checked
                ' first; the new table takes its schema from the source rows.
                nci.MasterData = lst.CopyToDataTable
            Else
                ' Clone copies the columns but no rows, so callers still get a correctly shaped
                ' empty table when nothing matches.
                nci.MasterData = MasterData.Clone
            End If
        Else
            'No filter so return copy of DS
            nci.MasterData = MasterData.Copy
        End If

        ' The source item and its MasterData are left unchanged; only the new item holds the
        ' filtered rows.
        Return nci

    End Function

End Class


''' <summary>
''' Column names used by ApplyLinq's row lookups; they are public fields, not constants, so an
''' assignment anywhere else would change which column a filter reads.
''' </summary>
Public Module Fields
	Public ASSETMODELID As String = "ASSETMODELID"
	Public ASSETMODELNAME As String = "ASSETMODELNAME"
	Public ASSETTYPEID As String = "ASSETTYPEID"
	Public ASSETTYPENAME As String = "ASSETTYPENAME"
	Public CLIENTID As String = "CLIENTID"
	Public CLIENTNAME As String = "CLIENTNAME"
	Public CLIENTPRICE As String = "CLIENTPRICE"
	Public CLIENTPRICEID As String = "CLIENTPRICEID"
	Public CLIENTPRICEREF As String = "CLIENTPRICEREF"
	Public HASCLIENTPRICE As String = "HASCLIENTPRICE"
	Public HASCLIENTPRICEORFUTUREPROCESSEDDATE As String = "HASCLIENTPRICEORFUTUREPROCESSEDDATE"
	Public HASNOCLIENTPRICE As String = "HASNOCLIENTPRICE"
	Public HAZARDGROUPID As String = "HAZARDGROUPID"
	Public HAZARDGROUPNAME As String = "HAZARDGROUPNAME"
	Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
	Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
	Public ITEMQTY As String = "ITEMQTY"
	Public PROCESSEDDATE As String = "PROCESSEDDATE"
	Public SMARTMETERGROUPID As String = "SMARTMETERGROUPID"
	Public SMARTMETERGROUPNAME As String = "SMARTMETERGROUPNAME"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
	Public MARKUPPERCENT As String = "MARKUPPERCENT"
	Public INVOICEREF As String = "INVOICEREF"
	Public TOTALPRICEEXCVAT As String = "TOTALPRICEEXCVAT"
	Public HAZARDOUSBATTERYCONSIGNMENTCLIENTID As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTID"
	Public HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME"
    Public CLIENTINVOICELINESTATUSNAME As String = "CLIENTINVOICELINESTATUSNAME"

End Module

End Namespace
