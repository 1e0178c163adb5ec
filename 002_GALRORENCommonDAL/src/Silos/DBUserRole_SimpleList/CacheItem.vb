Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBUserRole_SimpleList

    ''' <summary>
    ''' Cache entry for the short user-role list of one role, or of all roles when UserRoleID is Nothing.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' The entry's key and the only value sent to the procedure.
        ''' </summary>
        Public Property UserRoleID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds a new SqlParameter on every read, because one parameter object can belong to only
        ''' one command's collection.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding its own fresh parameter.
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
        ''' Sets the key; the parameterless base constructor runs implicitly first.
        ''' </summary>
        Public Sub New(UserRoleID As Integer?)
            Me.UserRoleID = UserRoleID
        End Sub

#End Region

    End Class

End Namespace
