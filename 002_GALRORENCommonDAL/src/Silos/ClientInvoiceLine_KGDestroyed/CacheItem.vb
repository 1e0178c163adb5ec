' A cache entry for the KGDestroyed lookup that extends the framework cache item with a
' ClientInvoiceID key. It turns that key into the stored procedure's single Int input parameter.
' The API matches cached entries on this key and sends SQLParameters to the procedure.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceLine_KGDestroyed


    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Sub New()
            MyBase.New
        End Sub
        Public Sub New(ClientInvoiceID As Integer?)
            MyBase.New
            Me.ClientInvoiceID = ClientInvoiceID
        End Sub

        Public Property ClientInvoiceID As Integer?


        ''' <summary>
        ''' Builds a fresh list on each read, so each caller gets its own SqlParameter instance.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(Me.SQLParameters())
                Return result
            End Get
        End Property

    End Class

End Namespace
