' Carries the certificate status request, which has no inputs of its own, on top of the shared
' DAL.Framework.CacheItem state.
Imports Microsoft.Data

Namespace Silos.DestructionCertificateStatus
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "Request Properties"

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Always empty, so the stored procedure is called with no parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params = New List(Of SqlClient.SqlParameter)

                Return params
            End Get
        End Property

        ''' <summary>
        ''' Copies the empty SQLParameters list into a new list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params = New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

#End Region

        Public Sub New()

        End Sub

    End Class

End Namespace
