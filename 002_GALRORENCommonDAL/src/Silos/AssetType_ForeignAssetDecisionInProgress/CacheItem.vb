Imports Microsoft.Data

Namespace Silos.AssetType_ForeignAssetDecisionInProgress

    ''' <summary>
    ''' Cache entry for the foreign-asset-decision query, keyed by one nullable ClientID. API.Get
    ''' creates one per call, matches cached entries on ClientID, and sends SQLParameters to the
    ''' stored procedure.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property ClientID As Integer?

        ''' <summary>
        ''' A new parameter list is returned on each read, so Get can assign one copy to Parameters
        ''' and add another to the command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)

                Return params
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ClientID As Integer?)
            Me.ClientID = ClientID
        End Sub

    End Class

End Namespace
