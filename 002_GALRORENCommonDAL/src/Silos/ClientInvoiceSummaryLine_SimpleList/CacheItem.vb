Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceSummaryLine_SimpleList

    ''' <summary>
    ''' Cache entry for the summary lines of one client invoice.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' The only value sent to the procedure, and the only state this entry adds to the base
        ''' cache item.
        ''' </summary>
        Public Property ClientInvoiceID As Integer?

#End Region

#Region " Properties "

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' Each read builds a new list and a new SqlParameter, so each command gets its own
                ' parameter objects. An ADO.NET parameter cannot belong to two commands'
                ' collections at once.
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                ' Copies SQLParameters into a separate list, so the two hold the same parameters.
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ClientInvoiceID As Integer?)
            Me.ClientInvoiceID = ClientInvoiceID
        End Sub

#End Region

    End Class

End Namespace
