' Carries the single optional ServiceContractID filter for the asset model by service contract
' lookup and turns it into the stored procedure's only parameter. API.Get matches cached entries
' on this property.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetModel_ByServiceContract
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"

    Public Property ServiceContractID As Integer?

#End Region


    Public ReadOnly Property SQLParameters As Generic.List(Of SqlParameter)
        Get
            Return New Generic.List(Of SqlParameter) From {ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID)}
        End Get
    End Property

    ''' <summary>
    ''' Returns the same parameters in a new list, so changing this list leaves the SQLParameters
    ''' results untouched.
    ''' </summary>
    Public ReadOnly Property LinqParameters As Generic.List(Of SqlParameter)
        Get
            Dim lClone As New Generic.List(Of SqlParameter)
            lClone.AddRange(SQLParameters)
            Return lClone
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal ServiceContractID As Integer?)

        Me.ServiceContractID = ServiceContractID

    End Sub

End Class
End Namespace
