Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBUserRoleSecurity

    ''' <summary>
    ''' Cache entry for one role security row, or all of them when UserRoleSecurityID is Nothing.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' The only value sent to the procedure.
        ''' </summary>
        Public Property UserRoleSecurityID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds new SqlParameter objects on every read. A SqlParameter can belong to only one
        ''' parameter collection at a time, so each command needs its own set.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("UserRoleSecurityID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleSecurityID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding another fresh set from SQLParameters.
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
        ''' VB runs the parameterless base constructor implicitly before this line sets the ID.
        ''' </summary>
        Public Sub New(UserRoleSecurityID As Integer?)
            Me.UserRoleSecurityID = UserRoleSecurityID
        End Sub

#End Region

    End Class

End Namespace
