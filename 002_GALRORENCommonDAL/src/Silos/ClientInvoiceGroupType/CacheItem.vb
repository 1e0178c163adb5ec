Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientInvoiceGroupType
Partial Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientInvoiceGroupTypeID As Integer?
    Public Property IsUserOption As Boolean?

    ''' <summary>
    ''' Builds fresh SqlParameter objects on each read; IsUserOption is sent as a bit alongside the
    ''' group type ID.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceGroupTypeID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupTypeID),
                                                   DAL.Helpers.ParameterHelper.CreateParameter("IsUserOption", SqlDbType.Bit, ParameterDirection.Input, IsUserOption)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim listOfParameters As New List(Of SqlParameter)
            listOfParameters.AddRange(SQLParameters)
            Return listOfParameters
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The API always passes a value for IsUserOption, since its own argument is a plain Boolean.
    ''' </summary>
    Public Sub New(ClientInvoiceGroupTypeID As Integer?,
                   IsUserOption As Boolean?)
        Me.ClientInvoiceGroupTypeID = ClientInvoiceGroupTypeID
        Me.IsUserOption = IsUserOption
    End Sub

End Class

End Namespace
