' Holds the one filter, the client invoice ID, that a cost-plus-transport invoice line cache entry
' is keyed on, and turns it into SQL parameters. LinqParameters builds a new list and copies into
' it the same single parameter that SQLParameters creates.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceLine_CostPlusTransport

  Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Public Properties "

    Public Property ClientInvoiceID As Integer?

#End Region

#Region " Public ReadOnly Properties "

    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim ReturnValue As New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
            CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
          }
        Return ReturnValue
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim ReturnValue As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        ReturnValue.AddRange(SQLParameters)
        Return ReturnValue
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ClientInvoiceID As Integer?)
      Me.ClientInvoiceID = ClientInvoiceID
    End Sub

#End Region

  End Class
End Namespace
