Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace Silos.SalesOrderLine_ProcessingDestructionList
''' <summary>
''' One cached destruction-list result. It keeps all seven filters so that the API can decide
''' whether a later request may reuse it.
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property DateFrom As Date? = Nothing
    Public Property DateTo As Date? = Nothing
    Public Property AssetModelID As Integer? = Nothing
    Public Property AssetTypeID As Integer? = Nothing
    Public Property ConsignmentClientID As Integer? = Nothing
    Public Property ServiceContractID As Integer? = Nothing
    Public Property ServiceTypeID As Integer? = Nothing


    ''' <summary>
    ''' Return List of sql parameters (Excluding Top Rows/GetData params) 
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list is built on every read because an SqlParameter cannot sit in two
            ' commands' collections. For a stored procedure the names must match the procedure's
            ' parameters.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("DateFrom", SqlDbType.DateTime, ParameterDirection.Input, DateFrom),
                ParameterHelper.CreateParameter("DateTo", SqlDbType.DateTime, ParameterDirection.Input, DateTo),
                ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Currently the same parameters as SQLParameters, returned in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
        'needed for deserialization
    End Sub


    ''' <summary>
    ''' The five Integer? arguments share one type, so passing them in the wrong order still
    ''' compiles. The order here must match the call in API.Get.
    ''' </summary>
    Public Sub New(ByVal DateFrom? As Date, ByVal DateTo? As Date, ByVal AssetModelID? As Integer, ByVal AssetTypeID? As Integer, ByVal ConsignmentClientID? As Integer, ByVal ServiceContractID? As Integer, ByVal ServiceTypeID? As Integer)
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.ServiceContractID = ServiceContractID
        Me.ServiceTypeID = ServiceTypeID
    End Sub

End Class
End Namespace
