' A cached nominal breakdown result for one optional client invoice ID, adding the parameters its
' stored procedure call needs to the framework cache item.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceNominalBreakdown
Public Class CacheItem

    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientInvoiceID As Integer?

    ''' <summary>
    ''' Hides the base member and creates a new parameter list on every read; the ID, possibly
    ''' Nothing, is passed straight to CreateParameter.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Copies a newly built set of SQLParameters into its own list.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim resultList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            resultList.AddRange(SQLParameters)
            Return resultList
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ClientInvoiceID As Integer?)

        Me.New()

        Me.ClientInvoiceID = ClientInvoiceID

    End Sub

End Class
End Namespace
