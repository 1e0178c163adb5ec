' Holds the filter values and the loaded result table for one stored-procedure query, and can
' narrow an already loaded result in memory. The constructor sets thirteen filter properties, and
' SQLParameters turns them into input parameters for the database call. ApplyLinq builds a new
' item with the same cache identity and metadata, swaps in six new filter values, and fills its
' MasterData with the matching rows of this item's MasterData. The Fields module supplies the
' column names that filter reads, so they must match the columns of the loaded table.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_IsCheckedInServiceContractReq
''' <summary>
''' The date range, asset type, consignment client, manufacture-year range and stock cage location
''' act only through the SQL parameters. The other six filters can also be re-applied in memory by
''' ApplyLinq.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Core"

    ''' <summary>
    ''' Leaves every filter property at Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copies each argument into the matching property without checks. ApplyLinq clones an item
    ''' through this argument order, so adding a filter means extending both this signature and that
    ''' call.
    ''' </summary>
    Public Sub New(CheckedInDateFrom As Date?, CheckedInDateTo As Date?, AssetModelID As Integer?, AssetSerialNo As String, AssetTypeID As Integer?, BadgeClientID As Integer?, ConsignmentClientID As Integer?,
                   LabelClientID As Integer?, ManufacturerID As Integer?, ManufactureYearFrom As Integer?, ManufactureYearTo As Integer?, StockCageStockLocationName As String, ReturnReasonID As Integer?)

        Me.CheckedInDateFrom = CheckedInDateFrom
        Me.CheckedInDateTo = CheckedInDateTo
        Me.AssetModelID = AssetModelID
        Me.AssetSerialNo = AssetSerialNo
        Me.AssetTypeID = AssetTypeID
        Me.BadgeClientID = BadgeClientID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.LabelClientID = LabelClientID
        Me.ManufacturerID = ManufacturerID
        Me.ManufactureYearFrom = ManufactureYearFrom
        Me.ManufactureYearTo = ManufactureYearTo
        Me.StockCageStockLocationName = StockCageStockLocationName
        Me.ReturnReasonID = ReturnReasonID

    End Sub

#End Region

#Region "Parameters"

    Public Property CheckedInDateFrom As Date?
    Public Property CheckedInDateTo As Date?
    Public Property AssetModelID As Integer?
    Public Property AssetSerialNo As String
    Public Property AssetTypeID As Integer?
    Public Property BadgeClientID As Integer?
    Public Property ConsignmentClientID As Integer?
    Public Property LabelClientID As Integer?
    Public Property ManufacturerID As Integer?
    Public Property ManufactureYearFrom As Integer?
    Public Property ManufactureYearTo As Integer?
    Public Property StockCageStockLocationName As String
    Public Property ReturnReasonID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, with one input parameter per filter property, named like the
    ''' property. A filter left at Nothing is still passed to CreateParameter.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                                            ParameterHelper.CreateParameter("CheckedInDateFrom", SqlDbType.Date, ParameterDirection.Input, CheckedInDateFrom),
                                            ParameterHelper.CreateParameter("CheckedInDateTo", SqlDbType.Date, ParameterDirection.Input, CheckedInDateTo),
                                            ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                                            ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                                            ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                                            ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID),
                                            ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                                            ParameterHelper.CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID),
                                            ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
                                            ParameterHelper.CreateParameter("ManufactureYearFrom", SqlDbType.Int, ParameterDirection.Input, ManufactureYearFrom),
                                            ParameterHelper.CreateParameter("ManufactureYearTo", SqlDbType.Int, ParameterDirection.Input, ManufactureYearTo),
                                            ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName),
                                            ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID)
                                                                                        }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameter objects, so adding to it or removing from
    ''' it leaves SQLParameters untouched. ApplyLinq reads it only to decide whether to filter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim P As New List(Of SqlParameter)
            P.AddRange(SQLParameters)
            Return P
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Derives a narrower item without a database call. Each argument replaces its filter, and
    ''' Nothing means that column is not filtered. For example, ApplyLinq(Nothing, "ab12", Nothing,
    ''' 5, Nothing, Nothing) keeps rows whose ASSETSERIALNO upper-cases to "AB12" and whose
    ''' LABELCLIENTID is 5.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Integer?, AssetSerialNo As String, BadgeClientID As Integer?, LabelClientID As Integer?, ManufacturerID As Integer?, ReturnReasonID As Integer?) As CacheItem
        ' Starts from a full copy of this item's filters, so the SQL-only filters carry over into
        ' the derived item's SQLParameters.
        Dim IC As New CacheItem(Me.CheckedInDateFrom, Me.CheckedInDateTo, Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.BadgeClientID, Me.ConsignmentClientID, Me.LabelClientID, Me.ManufacturerID, Me.ManufactureYearFrom, Me.ManufactureYearTo, Me.StockCageStockLocationName, Me.ReturnReasonID)

        IC.AssetModelID = AssetModelID
        IC.AssetSerialNo = AssetSerialNo
        IC.BadgeClientID = BadgeClientID
        IC.LabelClientID = LabelClientID
        IC.ManufacturerID = ManufacturerID
        IC.ReturnReasonID = ReturnReasonID

        ' Copies the cache identity and metadata, so the derived item reports the same ID, expiry,
        ' procedure, root names and max-rows state as its source.
        IC.CacheItemID = Me.CacheItemID
        IC.CacheExpiryMins = Me.CacheExpiryMins
        IC.ExpiryDateTime = Me.ExpiryDateTime
        IC.ProcName = Me.ProcName
        IC.RootName = Me.RootName
        IC.RootDisplayName = Me.RootDisplayName
        IC.IsMaxRows = Me.IsMaxRows

        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim dr As IEnumerable(Of DataRow)

            Try
                ' Each condition passes when its argument is Nothing; otherwise the row's column
                ' must equal it. Appending an empty string turns a null serial cell into text
                ' before ToUpper, and upper-casing both sides makes the match ignore letter case.
                ' ToList runs the query inside the Try.
                dr = (From row In MasterData
                     Where
                     (AssetModelID Is Nothing OrElse (AssetModelID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = AssetModelID)) _
                     AndAlso
                     (AssetSerialNo Is Nothing OrElse (AssetSerialNo IsNot Nothing AndAlso (row.Field(Of String)(Fields.ASSETSERIALNO) & "").ToUpper = AssetSerialNo.ToUpper)) _
                     AndAlso
                     (BadgeClientID Is Nothing OrElse (BadgeClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.BADGECLIENTID) = BadgeClientID)) _
                     AndAlso
                     (LabelClientID Is Nothing OrElse (LabelClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.LABELCLIENTID) = LabelClientID)) _
                     AndAlso
                     (ManufacturerID Is Nothing OrElse (ManufacturerID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MANUFACTURERID) = ManufacturerID)) _
                     AndAlso
                     (ReturnReasonID Is Nothing OrElse (ReturnReasonID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.RETURNREASONID) = ReturnReasonID))
                     Select row).ToList()

            Catch ex As Exception
                ' Wraps any failure, such as a Fields name missing from the table, with the silo
                ' name and keeps the cause as the inner exception.
                Throw New Exception("Linq filtering exception for SalesOrderLine_IsCheckedInServiceContractReq", ex)
            End Try

            ' The query has already run inside the Try; Count and the copy read the list. CopyToDataTable throws
            ' on an empty sequence, hence this check.
            If Not dr Is Nothing AndAlso dr.Count > 0 Then
                ' Builds a new table from the matched rows rather than sharing this item's table.
                IC.MasterData = dr.CopyToDataTable
            Else
                ' With no matches, Clone gives an empty table with the same columns, so callers
                ' still get the schema.
                IC.MasterData = MasterData.Clone
            End If

        Else
            ' Copies both structure and rows, so the two items never share one table.
            IC.MasterData = MasterData.Copy
        End If

        Return IC

    End Function

End Class
End Namespace

Namespace Silos.SalesOrderLine_IsCheckedInServiceContractReq
''' <summary>
''' Column names of the loaded table. ApplyLinq reads six of them, and each must name an existing
''' column or Field throws.
''' </summary>
Public Module Fields
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public BADGECLIENTID As String = "BADGECLIENTID"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public CHECKEDINDATE As String = "CHECKEDINDATE"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public ISSELECTED As String = "ISSELECTED"
    Public LABELCLIENTID As String = "LABELCLIENTID"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
    Public MANUFACTUREYEARFROM As String = "MANUFACTUREYEARFROM"
    Public MANUFACTUREYEARTO As String = "MANUFACTUREYEARTO"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
    Public RETURNREASONID As String = "RETURNREASONID"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"
End Module
End Namespace
