' Holds the client ID that keys one cached result and turns it into the stored procedure's input
' parameter. The item builds on the shared framework cache item, and API.Get both stores it and
' runs the query with it.
Imports GALROREN.Common.DAL.Framework.Mode
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetType_RepatAssetDecisionInProgress

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"

    Public Property ClientID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            ' The list is rebuilt on each read, so Parameters and the command's parameter
            ' collection receive separate lists.
            Dim result As New List(Of SqlParameter)

            result.Add(CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

            Return result
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim result As New List(Of SqlParameter)

            result.AddRange(SQLParameters)

            Return result

        End Get
    End Property

#End Region


    Public Sub New()

    End Sub

    Public Sub New(ClientID As Integer?)
        Me.ClientID = ClientID
    End Sub


End Class

End Namespace
