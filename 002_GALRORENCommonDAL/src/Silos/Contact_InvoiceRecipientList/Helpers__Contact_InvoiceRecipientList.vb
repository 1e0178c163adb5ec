' Defines the cache entry type used by the recipient list API: it adds a nullable ClientID to the
' framework cache item and turns it into the single stored procedure parameter. Column name
' strings for the list are grouped in the Fields module.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Contact_InvoiceRecipientList

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem
        Public Property ClientID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' Builds a new list on each read, so every command gets its own parameter list; a
                ' Nothing ClientID is passed to CreateParameter as is.
                Return New List(Of SqlClient.SqlParameter) From {Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                ' Copies SQLParameters into a separate list that callers can extend without
                ' changing the original.
                Dim lParams As New List(Of SqlClient.SqlParameter)
                lParams.AddRange(SQLParameters)
                Return lParams
            End Get
        End Property

        Sub New()
        End Sub

        ''' <summary>
        ''' Get uses this constructor, which sets the ClientID that both the cache lookup and the
        ''' query parameter read.
        ''' </summary>
        Sub New(ClientID As Integer?)
            Me.ClientID = ClientID
        End Sub

    End Class

    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public CONTACTNAME As String = "CONTACTNAME"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public ISCC As String = "ISCC"

    End Module

End Namespace
