' Holds one Client_SimpleList query: its filter settings, the stored-procedure parameters built
' from them, and, through the Framework.CacheItem base, the fetched table and cache metadata.
' API.Get creates an item for each request and runs the procedure with SQLParameters when nothing
' cached fits. On success it calls ApplyLinq on whichever item it uses. ApplyLinq returns a new
' item that carries the request's filters and only the master rows passing them and the web user's
' row security, so one cached table can answer many narrower requests.
Imports Microsoft.Data.SqlClient

Namespace Silos.Client_SimpleList
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Filter convention shared with API.Get and ApplyLinq: Nothing here means every client. Each
    ''' Boolean below filters only when True, so False means any value, not rows where the column is
    ''' false.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property IsActive As Boolean
    Public Property IsNotOther As Boolean
    Public Property HasClientAssetImport As Boolean
    Public Property HasServiceContract As Boolean
    Public Property HasActiveConfirmedServiceContract As Boolean
    Public Property IsManufacturer As Boolean
    Public Property IsMixedRepatStockCage As Boolean
    Public Property HasClientInvoiceLineType As Boolean

    ''' <summary>
    ''' Builds a new list on each read, with one input parameter for each filter property, in
    ''' declaration order.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                DAL.Helpers.ParameterHelper.CreateParameter("IsNotOther", SqlDbType.Bit, ParameterDirection.Input, IsNotOther),
                DAL.Helpers.ParameterHelper.CreateParameter("HasClientAssetImport", SqlDbType.Bit, ParameterDirection.Input, HasClientAssetImport),
                DAL.Helpers.ParameterHelper.CreateParameter("HasServiceContract", SqlDbType.Bit, ParameterDirection.Input, HasServiceContract),
                DAL.Helpers.ParameterHelper.CreateParameter("HasActiveConfirmedServiceContract", SqlDbType.Bit, ParameterDirection.Input, HasActiveConfirmedServiceContract),
                DAL.Helpers.ParameterHelper.CreateParameter("IsManufacturer", SqlDbType.Bit, ParameterDirection.Input, IsManufacturer),
                DAL.Helpers.ParameterHelper.CreateParameter("IsMixedRepatStockCage", SqlDbType.Bit, ParameterDirection.Input, IsMixedRepatStockCage),
                DAL.Helpers.ParameterHelper.CreateParameter("HasClientInvoiceLineType", SqlDbType.Bit, ParameterDirection.Input, HasClientInvoiceLineType)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate copy of SQLParameters, so a caller can change the list it receives
    ''' without touching anyone else's.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim ret As New List(Of SqlParameter)
            ret.AddRange(SQLParameters)

            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Leaves every filter off: ClientID is Nothing and all Booleans are False.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ClientID As Integer?, IsActive As Boolean, IsNotOther As Boolean, HasClientAssetImport As Boolean, HasServiceContract As Boolean, HasActiveConfirmedServiceContract As Boolean, IsManufacturer As Boolean, IsMixedRepatStockCage As Boolean, HasClientInvoiceLineType As Boolean)
        Me.ClientID = ClientID
        Me.IsActive = IsActive
        Me.IsNotOther = IsNotOther
        Me.HasClientAssetImport = HasClientAssetImport
        Me.HasServiceContract = HasServiceContract
        Me.HasActiveConfirmedServiceContract = HasActiveConfirmedServiceContract
        Me.IsManufacturer = IsManufacturer
        Me.IsMixedRepatStockCage = IsMixedRepatStockCage
        Me.HasClientInvoiceLineType = HasClientInvoiceLineType
    End Sub

    Public Function ApplyLinq(
        ClientID As Integer?, IsActive As Boolean, IsNotOther As Boolean, HasClientAssetImport As Boolean, HasServiceContract As Boolean, HasActiveConfirmedServiceContract As Boolean, IsManufacturer As Boolean, IsMixedRepatStockCage As Boolean, HasClientInvoiceLineType As Boolean,
        WebUID As Integer?
    ) As CacheItem
        Dim ClientIDList As New List(Of Integer?)
        ' Starts from this item's filters and then overwrites them with the request's, so the
        ' result describes what was asked, not what was queried. Cache ID, expiry, procedure names
        ' and the truncation flag are copied from the cached item.
        Dim ci As New CacheItem(Me.ClientID, Me.IsActive, Me.IsNotOther, Me.HasClientAssetImport, Me.HasServiceContract, Me.HasActiveConfirmedServiceContract, Me.IsManufacturer, Me.IsMixedRepatStockCage, Me.HasClientInvoiceLineType)
        ci.ClientID = ClientID
        ci.IsActive = IsActive
        ci.IsNotOther = IsNotOther
        ci.HasClientAssetImport = HasClientAssetImport
        ci.HasServiceContract = HasServiceContract
        ci.HasActiveConfirmedServiceContract = HasActiveConfirmedServiceContract
        ci.IsManufacturer = IsManufacturer
        ci.IsMixedRepatStockCage = IsMixedRepatStockCage
        ci.HasClientInvoiceLineType = HasClientInvoiceLineType
        ci.CacheItemID = CacheItemID
        ci.CacheExpiryMins = CacheExpiryMins
        ci.ExpiryDateTime = ExpiryDateTime
        ci.ProcName = ProcName
        ci.RootName = RootName
        ci.RootDisplayName = RootDisplayName
        ci.IsMaxRows = IsMaxRows

        If WebUID.HasValue Then
            ' For a web user, collects the distinct client IDs that row security allows; the
            ' filter below uses this list.
            ClientIDList = Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Common.Helpers.APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
            Dim rows As IEnumerable(Of DataRow)

            Try
                ' Each clause passes when its filter is off. Example: a request for ClientID 7 and
                ' IsActive True, with allowed clients {7, 9}. An active row for client 7 passes, a
                ' row for client 9 fails the ClientID test, and an inactive client 7 row fails
                ' IsActive. Rows with no CLIENTID pass the security test. The query runs at
                ' ToList, so errors reading fields surface inside this Try.
                rows = (From row In MasterData
                       Where If(WebUID.HasValue,
                              If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True, False), True) AndAlso
                           If(ci.ClientID IsNot Nothing,
                              If(ci.ClientID Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTID) = ci.ClientID), True) AndAlso
                           If(ci.IsActive, If(ci.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE), True, False), True) AndAlso
                           If(ci.IsNotOther, If(ci.IsNotOther AndAlso row.Field(Of Boolean)(Fields.ISNOTOTHER), True, False), True) AndAlso
                           If(ci.HasClientAssetImport, If(ci.HasClientAssetImport AndAlso row.Field(Of Boolean)(Fields.HASCLIENTASSETIMPORT), True, False), True) AndAlso
                           If(ci.HasServiceContract, If(ci.HasServiceContract AndAlso row.Field(Of Boolean)(Fields.HASSERVICECONTRACT), True, False), True) AndAlso
                           If(ci.HasActiveConfirmedServiceContract, If(ci.HasActiveConfirmedServiceContract AndAlso row.Field(Of Boolean)(Fields.HASACTIVECONFIRMEDSERVICECONTRACT), True, False), True) AndAlso
                           If(ci.IsManufacturer, If(ci.IsManufacturer AndAlso row.Field(Of Boolean)(Fields.ISMANUFACTURER), True, False), True) AndAlso
                           If(ci.IsMixedRepatStockCage, If(ci.IsMixedRepatStockCage AndAlso row.Field(Of Boolean)(Fields.ISMIXEDREPATSTOCKCAGE), True, False), True) AndAlso
                           If(ci.HasClientInvoiceLineType, If(ci.HasClientInvoiceLineType AndAlso row.Field(Of Boolean)(Fields.HASCLIENTINVOICELINETYPE), True, False), True)
                       Select row).ToList()
            Catch ex As Exception
                ' Wraps any error, such as a missing column or a null read as Boolean, with the
                ' silo name and keeps the original as the inner exception.
                Throw New Exception("Linq filtering exception for Client_SimpleList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone supplies
            ' an empty table with the master's columns.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                ci.MasterData = rows.CopyToDataTable
            Else
                ci.MasterData = MasterData.Clone
            End If
        Else
            ci.MasterData = MasterData.Copy
        End If

        Return ci
    End Function

End Class
End Namespace
