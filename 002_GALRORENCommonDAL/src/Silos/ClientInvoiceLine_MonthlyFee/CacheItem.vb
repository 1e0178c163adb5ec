' Holds the invoice ID that keys one cached result of the API's Get and turns it into the single
' Int input parameter for the stored procedure call.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data
Namespace Silos.ClientInvoiceLine_MonthlyFee
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Sub New()

    End Sub

	Public Sub New(
			ClientInvoiceID As Integer?
	)
		Me.ClientInvoiceID = ClientInvoiceID
	End Sub

	Public Property ClientInvoiceID As Integer? = Nothing

	''' <summary>
	''' Builds a new list on each read, so the Parameters copy and the command each get their own
	''' list.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter) From {
				ParameterHelper.CreateParameter("ClientInvoiceID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.ClientInvoiceID)
			}
		End Get
	End Property

	''' <summary>
	''' Copies SQLParameters into a separate list and adds nothing else.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim lp As New List(Of SqlClient.SqlParameter)
			lp.AddRange(Me.SQLParameters)
			Return lp
		End Get
	End Property

End Class
End Namespace
