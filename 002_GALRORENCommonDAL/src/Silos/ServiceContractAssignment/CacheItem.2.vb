Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractAssignment

    ''' <summary>
    ''' Cache entry for a single assignment ID, which is the only parameter sent to the procedure.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ServiceContractAssignmentID As Integer?

        ''' <summary>
        ''' Each read builds new parameter objects from the current ID, so a later change to the ID
        ''' changes what the next read sends.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ServiceContractAssignmentID", SqlDbType.Int, ParameterDirection.Input, ServiceContractAssignmentID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim rtn As New List(Of SqlParameter)
                rtn.AddRange(SQLParameters)
                Return rtn
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ServiceContractAssignmentID As Integer?)
            Me.New()
            Me.ServiceContractAssignmentID = ServiceContractAssignmentID
        End Sub

    End Class

End Namespace
