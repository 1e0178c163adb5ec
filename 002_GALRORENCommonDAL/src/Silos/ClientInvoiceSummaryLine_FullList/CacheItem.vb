' Extends the framework CacheItem with a ClientInvoiceID key. On each read, SQLParameters builds a
' new one-entry list holding that key as an Int input parameter, and LinqParameters copies those
' entries into another new list. An empty CacheExpiry class sits alongside.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceSummaryLine_FullList
Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientInvoiceID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameter As New List(Of SqlClient.SqlParameter)
            parameter.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))
            Return parameter
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves ClientInvoiceID as Nothing; this one sets the key used
    ''' for matching and for the parameter.
    ''' </summary>
    Public Sub New(ByVal ClientInvoiceID As Integer?)
        MyBase.New()
        Me.ClientInvoiceID = ClientInvoiceID
    End Sub

End Class

Public Class CacheExpiry
End Class
End Namespace
