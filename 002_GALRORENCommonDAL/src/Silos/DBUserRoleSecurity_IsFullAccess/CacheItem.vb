Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBUserRoleSecurity_IsFullAccess

    ''' <summary>
    ''' Cache entry for one module and role.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' Together with UserRoleID, forms the entry's key; Get needs both to match.
        ''' </summary>
        Public Property ModuleUID As Integer?
        Public Property UserRoleID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds one new parameter per ID on every read, in a fixed order: ModuleUID, then
        ''' UserRoleID. The objects are fresh each time because a SqlParameter can sit in only one
        ''' collection.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ModuleUID", SqlDbType.Int, ParameterDirection.Input, Me.ModuleUID),
                    ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding its own newly built parameters.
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
        ''' Sets both keys; the parameterless base constructor runs implicitly first.
        ''' </summary>
        Public Sub New(ModuleUID As Integer?, UserRoleID As Integer?)
            Me.ModuleUID = ModuleUID
            Me.UserRoleID = UserRoleID
        End Sub

#End Region

    End Class

End Namespace
