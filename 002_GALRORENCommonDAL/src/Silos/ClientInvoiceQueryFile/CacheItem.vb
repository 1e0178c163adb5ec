' Cache entry for one Get call: it adds the ClientInvoiceQueryID key to the base CacheItem and
' turns that key into stored-procedure parameters.
Namespace Silos.ClientInvoiceQueryFile
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property ClientInvoiceQueryID As Integer?

    ''' <summary>
    ''' Builds a new list holding one Int input parameter on each read, so each command gets its own
    ''' parameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim vParams As New List(Of SqlClient.SqlParameter)

            vParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceQueryID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ClientInvoiceQueryID))

            Return vParams
        End Get
    End Property
    ''' <summary>
    ''' A separate list holding the same parameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim vParams As New List(Of SqlClient.SqlParameter)
            vParams.AddRange(SQLParameters)
            Return vParams
        End Get
    End Property

    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(ClientInvoiceQueryID As Integer?)
        MyBase.New
        Me.ClientInvoiceQueryID = ClientInvoiceQueryID
    End Sub

End Class
End Namespace
