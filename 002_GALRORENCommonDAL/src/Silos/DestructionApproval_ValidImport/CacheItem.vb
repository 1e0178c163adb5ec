Imports Microsoft.Data

Namespace Silos.DestructionApproval_ValidImport
    ''' <summary>
    ''' Request and results for one valid-import query. ConsignmentClientID is what the cache
    ''' matches on.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "Request Properties"

        Public Property ConsignmentClientID As Integer?

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Builds a new list on every read.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params = New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID)}

                Return params
            End Get
        End Property

        ''' <summary>
        ''' A separate list filled from a fresh read of SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params = New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Leaves ConsignmentClientID as Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal ConsignmentClientID As Integer?)

            Me.ConsignmentClientID = ConsignmentClientID

        End Sub

    End Class

End Namespace
