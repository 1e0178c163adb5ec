' Defines the request-and-result item for the order-processing silo and the column names of its
' result set. The item carries the optional AssetID, which SQLParameters turns into the
' procedure's single input parameter each time it is read. Fields holds the column-name strings
' callers use to read rows of the returned table.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Parameters
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace Silos.Asset_DispatchOrderProcessing
Public Class CacheItem : Inherits Framework.CacheItem

    Public Property AssetID As Integer?

#Region "Parameters"
    ''' <summary>
    ''' Built anew on every read from the current AssetID; a Nothing ID is handed to CreateParameter
    ''' as it stands.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        'Master Parameter List for: usp_GetAsset_DispatchOrderProcessing
        Get
            Return New List(Of SqlParameter) From {
                CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns only a copy of SQLParameters, since no linq-only values are added for this silo.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        'additional Parameters/Properties that are only used in the linq process (and not passed to the sSQL Proc)
        '[do not include parameters already in SQLParameters]
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
#End Region

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Used by API.Get, so the requested ID is both the cache lookup key and the procedure
    ''' argument.
    ''' </summary>
    Public Sub New(AssetID As Integer?)
        Me.AssetID = AssetID
    End Sub

End Class

''' <summary>
''' Upper-case column names expected in the procedure's result rows.
''' </summary>
Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public DISPATCHORDERNOTEXT As String = "DISPATCHORDERNOTEXT"
    Public HASCHECKINPHOTO As String = "HASCHECKINPHOTO"
    Public ISASSETDISPATCHORDERAVAILABLETOPROCESS As String = "ISASSETDISPATCHORDERAVAILABLETOPROCESS"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SERVICECONTRACTFULLNAME As String = "SERVICECONTRACTFULLNAME"
    Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public PARENTSTOCKLOCATIONFULLNAME As String = "PARENTSTOCKLOCATIONFULLNAME"
    Public WORKFLOWTYPETRAFFICLIGHTID As String = "WORKFLOWTYPETRAFFICLIGHTID"
    Public ISDISPATCHLAYER As String = "ISDISPATCHLAYER"
    Public STOCKLOCATIONFULLNAME As String = "STOCKLOCATIONFULLNAME"
    Public ISGASREGULATOR As String = "ISGASREGULATOR"
End Module
End Namespace
