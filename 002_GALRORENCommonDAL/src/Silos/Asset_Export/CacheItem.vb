Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Asset_Export

  ''' <summary>
  ''' Search criteria for the asset export, kept with the rows they returned. ApplyLinq builds a new
  ''' item by filtering those rows in memory.
  ''' </summary>
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Nothing in a nullable or string criterion means no filter on that field.
    ''' </summary>
    Public Property DeliveryFromDate As Nullable(Of Date)
    ''' <summary>
    ''' Like DeliveryFromDate, this is sent to the stored procedure as SqlDbType.Date, and ApplyLinq
    ''' copies it unchanged into the new item. Moving the date range therefore needs a new database
    ''' read, not an in-memory filter.
    ''' </summary>
    Public Property DeliveryToDate As Nullable(Of Date)
    ''' <summary>
    ''' In ApplyLinq the ASSETMODELID column is read as Nullable(Of Integer) and compared by
    ''' equality, so a value of 12 keeps only rows whose model column holds 12. Each of the other
    ''' integer criteria that ApplyLinq takes follows the same pattern against its own column in
    ''' Fields.
    ''' </summary>
    Public Property AssetModelID As Nullable(Of Integer)
    ''' <summary>
    ''' ApplyLinq matches this as a whole value after ToUpper on both sides, not as a prefix or
    ''' substring: a criterion of "ab12" keeps a row holding "AB12" but drops one holding "AB123". A
    ''' null column is first turned into an empty string, so ToUpper is never called on Nothing. It
    ''' is sent to SQL as VarChar.
    ''' </summary>
    Public Property AssetSerialNo As String
    Public Property AssetTypeID As Nullable(Of Integer)
    Public Property BadgeClientID As Nullable(Of Integer)
    Public Property ConsignmentClientID As Nullable(Of Integer)
    ''' <summary>
    ''' This and the other two Filter criteria, FilterServiceTypeID and FilterAssetMatchTypeID,
    ''' reach only the stored procedure as Int parameters. The Where clause in ApplyLinq has no term
    ''' for any of them, so cached rows cannot be regrouped by a different value without a new
    ''' query.
    ''' </summary>
    Public Property FilterAssetStatusID As Nullable(Of Integer)
    Public Property FilterServiceTypeID As Nullable(Of Integer)
    ''' <summary>
    ''' Boolean criteria have no unset state, so False means no filter.
    ''' </summary>
    Public Property IsInStorage As Boolean
    ''' <summary>
    ''' This flag is independent of IsInStorage rather than its opposite. With both flags True,
    ''' ApplyLinq keeps only rows where ISINSTORAGE and ISNOTINSTORAGE are both true. Because OrElse
    ''' short-circuits, a flag that is False never reads its column. A True flag reads the column as
    ''' a plain Boolean, so a DBNull there fails inside the Try and surfaces as the wrapped Linq
    ''' filtering exception.
    ''' </summary>
    Public Property IsNotInStorage As Boolean
    Public Property LabelClientID As Nullable(Of Integer)
    Public Property ManufacturerID As Nullable(Of Integer)
    ''' <summary>
    ''' ManufactureYear and HasNoManufactureYear are separate clauses joined by AndAlso. If both are
    ''' set in ApplyLinq, a row is kept only when it matches the year and also has
    ''' HASNOMANUFACTUREYEAR true.
    ''' </summary>
    Public Property ManufactureYear As Nullable(Of Integer)
    Public Property SalesOrderID As Nullable(Of Integer)
    Public Property ServiceContractID As Nullable(Of Integer)
    ''' <summary>
    ''' This is sent as Bit. ApplyLinq reads HASNOMANUFACTUREYEAR as a plain Boolean, and only while
    ''' this flag is True.
    ''' </summary>
    Public Property HasNoManufactureYear As Boolean
    Public Property CriticalFailureCategoryID As Nullable(Of Integer)
    ''' <summary>
    ''' Like the other location name criterion, this is compared in ApplyLinq as a whole string
    ''' after ToUpper, with a null column treated as an empty string.
    ''' </summary>
    Public Property InStockHandlingUnitStockLocationName As String
    Public Property InStockStockLocationStockLocationID As Nullable(Of Integer)
    Public Property LocationID As Nullable(Of Integer)
    Public Property FilterAssetMatchTypeID As Nullable(Of Integer)
    Public Property InStockStockLocationName As String
    ''' <summary>
    ''' Unlike the location name criteria, this is an Integer, so ApplyLinq matches it by numeric
    ''' equality rather than by case-insensitive text.
    ''' </summary>
    Public Property InStockStockLocationNo As Nullable(Of Integer)
    Public Property CompositeOwnerClientID As Nullable(Of Integer)
    Public Property ReturnReasonID As Nullable(Of Integer)
    Public Property ModelGroupID As Nullable(Of Integer)
    ''' <summary>
    ''' This is the last of the 28 criteria. A new criterion has to be added at the same position in
    ''' five places: the property list, SQLParameters, the constructor signature and body, and the
    ''' positional constructor call in ApplyLinq. If it can be filtered in memory, it also belongs
    ''' in ApplyLinq's arguments and its Where clause.
    ''' </summary>
    Public Property WorkflowTypeID As Nullable(Of Integer)


    ''' <summary>
    ''' Every criterion is sent on each call, whether set or not: 28 parameters, built anew on every
    ''' read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' The Bit parameters always carry True or False, so the procedure receives False for an
        ' unset flag. The nullable and string criteria are passed as they stand, Nothing included,
        ' and ParameterHelper decides how each one reaches SQL Server. Entries follow the order in
        ' which the properties are declared.
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate),
          ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate),
          ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
          ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
          ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
          ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID),
          ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
          ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID),
          ParameterHelper.CreateParameter("FilterServiceTypeID", SqlDbType.Int, ParameterDirection.Input, FilterServiceTypeID),
          ParameterHelper.CreateParameter("IsInStorage", SqlDbType.Bit, ParameterDirection.Input, IsInStorage),
          ParameterHelper.CreateParameter("IsNotInStorage", SqlDbType.Bit, ParameterDirection.Input, IsNotInStorage),
          ParameterHelper.CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID),
          ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
          ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, Me.ManufactureYear),
          ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
          ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
          ParameterHelper.CreateParameter("HasNoManufactureYear", SqlDbType.Bit, ParameterDirection.Input, HasNoManufactureYear),
          ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID),
          ParameterHelper.CreateParameter("InStockHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, InStockHandlingUnitStockLocationName),
          ParameterHelper.CreateParameter("InStockStockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, InStockStockLocationStockLocationID),
          ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
          ParameterHelper.CreateParameter("FilterAssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, FilterAssetMatchTypeID),
          ParameterHelper.CreateParameter("InStockStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, InStockStockLocationName),
          ParameterHelper.CreateParameter("InStockStockLocationNo", SqlDbType.Int, ParameterDirection.Input, InStockStockLocationNo),
          ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID),
          ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID),
          ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID),
          ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Each read builds a new list, as SQLParameters does, so a caller can change the returned list
    ''' without affecting later reads.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        ' The list starts from a fresh SQLParameters list, so it holds the same 28 entries in the
        ' same order and is never Nothing or empty.
        Dim _list As New List(Of SqlParameter)
        _list.AddRange(SQLParameters)
        Return _list
      End Get
    End Property


    ''' <summary>
    ''' Non-Linq constructor for serialization purposes
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Many parameters share a type, so swapping two of them still compiles. ApplyLinq calls this
    ''' constructor positionally and relies on this order.
    ''' </summary>
    Public Sub New(DeliveryFromDate As Nullable(Of Date), DeliveryToDate As Nullable(Of Date), AssetModelID As Nullable(Of Integer), AssetSerialNo As String, AssetTypeID As Nullable(Of Integer), BadgeClientID As Nullable(Of Integer), ConsignmentClientID As Nullable(Of Integer), FilterAssetStatusID As Nullable(Of Integer), FilterServiceTypeID As Nullable(Of Integer), IsInStorage As Boolean, IsNotInStorage As Boolean, LabelClientID As Nullable(Of Integer), ManufacturerID As Nullable(Of Integer), ManufactureYear As Nullable(Of Integer), SalesOrderID As Nullable(Of Integer), ServiceContractID As Nullable(Of Integer), HasNoManufactureYear As Boolean, CriticalFailureCategoryID As Nullable(Of Integer), InStockHandlingUnitStockLocationName As String, InStockStockLocationStockLocationID As Nullable(Of Integer), LocationID As Nullable(Of Integer), FilterAssetMatchTypeID As Nullable(Of Integer), InStockStockLocationName As String, InStockStockLocationNo As Nullable(Of Integer), CompositeOwnerClientID As Nullable(Of Integer), ReturnReasonID As Nullable(Of Integer), ModelGroupID As Nullable(Of Integer), WorkflowTypeID As Nullable(Of Integer))

      ' Me. is needed on every line because each parameter has the same name as the property it
      ' fills. Without it, the parameter would be assigned to itself and the property would keep
      ' its default.
      Me.DeliveryFromDate = DeliveryFromDate
      Me.DeliveryToDate = DeliveryToDate
      Me.AssetModelID = AssetModelID
      Me.AssetSerialNo = AssetSerialNo
      Me.AssetTypeID = AssetTypeID
      Me.BadgeClientID = BadgeClientID
      Me.ConsignmentClientID = ConsignmentClientID
      Me.FilterAssetStatusID = FilterAssetStatusID
      Me.FilterServiceTypeID = FilterServiceTypeID
      ' IsInStorage, IsNotInStorage and HasNoManufactureYear are the only Boolean parameters, at
      ' positions 10, 11 and 17. An item built here always has each of them set either on or off.
      Me.IsInStorage = IsInStorage
      Me.IsNotInStorage = IsNotInStorage
      Me.LabelClientID = LabelClientID
      Me.ManufacturerID = ManufacturerID
      Me.ManufactureYear = ManufactureYear
      Me.SalesOrderID = SalesOrderID
      Me.ServiceContractID = ServiceContractID
      Me.HasNoManufactureYear = HasNoManufactureYear
      Me.CriticalFailureCategoryID = CriticalFailureCategoryID
      Me.InStockHandlingUnitStockLocationName = InStockHandlingUnitStockLocationName
      Me.InStockStockLocationStockLocationID = InStockStockLocationStockLocationID
      Me.LocationID = LocationID
      Me.FilterAssetMatchTypeID = FilterAssetMatchTypeID
      Me.InStockStockLocationName = InStockStockLocationName
      Me.InStockStockLocationNo = InStockStockLocationNo
      Me.CompositeOwnerClientID = CompositeOwnerClientID
      Me.ReturnReasonID = ReturnReasonID
      Me.ModelGroupID = ModelGroupID
      Me.WorkflowTypeID = WorkflowTypeID
    End Sub


    ''' <summary>
    ''' Returns a new item and only reads from this one. This item's criteria and MasterData are
    ''' left as they were.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Nullable(Of Integer), AssetSerialNo As String, AssetTypeID As Nullable(Of Integer), BadgeClientID As Nullable(Of Integer), ConsignmentClientID As Nullable(Of Integer), IsInStorage As Boolean, IsNotInStorage As Boolean, LabelClientID As Nullable(Of Integer), ManufacturerID As Nullable(Of Integer), ManufactureYear As Nullable(Of Integer), SalesOrderID As Nullable(Of Integer), ServiceContractID As Nullable(Of Integer), HasNoManufactureYear As Boolean, CriticalFailureCategoryID As Nullable(Of Integer), InStockHandlingUnitStockLocationName As String, InStockStockLocationStockLocationID As Nullable(Of Integer), LocationID As Nullable(Of Integer), InStockStockLocationName As String, InStockStockLocationNo As Nullable(Of Integer), CompositeOwnerClientID As Nullable(Of Integer), ReturnReasonID As Nullable(Of Integer), ModelGroupID As Nullable(Of Integer), WorkflowTypeID As Nullable(Of Integer)) As CacheItem

      ' DeliveryFromDate, DeliveryToDate, FilterAssetStatusID, FilterServiceTypeID and
      ' FilterAssetMatchTypeID are not arguments here and keep this item's values, since the
      ' cached rows are never filtered on them in memory. The arguments are positional, so this
      ' call must follow the constructor's parameter order.
      Dim _newItem As New CacheItem(DeliveryFromDate, DeliveryToDate, Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.BadgeClientID, Me.ConsignmentClientID, FilterAssetStatusID, FilterServiceTypeID, Me.IsInStorage, Me.IsNotInStorage, Me.LabelClientID, Me.ManufacturerID, Me.ManufactureYear, Me.SalesOrderID, Me.ServiceContractID, Me.HasNoManufactureYear, Me.CriticalFailureCategoryID, Me.InStockHandlingUnitStockLocationName, Me.InStockStockLocationStockLocationID, Me.LocationID, FilterAssetMatchTypeID, Me.InStockStockLocationName, Me.InStockStockLocationNo, Me.CompositeOwnerClientID, Me.ReturnReasonID, Me.ModelGroupID, Me.WorkflowTypeID)
      ' Each argument replaces the copied value. A Nothing argument turns that filter off in the
      ' new item.
      _newItem.AssetModelID = AssetModelID
      ' The unqualified names on the right are ApplyLinq's own parameters, which shadow the
      ' properties of the same name. That is why the constructor call above needs Me. to pass this
      ' item's values, and these 23 lines then overwrite every one of those values.
      _newItem.AssetSerialNo = AssetSerialNo
      _newItem.AssetTypeID = AssetTypeID
      _newItem.BadgeClientID = BadgeClientID
      _newItem.ConsignmentClientID = ConsignmentClientID
      ' A Boolean has no Nothing, so passing False here clears the filter even when this item had
      ' it True. To keep a flag, the caller must pass this item's value back in.
      _newItem.IsInStorage = IsInStorage
      _newItem.IsNotInStorage = IsNotInStorage
      _newItem.LabelClientID = LabelClientID
      _newItem.ManufacturerID = ManufacturerID
      _newItem.ManufactureYear = ManufactureYear
      _newItem.SalesOrderID = SalesOrderID
      _newItem.ServiceContractID = ServiceContractID
      _newItem.HasNoManufactureYear = HasNoManufactureYear
      _newItem.CriticalFailureCategoryID = CriticalFailureCategoryID
      _newItem.InStockHandlingUnitStockLocationName = InStockHandlingUnitStockLocationName
      _newItem.InStockStockLocationStockLocationID = InStockStockLocationStockLocationID
      _newItem.LocationID = LocationID
      _newItem.InStockStockLocationName = InStockStockLocationName
      _newItem.InStockStockLocationNo = InStockStockLocationNo
      _newItem.CompositeOwnerClientID = CompositeOwnerClientID
      _newItem.ReturnReasonID = ReturnReasonID
      _newItem.ModelGroupID = ModelGroupID
      _newItem.WorkflowTypeID = WorkflowTypeID

      'add the non search params
      _newItem.CacheItemID = CacheItemID
      ' These base-class settings are copied so the new item keeps this item's identity, procedure
      ' and expiry. ExpiryDateTime is taken as it is rather than worked out again from
      ' CacheExpiryMins.
      _newItem.CacheExpiryMins = CacheExpiryMins
      _newItem.ExpiryDateTime = ExpiryDateTime
      _newItem.ProcName = ProcName
      _newItem.RootName = RootName
      _newItem.RootDisplayName = RootDisplayName
      ' IsMaxRows is copied from this item, not recomputed from the filtered row count.
      _newItem.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        ' The variable is declared before the Try so the result is still in scope for the count
        ' check that follows it.
        Dim _rows As IEnumerable(Of DataRow)
        Try
          ' Rows come from this item's cached MasterData, not from the database. A new criterion
          ' can therefore only narrow the cached set, and clearing a criterion cannot bring back
          ' rows the original query left out.
          _rows = (From row In MasterData
                  Where (_newItem.AssetModelID Is Nothing OrElse (_newItem.AssetModelID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.ASSETMODELID) = _newItem.AssetModelID)) AndAlso
                    (_newItem.AssetSerialNo Is Nothing OrElse (_newItem.AssetSerialNo IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper() = _newItem.AssetSerialNo.ToUpper())) AndAlso
                    (_newItem.AssetTypeID Is Nothing OrElse (_newItem.AssetTypeID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.ASSETTYPEID) = _newItem.AssetTypeID)) AndAlso
                    (_newItem.BadgeClientID Is Nothing OrElse (_newItem.BadgeClientID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.BADGECLIENTID) = _newItem.BadgeClientID)) AndAlso
                    (_newItem.ConsignmentClientID Is Nothing OrElse (_newItem.ConsignmentClientID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.CONSIGNMENTCLIENTID) = _newItem.ConsignmentClientID)) AndAlso
                    (_newItem.IsInStorage = False OrElse (_newItem.IsInStorage AndAlso row.Field(Of Boolean)(Fields.ISINSTORAGE))) AndAlso
                    (_newItem.IsNotInStorage = False OrElse (_newItem.IsNotInStorage AndAlso row.Field(Of Boolean)(Fields.ISNOTINSTORAGE))) AndAlso
                    (_newItem.LabelClientID Is Nothing OrElse (_newItem.LabelClientID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.LABELCLIENTID) = _newItem.LabelClientID)) AndAlso
                    (_newItem.ManufacturerID Is Nothing OrElse (_newItem.ManufacturerID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.MANUFACTURERID) = _newItem.ManufacturerID)) AndAlso
                    (_newItem.ManufactureYear Is Nothing OrElse (_newItem.ManufactureYear.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.MANUFACTUREYEAR) = _newItem.ManufactureYear)) AndAlso
                    (_newItem.SalesOrderID Is Nothing OrElse (_newItem.SalesOrderID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.SALESORDERID) = _newItem.SalesOrderID)) AndAlso
                    (_newItem.ServiceContractID Is Nothing OrElse (_newItem.ServiceContractID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.SERVICECONTRACTID) = _newItem.ServiceContractID)) AndAlso
                    (_newItem.HasNoManufactureYear = False OrElse (_newItem.HasNoManufactureYear AndAlso row.Field(Of Boolean)(Fields.HASNOMANUFACTUREYEAR))) AndAlso
                    (_newItem.CriticalFailureCategoryID Is Nothing OrElse (_newItem.CriticalFailureCategoryID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.CRITICALFAILURECATEGORYID) = _newItem.CriticalFailureCategoryID)) AndAlso
                    (_newItem.InStockHandlingUnitStockLocationName Is Nothing OrElse (_newItem.InStockHandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper() = _newItem.InStockHandlingUnitStockLocationName.ToUpper())) AndAlso
                    (_newItem.InStockStockLocationStockLocationID Is Nothing OrElse (_newItem.InStockStockLocationStockLocationID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONID) = _newItem.InStockStockLocationStockLocationID)) AndAlso
                    (_newItem.LocationID Is Nothing OrElse (_newItem.LocationID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.LOCATIONID) = _newItem.LocationID)) AndAlso
                    (_newItem.InStockStockLocationName Is Nothing OrElse (_newItem.InStockStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.INSTOCKSTOCKLOCATIONNAME), "").ToUpper() = _newItem.InStockStockLocationName.ToUpper())) AndAlso
                    (_newItem.InStockStockLocationNo Is Nothing OrElse (_newItem.InStockStockLocationNo.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.INSTOCKSTOCKLOCATIONNO) = _newItem.InStockStockLocationNo)) AndAlso
                    (_newItem.CompositeOwnerClientID Is Nothing OrElse (_newItem.CompositeOwnerClientID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.COMPOSITEOWNERCLIENTID) = _newItem.CompositeOwnerClientID)) AndAlso
                    (_newItem.ReturnReasonID Is Nothing OrElse (_newItem.ReturnReasonID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.RETURNREASONID) = _newItem.ReturnReasonID)) AndAlso
                    (_newItem.ModelGroupID Is Nothing OrElse (_newItem.ModelGroupID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.MODELGROUPID) = _newItem.ModelGroupID)) AndAlso
                    (_newItem.WorkflowTypeID Is Nothing OrElse (_newItem.WorkflowTypeID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.WORKFLOWTYPEID) = _newItem.WorkflowTypeID))
                  Select row).ToList()
        Catch ex As Exception
          ' Wrapping keeps the original error as InnerException.
          Throw New Exception("Linq filtering exception for Asset_Export", ex)
        End Try
        ' The query has already run inside the Try; Count and CopyToDataTable read the list.
        If _rows IsNot Nothing AndAlso _rows.Count > 0 Then
          ' CopyToDataTable builds a new DataTable and copies the kept rows' values into it.
          ' Changes to the new item's table therefore do not reach this item's MasterData.
          _newItem.MasterData = _rows.CopyToDataTable()
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty result is an empty clone of
          ' this item's table, with the same columns and no rows.
          _newItem.MasterData = Me.MasterData.Clone()
        End If

      Else
        ' Copy takes the rows as well as the schema, so the new item never shares a DataTable with
        ' this one.
        _newItem.MasterData = Me.MasterData.Copy()
      End If

      ' The returned item can itself be filtered again, but only from its own rows. For example,
      ' if this item holds 100 rows and a ManufacturerID of 5 leaves 20, calling ApplyLinq on that
      ' result with ManufacturerID as Nothing still returns those 20, not the original 100.
      Return _newItem

    End Function

  End Class


End Namespace
