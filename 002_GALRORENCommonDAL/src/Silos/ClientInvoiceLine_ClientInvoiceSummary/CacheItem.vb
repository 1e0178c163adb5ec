' Holds the ClientInvoiceID filter for the invoice-summary cache and turns it into
' stored-procedure parameters. Each read of SQLParameters builds a new one-item Int input list,
' and LinqParameters copies that list into another new one. The empty constructor leaves the ID
' Nothing.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper

Namespace Silos.ClientInvoiceLine_ClientInvoiceSummary
Public Class CacheItem
Inherits DAL.Framework.CacheItem

    Public Property ClientInvoiceID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
            CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
        }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim p As New List(Of SqlClient.SqlParameter)
            p.AddRange(SQLParameters)
            Return p
        End Get
    End Property


#Region " Constructors "

    Public Sub New()
    End Sub
    Public Sub New(ClientInvoiceID As Integer?)

        Me.ClientInvoiceID = ClientInvoiceID

    End Sub

#End Region

End Class
End Namespace
