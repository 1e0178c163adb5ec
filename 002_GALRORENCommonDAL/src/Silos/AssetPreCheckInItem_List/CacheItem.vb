' Extends the framework cache entry with the list procedure's single filter, and turns that filter
' into SQL parameters on demand.
#Region " Option Statements "

#End Region

#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

#End Region

Namespace Silos.AssetPreCheckInItem_List

#Region " CacheItem "

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ConsignmentClientID As Integer?

        ''' <summary>
        ''' Each read builds a new list with a new parameter from the current ConsignmentClientID,
        ''' Nothing included, so callers never share SqlParameter objects.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the same parameter as a fresh SQLParameters read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ConsignmentClientID As Integer?)
            Me.ConsignmentClientID = ConsignmentClientID
        End Sub

    End Class

#End Region
End Namespace
