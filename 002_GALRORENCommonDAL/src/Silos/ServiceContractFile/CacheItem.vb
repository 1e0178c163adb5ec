' Describes one cached read for a single ServiceContractID, adding to the framework cache item the
' filter value. That value is used to match cache entries and to build the read procedure's
' parameter.
Imports Microsoft.Data.SqlClient

Namespace Silos.ServiceContractFile
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ServiceContractID As Integer?

        ''' <summary>
        ''' Builds a new one-parameter list on each read, so every caller receives its own list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim ParameterList As New List(Of SqlParameter)
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
                Return ParameterList
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim ParameterList As New List(Of SqlParameter)
                ParameterList.AddRange(SQLParameters)
                Return ParameterList
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal ServiceContractID As Integer?)
            Me.ServiceContractID = ServiceContractID
        End Sub

    End Class

End Namespace
