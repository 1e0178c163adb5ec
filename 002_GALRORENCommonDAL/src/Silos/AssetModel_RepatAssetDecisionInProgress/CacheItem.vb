' Holds the two optional filters of the RepatAssetDecisionInProgress query on top of the framework
' cache item. Each time SQLParameters is read, it turns the filters into new Int input parameters
' named AssetTypeID and ClientID. API.Get uses these properties both to run the procedure and to
' match cached entries.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.AssetModel_RepatAssetDecisionInProgress
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem


    Public Property AssetTypeID As Integer?
    Public Property ClientID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                {ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID)},
                {ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)}
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim linqParams As New List(Of SqlParameter)
            linqParams.AddRange(SQLParameters)
            Return linqParams
        End Get
    End Property


    Public Sub New()

    End Sub

    Public Sub New(AssetTypeID As Integer?,
                   ClientID As Integer?)
        Me.AssetTypeID = AssetTypeID
        Me.ClientID = ClientID

    End Sub

End Class
End Namespace
