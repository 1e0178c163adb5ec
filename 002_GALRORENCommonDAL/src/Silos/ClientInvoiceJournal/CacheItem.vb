Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceJournal
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public Property ClientInvoiceID() As Integer?
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			' The single procedure parameter; a Nothing ClientInvoiceID is passed through
			' unchanged.
			Return New List(Of SqlParameter) From {GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)}
		End Get
	End Property
	''' <summary>
	''' A separate list holding the same parameters as SQLParameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim _params As New List(Of SqlParameter)
			_params.AddRange(SQLParameters)
			Return _params
		End Get
	End Property
	Public Sub New()
		'nothing
	End Sub
	Public Sub New(
			ByVal ClientInvoiceID As Integer?
		)
		Me.ClientInvoiceID = ClientInvoiceID
	End Sub

End Class

''' <summary>
''' Column names of the journal rows returned by the stored procedure.
''' </summary>
Public Module Fields
	Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
	Public CLIENTINVOICEJOURNALID As String = "CLIENTINVOICEJOURNALID"
	Public CREDITAMTEXCVAT As String = "CREDITAMTEXCVAT"
	Public DEBITAMTEXCVAT As String = "DEBITAMTEXCVAT"
	Public JOURNALDATE As String = "JOURNALDATE"
	Public NOMINALFULLNAME As String = "NOMINALFULLNAME"
End Module
End Namespace
