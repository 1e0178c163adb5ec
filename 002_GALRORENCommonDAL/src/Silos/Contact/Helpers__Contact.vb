Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Silos.Contact_List
Imports GALROREN.Common.Helpers

Namespace Silos.Contact

    ''' <summary>
    ''' Clears every cached list that can hold contact data, so the next read of any of them goes
    ''' back to the database.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Called after a contact save. Any list that shows contacts and is missing here keeps
        ''' serving the old data until it expires.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each Clear empties one list on its own, one after another; nothing here catches
            ' errors, so if a Clear throws, the lists after it in this sequence stay populated and
            ' the exception reaches the caller.
            APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
            APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
            APSV.DataLayer.Client.CacheItemList.Clear()
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            ' Contact's own lists sit in the middle of the sequence. The other entries are client,
            ' invoice, address, asset and sales order lists, cleared because they can hold contact
            ' data too.
            APSV.DataLayer.Contact.CacheItemList.Clear()
            APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
            APSV.DataLayer.Contact_List.CacheItemList.Clear()
            APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
            APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
            ' The entries are grouped by the name before the underscore (Client, ClientInvoice,
            ' Contact, ForeignAsset, RepatAsset, SalesOrder, SalesOrderLine), which makes it
            ' easier to check this sequence against the one in ExpireDeleteRelatedCache.
            APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
            APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
            APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
        End Sub
        ''' <summary>
        ''' Clears the same lists, in the same order, as ExpireSaveRelatedCache. Any list added to
        ''' one method must also be added to the other.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' Both sequences hold the same 35 lists, so a delete clears exactly what a save
            ' clears. No list is cleared on only one of the two events.
            APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
            APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
            APSV.DataLayer.Client.CacheItemList.Clear()
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            APSV.DataLayer.Contact.CacheItemList.Clear()
            APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
            APSV.DataLayer.Contact_List.CacheItemList.Clear()
            APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
            APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
            APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
            APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
            APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
        End Sub

    End Class

    ''' <summary>
    ''' Cache key for a single contact. ContactID may be Nothing.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>
        ''' SQLParameters reads this value each time it is called. Changing ContactID after the item
        ''' is built therefore changes every parameter list taken afterwards, but not lists already
        ''' taken.
        ''' </summary>
        Public Property ContactID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, so callers can add the list to a command without
        ''' sharing it with another command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' Gives a single Int input parameter named "ContactID". For example, New
                ' CacheItem(42).SQLParameters yields one entry holding 42. A Nothing ContactID is
                ' passed unchanged to ParameterHelper.CreateParameter, and that helper decides how
                ' it reaches SQL.
                Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID)}
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into a separate list that holds the same entries.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                ' The source list comes from a fresh call to SQLParameters, so two reads of
                ' LinqParameters return two different lists.
                Dim lParams As New List(Of SqlClient.SqlParameter)
                ' AddRange copies the references from the temporary list that SQLParameters built.
                ' That temporary list is not kept after this property returns.
                lParams.AddRange(SQLParameters)
                Return lParams
            End Get
        End Property

        ''' <summary>
        ''' Leaves ContactID as Nothing until it is set through the property.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' The parameter has the same name as the property, and Visual Basic ignores case.
        ''' </summary>
        Sub New(ContactID As Integer?)
            ' Me is required here; without it, the parameter would be assigned to itself and the
            ' property would stay Nothing.
            Me.ContactID = ContactID
        End Sub

    End Class

    ''' <summary>
    ''' Upper-case column names for the contact result set. These are Public fields, not constants,
    ''' so any caller can reassign them.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' Each value is the upper-case spelling of its own field name, so Fields.ADDRESSID names
        ''' the ADDRESSID column. Module fields are shared across the whole process, so a
        ''' reassignment changes the name for every later use.
        ''' </summary>
        Public ADDRESSID As String = "ADDRESSID"
        Public CLIENTID As String = "CLIENTID"
        Public CONTACTID As String = "CONTACTID"
        Public CONTACTNAME As String = "CONTACTNAME"
        Public DEPARTMENT As String = "DEPARTMENT"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public FAXNO As String = "FAXNO"
        Public FIRSTNAME As String = "FIRSTNAME"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISKEYCONTACT As String = "ISKEYCONTACT"
        Public LASTNAME As String = "LASTNAME"
        Public MOBILEPHONE As String = "MOBILEPHONE"
        Public NOTES As String = "NOTES"
        Public OFFICEPHONE As String = "OFFICEPHONE"
        Public POSITION As String = "POSITION"
        Public SHORTADDRESS As String = "SHORTADDRESS"
        Public TITLEID As String = "TITLEID"
        ''' <summary>
        ''' ISWEEE comes after TITLEID, outside the alphabetical order the earlier names follow. Its
        ''' position has no effect on how it is read.
        ''' </summary>
        Public ISWEEE As String = "ISWEEE"

        ''' <summary>
        ''' Flags for the recipient roles. Each one matches one of the recipient lists cleared in
        ''' CacheExpiry.
        ''' </summary>
        Public ISREPATASSETALLOWNERRECIPIENT As String = "ISREPATASSETALLOWNERRECIPIENT"
        ''' <summary>
        ''' This is the only recipient flag with "SUMMARY" in its name. The consignment lists
        ''' cleared in CacheExpiry are ForeignAsset_ConsignmentRecipientList and
        ''' SalesOrder_ConsignmentRecipientList.
        ''' </summary>
        Public ISCONSIGNMENTSUMMARYRECIPIENT As String = "ISCONSIGNMENTSUMMARYRECIPIENT"
        Public ISFOREIGNASSETRECIPIENT As String = "ISFOREIGNASSETRECIPIENT"
        Public ISREPATASSETSUGGESTEDOWNERRECIPIENT As String = "ISREPATASSETSUGGESTEDOWNERRECIPIENT"
        ''' <summary>
        ''' The related list cleared in CacheExpiry is Contact_InvoiceRecipientList.
        ''' </summary>
        Public ISINVOICERECIPIENT As String = "ISINVOICERECIPIENT"
        ''' <summary>
        ''' The related list cleared in CacheExpiry is Contact_StatementApprovalContactList. Its
        ''' name ends in "ContactList" rather than "RecipientList".
        ''' </summary>
        Public ISSTATEMENTAPPROVALRECIPIENT As String = "ISSTATEMENTAPPROVALRECIPIENT"


    End Module

End Namespace
