Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceDebitLine
#Region " Cache "
Public Class CacheExpiry
	''' <summary>
	''' Clears every invoice-related cache so none keeps serving rows read before the save. Keep
	''' this list in step with ExpireDeleteRelatedCache, which clears the same set.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
	End Sub
	''' <summary>
	''' Clears the same caches as ExpireSaveRelatedCache, so a deleted line disappears from every
	''' cached invoice view.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
	End Sub
End Class
#End Region
#Region " CacheItem Class "
''' <summary>
''' This class represents a single item in the cache
''' </summary>
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public Property ClientInvoiceDebitLineID As Integer?

	''' <summary>
	''' This property provides access to the sprocs parameters for command execution 
	''' </summary>
	''' <remarks>
	''' This property simply creates the required sqlparameters collection on demand 
	''' when the cacheitem class is called
	''' </remarks>
	Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
		Get
			' A new list and new parameters are built on every read, because a SqlParameter can
			' belong to only one command's collection at a time.
			Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("ClientInvoiceDebitLineID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceDebitLineID)
			}
		End Get
	End Property

	''' <summary>
	''' This property provides access to the sprocs parameters for linq execution 
	''' </summary>
	''' <remarks>
	''' This property simply creates the required sqlparameters collection on demand 
	''' when the cacheitem class is called
	''' </remarks>
	Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
		Get
			' Copies into a separate list, so adding to the result leaves SQLParameters untouched.
			Dim result As New List(Of SqlParameter)
			result.AddRange(SQLParameters)
			Return result
		End Get
	End Property

	''' <summary>
	''' Leaves ClientInvoiceDebitLineID as Nothing.
	''' </summary>
	Public Sub New()
	End Sub
	Public Sub New(ClientInvoiceDebitLineID As Integer?)
		Me.ClientInvoiceDebitLineID = ClientInvoiceDebitLineID
	End Sub
End Class
#End Region
End Namespace
