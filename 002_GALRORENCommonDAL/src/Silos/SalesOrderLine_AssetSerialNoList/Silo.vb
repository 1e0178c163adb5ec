' Defines the cache entry and the result column names for the sales order line asset serial number
' list. CacheItem extends the framework cache item with an AssetSerialNo key and builds the
' procedure parameters from that key each time they are read. Fields holds the column names of the
' returned table, and CacheExpiry declares no members.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_AssetSerialNoList

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem


        ''' <summary>
        ''' The cache key: Get compares it to decide whether an entry can be reused, and it is the
        ''' only value sent to the procedure.
        ''' </summary>
        Public Property AssetSerialNo As String

        ''' <summary>
        ''' Builds a new list on every read, so it always reflects the current AssetSerialNo and
        ''' callers cannot alter a shared list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo)}
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the same single parameter as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim List As New List(Of SqlParameter)
                List.AddRange(SQLParameters)
                Return List
            End Get
        End Property

        ''' <summary>
        ''' Leaves AssetSerialNo as Nothing, which is then passed as-is to CreateParameter.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal AssetSerialNo As String)
            Me.AssetSerialNo = AssetSerialNo
        End Sub

    End Class

    ''' <summary>
    ''' Column names of the returned table, declared as public variables rather than constants, so
    ''' they can be reassigned at run time.
    ''' </summary>
    Public Module Fields
        Public ASSETID As String = "ASSETID"
        Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public HASASSETID As String = "HASASSETID"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public ORIGINALASSETMODELNAME As String = "ORIGINALASSETMODELNAME"
        Public ORIGINALASSETTYPENAME As String = "ORIGINALASSETTYPENAME"
        Public ORIGINALMANUFACTURERNAME As String = "ORIGINALMANUFACTURERNAME"
        Public ORIGINALMANUFACTUREYEAR As String = "ORIGINALMANUFACTUREYEAR"
        Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public ORIGINALSERVICECONTRACTFULLNAME As String = "ORIGINALSERVICECONTRACTFULLNAME"
        Public SERVICECONTRACTFULLNAME As String = "SERVICECONTRACTFULLNAME"
        Public CHECKEDINDATE As String = "CHECKEDINDATE"
        Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"
    End Module

End Namespace
