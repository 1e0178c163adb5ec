' Cache entry for this query: it holds the two nullable filter keys and turns them into
' stored-procedure parameters. The cached table, the expiry and the status come from the inherited
' framework item.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetModel_ForeignAssetDecisionInProgress
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property AssetTypeID As Integer?
        Public Property ClientID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' Builds a new list of new parameter objects on every read, so each command gets
                ' its own; keys that are Nothing are passed to CreateParameter as they are.
                Dim params As New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
                }
                Return params
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                ' The same two parameters as SQLParameters, placed in a separate list.
                Dim returnItem As New List(Of SqlClient.SqlParameter)
                returnItem.AddRange(SQLParameters)
                Return returnItem
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(AssetTypeID As Integer?, ClientID As Integer?)
            Me.AssetTypeID = AssetTypeID
            Me.ClientID = ClientID
        End Sub

    End Class
End Namespace
