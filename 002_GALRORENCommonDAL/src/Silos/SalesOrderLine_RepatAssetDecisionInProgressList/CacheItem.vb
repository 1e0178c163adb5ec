Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_RepatAssetDecisionInProgressList

    ''' <summary>
    ''' Cache entry for one filter set of the repatriation decision-in-progress list.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' Seven filters. Each is both a key that API.Get matches against incoming requests and the
        ''' value of the procedure parameter with the same name.
        ''' </summary>
        Public Property AssetModelID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ClientID As Integer?
        Public Property RepatAssetActionTextID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property OwnerClientID As Integer?
        Public Property SalesOrderID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Each read returns a fresh list of seven Int input parameters in declaration order, from
        ''' AssetModelID through SalesOrderID. Filters still at Nothing are passed along too.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID),
                    ParameterHelper.CreateParameter("RepatAssetActionTextID", SqlDbType.Int, ParameterDirection.Input, Me.RepatAssetActionTextID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                    ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, Me.OwnerClientID),
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Copies the current SQLParameters into a new list, so changes to the returned list do not
        ''' affect another caller's list.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' All filters start as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Arguments are stored one to one, in the same order as the API.Get signature. The base
        ''' class's parameterless constructor runs first, implicitly.
        ''' </summary>
        Public Sub New(AssetModelID As Integer?, AssetTypeID As Integer?, ClientID As Integer?, RepatAssetActionTextID As Integer?, ConsignmentClientID As Integer?, OwnerClientID As Integer?, SalesOrderID As Integer?)
            Me.AssetModelID = AssetModelID
            Me.AssetTypeID = AssetTypeID
            Me.ClientID = ClientID
            Me.RepatAssetActionTextID = RepatAssetActionTextID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.OwnerClientID = OwnerClientID
            Me.SalesOrderID = SalesOrderID
        End Sub

#End Region

    End Class

End Namespace
