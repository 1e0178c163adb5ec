Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetPendingList

    ''' <summary>
    ''' Cache entry for one filter set of the foreign asset pending list.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' The six filters make up the cache key that API.Get compares and are sent to the
        ''' procedure unchanged, Nothing included.
        ''' </summary>
        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property LocationID As Integer?
        Public Property SalesOrderID As Integer?
        Public Property ForeignAssetStatusID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Built new on each read, in the procedure's parameter order; the serial number goes as
        ''' VarChar and the IDs as Int.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, Me.AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderID),
                    ParameterHelper.CreateParameter("ForeignAssetStatusID", SqlDbType.Int, ParameterDirection.Input, Me.ForeignAssetStatusID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list with the same entries as SQLParameters.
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
        ''' Every filter stays Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' API.Get uses this to capture the requested filters before the cache lookup.
        ''' </summary>
        Public Sub New(AssetSerialNo As String, AssetTypeID As Integer?, ConsignmentClientID As Integer?, LocationID As Integer?, SalesOrderID As Integer?, ForeignAssetStatusID As Integer?)
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.LocationID = LocationID
            Me.SalesOrderID = SalesOrderID
            Me.ForeignAssetStatusID = ForeignAssetStatusID
        End Sub

#End Region

    End Class

End Namespace
