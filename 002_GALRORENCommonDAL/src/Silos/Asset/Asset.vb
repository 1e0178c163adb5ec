' Defines the asset cache entry, keyed by an optional AssetID, and a module of upper-case name
' strings for asset data. The entry turns its key into stored-procedure parameters on demand,
' building a new list each time one is read.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper

Namespace Silos.Asset

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property AssetID As Integer?

    ''' <summary>
    ''' Each read builds a new list holding a new Int input parameter, so two callers never share a
    ''' SqlParameter object. A null AssetID is passed to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
                CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate copy of the SQLParameters list, which at present holds only the AssetID
    ''' parameter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim _Params As New List(Of SqlParameter)
            _Params.AddRange(SQLParameters)
            Return _Params
        End Get
    End Property

    Public Sub New()
        ' --- Empty for Serialisation! ---
    End Sub

    ''' <summary>
    ''' Stores the key that SQLParameters reads, so the parameter reflects AssetID as it is when the
    ''' property is read, not when the entry was built.
    ''' </summary>
    Public Sub New(AssetID As Integer?)
        Me.AssetID = AssetID
    End Sub

End Class

''' <summary>
''' These are Public fields, not Const, so any code can reassign them at runtime.
''' </summary>
Public Module Fields

    Public ASSETID As String = "ASSETID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERID As String = "SALESORDERID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public ASSETSTATUSID As String = "ASSETSTATUSID"
    Public SERVICECONTRACTFULLNAME As String = "SERVICECONTRACTFULLNAME"
    Public PROVISIONALSTATUSID As String = "PROVISIONALSTATUSID"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public WORKFLOWTYPETRAFFICLIGHTID As String = "WORKFLOWTYPETRAFFICLIGHTID"
    Public ISGASREGULATOR As String = "ISGASREGULATOR"

End Module

End Namespace
