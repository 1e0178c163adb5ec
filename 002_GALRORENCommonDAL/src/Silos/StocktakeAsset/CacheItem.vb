' Holds the key for a single stocktake asset lookup, which is one nullable asset ID. It turns that
' key into the one input SQL parameter for the query and names the result columns as string
' fields. Both parameter lists are built again on every read, so callers never share parameter
' objects between commands.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.StocktakeAsset

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Nothing is allowed here and is passed as the parameter value unchanged, so any handling
        ''' of a missing ID happens in ParameterHelper or the query itself.
        ''' </summary>
        Public Property StocktakeAssetID As Integer?

        ''' <summary>
        ''' A new list and a new SqlParameter are made on each access, because ADO.NET lets one
        ''' SqlParameter belong to only one SqlParameterCollection at a time.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("StocktakeAssetID", SqlDbType.Int, ParameterDirection.Input, StocktakeAssetID)
                }
            End Get
        End Property

        ''' <summary>
        ''' This is a fresh copy of SQLParameters with no extra filter entries, so it always holds
        ''' exactly one parameter, StocktakeAssetID.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
                _LinqParameters.AddRange(SQLParameters)
                Return _LinqParameters
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The ID passed in becomes the whole key, and no other members are set here.
        ''' </summary>
        Public Sub New(StocktakeAssetID As Integer?)

            Me.StocktakeAssetID = StocktakeAssetID

        End Sub

    End Class

    ''' <summary>
    ''' Column names for reading result rows, each equal to its own name. They are Public fields
    ''' rather than Const values, so code can assign to them at run time.
    ''' </summary>
    Public Module Fields
        Public ASSETID As String = "ASSETID"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETSTATUSID As String = "ASSETSTATUSID"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public BADGECLIENTID As String = "BADGECLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public HASMODULESERIALNO As String = "HASMODULESERIALNO"
        Public ISASSETMODELREQ As String = "ISASSETMODELREQ"
        Public ISBADGECLIENTREQ As String = "ISBADGECLIENTREQ"
        Public ISCOMPOSITEMODULESERIALNOREQ As String = "ISCOMPOSITEMODULESERIALNOREQ"
        Public ISLABELCLIENTREQ As String = "ISLABELCLIENTREQ"
        Public ISMANUFACTURERSERIALNOREQ As String = "ISMANUFACTURERSERIALNOREQ"
        Public ISMODULESERIALNOREQ As String = "ISMODULESERIALNOREQ"
        Public LABELCLIENTID As String = "LABELCLIENTID"
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public MODELGROUPNAME As String = "MODELGROUPNAME"
        Public MODULESERIALNO As String = "MODULESERIALNO"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public STOCKTAKEASSETID As String = "STOCKTAKEASSETID"
        Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public ASSETSTATUSTRAFFICLIGHTID As String = "ASSETSTATUSTRAFFICLIGHTID"
        Public STOCKTAKEITEMSTATUSID As String = "STOCKTAKEITEMSTATUSID"
        Public STOCKTAKEITEMSTATUSTRAFFICLIGHTID As String = "STOCKTAKEITEMSTATUSTRAFFICLIGHTID"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public FILEREFID As String = "FILEREFID"
        Public ISALLFOUNDINASSETAUDIT As String = "ISALLFOUNDINASSETAUDIT"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
        Public RETURNREASONNAME As String = "RETURNREASONNAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public DISPATCHORDERAVAILABLETOPROCESSBYUID As String = "DISPATCHORDERAVAILABLETOPROCESSBYUID"
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
        Public ISALLINVALIDASSET As String = "ISALLINVALIDASSET"
        Public ISDISPATCHPALLETASSETWITHRESORT As String = "ISDISPATCHPALLETASSETWITHRESORT"
        Public ISGASREGULATOR As String = "ISGASREGULATOR"
    End Module

End Namespace
