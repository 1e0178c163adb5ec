' Defines the cache item for the by-asset query and the result column names. CacheItem adds the
' AssetID criterion to the framework base item and turns it into the stored-procedure parameter
' that API.Get sends. The base class carries the table, expiry, limits and logging state that
' API.Get sets and reads. Fields exposes each column name as a string.
Imports Microsoft.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Data

Imports GALROREN.Common.DAL.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Enums.ColumnLookups.SalesOrderLine_ByAssetID

Namespace Silos.SalesOrderLine_ByAssetID

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Sub New()


        End Sub

        ''' <summary>
        ''' API.Get builds its criteria item with this constructor; the value serves both as the key
        ''' compared with cached items and as the procedure argument.
        ''' </summary>
        Public Sub New(AssetID? As Integer)
            Me.AssetID = AssetID
        End Sub

#Region "Properties"
        Public Property AssetID As Integer?

#End Region

#Region " Methods "
        ''' <summary>
        ''' Creates a new list and a new parameter on each read, so each command gets instances not
        ''' held elsewhere; the parameter is sent by name, so it has to match the procedure's
        ''' parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                        CreateParameter(
                            "AssetID",
                            Int,
                            ParameterDirection.Input,
                            AssetID
                        )
                    }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same single parameter, built from a fresh read of
        ''' SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim linqSQLParameters As New List(Of SqlParameter)
                linqSQLParameters.AddRange(SQLParameters)
                Return linqSQLParameters
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Column names are Public fields, not constants, so they can be reassigned at runtime and
    ''' cannot be used where a constant is required.
    ''' </summary>
    Public Module Fields

        Public ASSETID As String = "ASSETID"
        Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
        Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public HASDISPATCHORDERID As String = "HASDISPATCHORDERID"
        Public DISPATCHORDERNOTEXT As String = "DISPATCHORDERNOTEXT"
        Public NOOFCAPS As String = "NOOFCAPS"
        Public SALESORDERTYPENAME As String = "SALESORDERTYPENAME"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public ISINSTOCK As String = "ISINSTOCK"
        Public HASTRANSFERFROMSALESORDERID As String = "HASTRANSFERFROMSALESORDERID"
        Public ISLAST As String = "ISLAST"
        Public ASSETINSTANCEID As String = "ASSETINSTANCEID"
        Public RETURNREASONNAME As String = "RETURNREASONNAME"
        Public TRACKINGCODE As String = "TRACKINGCODE"

    End Module

End Namespace
