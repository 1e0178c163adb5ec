' Describes one DBUser_ByUserName lookup on top of the framework cache item. It holds the
' composite user name and turns it into the procedure's only input, a VarChar parameter named
' CompositeUserName.
Imports Microsoft.Data

Namespace Silos.DBUser_ByUserName

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "Properties"

        Public Property CompositeUserName As String

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)

                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CompositeUserName", SqlDbType.VarChar, ParameterDirection.Input, CompositeUserName))

                Return params
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                ' Copies the same parameters into a separate list, so callers can change that list
                ' without affecting SQLParameters; each read builds fresh lists.
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(CompositeUserName As String)
            Me.CompositeUserName = CompositeUserName
        End Sub

#End Region

    End Class

End Namespace
