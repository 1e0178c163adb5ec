Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceItemFailureCategory_List

    ''' <summary>
    ''' Cache entry for the failure categories of one service contract.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' This is the cache key matched by API.Get, and it is the procedure's only parameter.
        ''' Nothing is sent as is.
        ''' </summary>
        Public Property ServiceContractID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Each read builds a new list with new SqlParameter objects, so the list stored in
        ''' Parameters and the list given to the command are separate.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceContractID)
                }
            End Get
        End Property

        ''' <summary>
        ''' This is a copy of the single SQL parameter.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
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

        ''' <summary>
        ''' The base class's parameterless constructor runs implicitly before ServiceContractID is
        ''' stored.
        ''' </summary>
        Public Sub New(ServiceContractID As Integer?)
            Me.ServiceContractID = ServiceContractID
        End Sub

#End Region

    End Class

End Namespace
