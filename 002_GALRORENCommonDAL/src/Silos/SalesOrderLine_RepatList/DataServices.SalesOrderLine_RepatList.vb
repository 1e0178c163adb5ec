' Caches one filtered result table together with the filter values that produced it. SQLParameters
' turns those values into input parameters for a database call. ApplyLinq derives a new item from
' an already loaded table by filtering its rows in memory, so no second query is needed. The new
' item keeps this item's destruction date range and its inherited cache settings, and replaces the
' other nine filters with the values passed in. Fields supplies the column names that the filter
' reads from each row.
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_RepatList


    ''' <summary>
    ''' Adds eleven nullable filter values to the inherited cache item. A property left as Nothing
    ''' means that filter is not applied in ApplyLinq.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        Public Property CompositeOwnerClientID As Integer?
        Public Property LocationID As Integer?
        Public Property RepatAssetStatusID As Integer?
        Public Property SalesOrderID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property ModelGroupID As Integer?
        Public Property ReturnReasonID As Integer?
        Public Property DestructionApprovedFromDate As Date?
        Public Property DestructionApprovedToDate As Date?

        ''' <summary>
        ''' Builds a new list on each read, always with eleven entries in a fixed order. Each
        ''' parameter is named after its property, and null values are passed to CreateParameter
        ''' unchanged. The two date filters are typed as Date, so any time part is not part of the
        ''' parameter type.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("RepatAssetStatusID", SqlDbType.Int, ParameterDirection.Input, RepatAssetStatusID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("DestructionApprovedFromDate", SqlDbType.Date, ParameterDirection.Input, DestructionApprovedFromDate))
                params.Add(DAL.Helpers.ParameterHelper.CreateParameter("DestructionApprovedToDate", SqlDbType.Date, ParameterDirection.Input, DestructionApprovedToDate))
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list that holds the same parameter objects as SQLParameters, so adding to
        ''' or removing from it does not change the item. ApplyLinq reads it only to decide whether
        ''' to filter or copy.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Lets a caller create an empty item and set the properties one by one.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets only the filter values. The inherited cache settings are left for the caller to
        ''' set, as ApplyLinq does straight after calling it.
        ''' </summary>
        Public Sub New(AssetSerialNo As String,
                       AssetTypeID As Integer?,
                       CompositeOwnerClientID As Integer?,
                       LocationID As Integer?,
                       RepatAssetStatusID As Integer?,
                       SalesOrderID As Integer?,
                       ConsignmentClientID As Integer?,
                       ModelGroupID As Integer?,
                       ReturnReasonID As Integer?,
                       DestructionApprovedFromDate As Date?,
                       DestructionApprovedToDate As Date?)

            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.CompositeOwnerClientID = CompositeOwnerClientID
            Me.LocationID = LocationID
            Me.RepatAssetStatusID = RepatAssetStatusID
            Me.SalesOrderID = SalesOrderID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ModelGroupID = ModelGroupID
            Me.ReturnReasonID = ReturnReasonID
            Me.DestructionApprovedFromDate = DestructionApprovedFromDate
            Me.DestructionApprovedToDate = DestructionApprovedToDate

        End Sub

        ''' <summary>
        ''' Takes no date arguments, so the derived item always inherits this item's destruction
        ''' date range. The rows are not filtered on dates here.
        ''' </summary>
        Public Function ApplyLinq(AssetSerialNo As String,
                                  AssetTypeID As Integer?,
                                  CompositeOwnerClientID As Integer?,
                                  LocationID As Integer?,
                                  RepatAssetStatusID As Integer?,
                                  SalesOrderID As Integer?,
                                  ConsignmentClientID As Integer?,
                                  ModelGroupID As Integer?,
                                  ReturnReasonID As Integer?) As CacheItem

            ' Starting from a copy of Me carries the two dates over. The nine assignments below
            ' then replace the other filters outright rather than merging them. For example, if Me
            ' has AssetTypeID = 5 and this is called with AssetTypeID = Nothing, the new item has
            ' no type filter and keeps rows of every type.
            Dim ci As New CacheItem(Me.AssetSerialNo,
                                    Me.AssetTypeID,
                                    Me.CompositeOwnerClientID,
                                    Me.LocationID,
                                    Me.RepatAssetStatusID,
                                    Me.SalesOrderID,
                                    Me.ConsignmentClientID,
                                    Me.ModelGroupID,
                                    Me.ReturnReasonID,
                                    Me.DestructionApprovedFromDate,
                                    Me.DestructionApprovedToDate)

            ci.AssetSerialNo = AssetSerialNo
            ci.AssetTypeID = AssetTypeID
            ci.CompositeOwnerClientID = CompositeOwnerClientID
            ci.LocationID = LocationID
            ci.RepatAssetStatusID = RepatAssetStatusID
            ci.SalesOrderID = SalesOrderID
            ci.ConsignmentClientID = ConsignmentClientID
            ci.ModelGroupID = ModelGroupID
            ci.ReturnReasonID = ReturnReasonID

            ' Copies the inherited settings unchanged, so the derived item differs from Me only in
            ' its filter values and its data.
            ci.CacheItemID = CacheItemID
            ci.CacheExpiryMins = CacheExpiryMins
            ci.ExpiryDateTime = ExpiryDateTime
            ci.ProcName = ProcName
            ci.RootName = RootName
            ci.RootDisplayName = RootDisplayName
            ci.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                ' Declared outside the Try so the result can still be read after the block ends.
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query here, so rows are read inside the Try, not when
                    ' rows.Count or CopyToDataTable reads it below. The serial number match ignores case
                    ' through ToUpper, and a null serial in a row is read as "". For the integer
                    ' columns, a set filter never matches a row whose column is null, because the
                    ' nullable comparison gives Nothing rather than True.
                    rows = (From row As DataRow In MasterData
                            Where (ci.AssetSerialNo Is Nothing OrElse (If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = ci.AssetSerialNo.ToUpper)) _
                            AndAlso (If(ci.AssetTypeID Is Nothing, True, ci.AssetTypeID Is Nothing = False AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = ci.AssetTypeID)) _
                            AndAlso (If(ci.CompositeOwnerClientID Is Nothing, True, ci.CompositeOwnerClientID Is Nothing = False AndAlso row.Field(Of Integer?)(Fields.COMPOSITEOWNERCLIENTID) = ci.CompositeOwnerClientID)) _
                            AndAlso (If(ci.LocationID Is Nothing, True, ci.LocationID Is Nothing = False AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = ci.LocationID)) _
                            AndAlso (If(ci.RepatAssetStatusID Is Nothing, True, ci.RepatAssetStatusID Is Nothing = False AndAlso row.Field(Of Integer?)(Fields.REPATASSETSTATUSID) = ci.RepatAssetStatusID)) _
                            AndAlso (If(ci.SalesOrderID Is Nothing, True, ci.SalesOrderID Is Nothing = False AndAlso row.Field(Of Integer?)(Fields.SALESORDERID) = ci.SalesOrderID)) _
                            AndAlso (If(ci.ConsignmentClientID Is Nothing, True, ci.ConsignmentClientID Is Nothing = False AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = ci.ConsignmentClientID)) _
                            AndAlso (If(ci.ModelGroupID Is Nothing, True, ci.ModelGroupID Is Nothing = False AndAlso row.Field(Of Integer?)(Fields.MODELGROUPID) = ci.ModelGroupID)) _
                            AndAlso (If(ci.ReturnReasonID Is Nothing, True, ci.ReturnReasonID Is Nothing = False AndAlso row.Field(Of Integer?)(Fields.RETURNREASONID) = ci.ReturnReasonID))
                            Select row).ToList()
                Catch ex As Exception
                    ' Wraps any failure with the list name added, and keeps the original exception
                    ' as the InnerException.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_RepatList", ex)
                End Try
                ' CopyToDataTable throws when given no rows, so an empty match has to take the
                ' Clone branch instead.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' Builds a new table from the matched rows. The new item does not share a
                    ' table with Me.
                    ci.MasterData = rows.CopyToDataTable()
                Else
                    ' Clone copies the columns but no rows, so an empty result still has the same
                    ' schema for callers that read columns by name.
                    ci.MasterData = MasterData.Clone
                End If
            Else
                ' Copy copies both the schema and all rows, so later changes to either item's
                ' table do not affect the other.
                ci.MasterData = MasterData.Copy
            End If

            Return ci

        End Function


    End Class

    ''' <summary>
    ''' Holds the column names used as keys into the cached rows. ApplyLinq reads nine of them, one
    ''' for the serial number and one for each integer filter. The names must match the columns of
    ''' the loaded table exactly, or row.Field fails for that column.
    ''' </summary>
    Public Module Fields
        Public ASSETID As String = "ASSETID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
        Public COMPOSITEOWNERCLIENTID As String = "COMPOSITEOWNERCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public MODULESERIALNO As String = "MODULESERIALNO"
        Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
        Public REPATASSETSTATUSID As String = "REPATASSETSTATUSID"
        Public REPATASSETSTATUSNAME As String = "REPATASSETSTATUSNAME"
        Public REPATSUGGESTEDOWNEREMAILSENTDATETIME As String = "REPATSUGGESTEDOWNEREMAILSENTDATETIME"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public DESTRUCTIONAPPROVEDDATETIME As String = "DESTRUCTIONAPPROVEDDATETIME"
        Public DISPATCHAPPROVEDDATETIME As String = "DISPATCHAPPROVEDDATETIME"
        Public REPATALLOWNEREMAILSENTDATETIME As String = "REPATALLOWNEREMAILSENTDATETIME"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public HASDISPATCHORDERID As String = "HASDISPATCHORDERID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public MODELGROUPID As String = "MODELGROUPID"
        Public MODELGROUPNAME As String = "MODELGROUPNAME"
        Public RETURNREASONID As String = "RETURNREASONID"
        Public RETURNREASONNAME As String = "RETURNREASONNAME"
        Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
        Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    End Module

End Namespace
