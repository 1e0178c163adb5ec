' Holds the parameters for one cached export query and narrows the cached rows in memory. The
' properties feed SQLParameters, which builds one typed input parameter per property, and
' LinqParameters reuses that list. ApplyLinq copies the item, overwrites the ten filter properties
' with its arguments, keeps the date range and status filter from the current item, and then
' selects the matching rows of MasterData into the copy. The copy gets its own table, so the
' current item's MasterData is read but never replaced.
Namespace Silos.AssetServiceItem_CodeAndFailureExport

Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "SQL Parameters"

  ''' <summary>
  ''' In ApplyLinq a Nothing value for any nullable ID or serial-number filter skips that filter;
  ''' the two dates and FilterAssetServiceItemStatusID go only into SQL parameters and are never
  ''' tested against rows.
  ''' </summary>
  Public Property ProcessedFromDate As Nullable(Of Date)
  Public Property ProcessedToDate As Nullable(Of Date)
  Public Property AssetModelID As Nullable(Of Integer)
  Public Property AssetSerialNo As String
  Public Property AssetTypeID As Nullable(Of Integer)
  Public Property FailureCategoryID As Nullable(Of Integer)
  Public Property FilterAssetServiceItemStatusID As Nullable(Of Integer)
  ''' <summary>
  ''' False skips the in-stock test in ApplyLinq, while True keeps only rows whose ISINSTOCK column
  ''' is True; IsLast follows the same rule against ISLAST.
  ''' </summary>
  Public Property IsInStock As Boolean
  Public Property IsLast As Boolean
  Public Property RepairSuccessYNAnswerID As Nullable(Of Integer)
  Public Property ServiceContractID As Nullable(Of Integer)
  Public Property ServiceItemTypeID As Nullable(Of Integer)
  Public Property ConsignmentClientID As Nullable(Of Integer)

#End Region

#Region "Constructors"

  'required by LINQ SELECT NEW clause
  Public Sub New()

  End Sub

  'required by LINQ SELECT NEW clause
  Public Sub New(ByVal ProcessedFromDate As Nullable(Of Date), ByVal ProcessedToDate As Nullable(Of Date), ByVal AssetModelID As Nullable(Of Integer), ByVal AssetSerialNo As String, ByVal AssetTypeID As Nullable(Of Integer), ByVal FailureCategoryID As Nullable(Of Integer), ByVal FilterAssetServiceItemStatusID As Nullable(Of Integer), ByVal IsInStock As Boolean, ByVal IsLast As Boolean, ByVal RepairSuccessYNAnswerID As Nullable(Of Integer), ByVal ServiceContractID As Nullable(Of Integer), ByVal ServiceItemTypeID As Nullable(Of Integer), ByVal ConsignmentClientID As Nullable(Of Integer))
    Me.ProcessedFromDate = ProcessedFromDate
    Me.ProcessedToDate = ProcessedToDate
    Me.AssetModelID = AssetModelID
    Me.AssetSerialNo = AssetSerialNo
    Me.AssetTypeID = AssetTypeID
    Me.FailureCategoryID = FailureCategoryID
    Me.FilterAssetServiceItemStatusID = FilterAssetServiceItemStatusID
    Me.IsInStock = IsInStock
    Me.IsLast = IsLast
    Me.RepairSuccessYNAnswerID = RepairSuccessYNAnswerID
    Me.ServiceContractID = ServiceContractID
    Me.ServiceItemTypeID = ServiceItemTypeID
    Me.ConsignmentClientID = ConsignmentClientID
  End Sub

#End Region

#Region "SQL Parameters"

  ''' <summary>
  ''' Builds a new list on every read, thirteen input parameters named after the properties and in
  ''' their declared order: the dates typed as SqlDbType.Date, which has no time part, the IDs as
  ''' Int, the serial number as VarChar and the two flags as Bit.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
      {
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProcessedFromDate", SqlDbType.Date, ParameterDirection.Input, Me.ProcessedFromDate),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProcessedToDate", SqlDbType.Date, ParameterDirection.Input, Me.ProcessedToDate),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, Me.AssetSerialNo),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FailureCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.FailureCategoryID),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterAssetServiceItemStatusID", SqlDbType.Int, ParameterDirection.Input, Me.FilterAssetServiceItemStatusID),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsInStock", SqlDbType.Bit, ParameterDirection.Input, Me.IsInStock),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsLast", SqlDbType.Bit, ParameterDirection.Input, Me.IsLast),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("RepairSuccessYNAnswerID", SqlDbType.Int, ParameterDirection.Input, Me.RepairSuccessYNAnswerID),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceContractID),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceItemTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceItemTypeID),
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID)
        }
    End Get
  End Property

#End Region

#Region "LINQ Parameters"

  Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      ' Holds the parameter objects from one SQLParameters read, so it has as many entries as
      ' there are SQL parameters.
      Dim oListSQLParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)

      'add the SQL parameters to the LINQ listing
      oListSQLParameters.AddRange(SQLParameters)

      Return oListSQLParameters
    End Get
  End Property

#End Region

#Region "Linq Filtering"

  ''' <summary>
  ''' Returns a new CacheItem filtered by the arguments. Example: with AssetModelID 7, IsInStock
  ''' True and every other argument Nothing or False, the result keeps only rows whose ASSETMODELID
  ''' is 7 and whose ISINSTOCK is True. A row with a null ASSETMODELID is dropped, because comparing
  ''' a null Nullable(Of Integer) yields Nothing, which the Where clause treats as no match.
  ''' </summary>
  Public Function ApplyLinq(ByVal AssetModelID As Nullable(Of Integer), ByVal AssetSerialNo As String, ByVal AssetTypeID As Nullable(Of Integer), ByVal FailureCategoryID As Nullable(Of Integer), ByVal IsInStock As Boolean, ByVal IsLast As Boolean, ByVal RepairSuccessYNAnswerID As Nullable(Of Integer), ByVal ServiceContractID As Nullable(Of Integer), ByVal ServiceItemTypeID As Nullable(Of Integer), ByVal ConsignmentClientID As Nullable(Of Integer)) As CacheItem

    'create a new instance of the CacheItem object so we can set the filter properties
    Dim oCacheItem As New CacheItem(ProcessedFromDate, ProcessedToDate, _
                                    Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.FailureCategoryID, FilterAssetServiceItemStatusID, Me.IsInStock, _
                                    Me.IsLast, Me.RepairSuccessYNAnswerID, Me.ServiceContractID, Me.ServiceItemTypeID, Me.ConsignmentClientID)

    ' The constructor seeded these from Me, but the arguments replace them here, so only
    ' ProcessedFromDate, ProcessedToDate and FilterAssetServiceItemStatusID carry over from the
    ' current item's filters.
    oCacheItem.AssetModelID = AssetModelID
    oCacheItem.AssetSerialNo = AssetSerialNo
    oCacheItem.AssetTypeID = AssetTypeID
    oCacheItem.FailureCategoryID = FailureCategoryID
    oCacheItem.IsInStock = IsInStock
    oCacheItem.IsLast = IsLast
    oCacheItem.RepairSuccessYNAnswerID = RepairSuccessYNAnswerID
    oCacheItem.ServiceContractID = ServiceContractID
    oCacheItem.ServiceItemTypeID = ServiceItemTypeID
    oCacheItem.ConsignmentClientID = ConsignmentClientID

    'copy all other properties
    oCacheItem.CacheItemID = Me.CacheItemID
    ' Carries the remaining inherited settings over unchanged, so the filtered copy differs from
    ' the current item only in its filter values and its MasterData.
    oCacheItem.CacheExpiryMins = Me.CacheExpiryMins
    oCacheItem.ExpiryDateTime = Me.ExpiryDateTime
    oCacheItem.ProcName = Me.ProcName
    oCacheItem.RootName = Me.RootName
    oCacheItem.RootDisplayName = Me.RootDisplayName
    oCacheItem.IsMaxRows = Me.IsMaxRows

    'only apply the filtering if required - ie. there are LINQ parameters to filter on
    'NOTE: IF NO LINQ PARAMETERS ARE CONFIGURED THEN WE DO NOT APPLY ANY LINQ/FILTERING
    '      AND WE WILL USE THE CACHED DATASET WITHOUT ANY LINQ/FILTERING. THIS IS IMPORTANT
    '      AS THERE ARE NO STORED COLUMNS THAT WE CAN FILTER ON, AND FURTHERMORE APPLYING
    '      LINQ/FILTERING CAUSES A 5 FOLD PERFORMANCE HIT
    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      ' The query below runs inside the Try (ToList), so Count and CopyToDataTable only
      ' read the list.
      Dim oEnumerableRowCollection As IEnumerable(Of DataRow)
      Dim oFilteredDataRows As IEnumerable(Of DataRow)

      'wrap this in a TRY/CATCH in case the linq filtering uses a column is doesn't exist in the dataset, or the column datatype doesn't match
      Try
        ' Serial numbers match case-insensitively because both sides are upper-cased, and a null
        ' row serial is read as an empty string. A Boolean flag column that holds DBNull makes
        ' Field(Of Boolean) throw, and the Catch below wraps that error.
        oEnumerableRowCollection = (From row In Me.MasterData
                                    Where (oCacheItem.AssetModelID Is Nothing OrElse (oCacheItem.AssetModelID IsNot Nothing AndAlso DataRowExtensions.Field(Of Nullable(Of Integer))(row, Fields.ASSETMODELID) = oCacheItem.AssetModelID)) AndAlso
                                      (oCacheItem.AssetSerialNo Is Nothing OrElse (oCacheItem.AssetSerialNo IsNot Nothing AndAlso If(DataRowExtensions.Field(Of String)(row, Fields.ASSETSERIALNO), "").ToUpper = oCacheItem.AssetSerialNo.ToUpper)) AndAlso
                                      (oCacheItem.AssetTypeID Is Nothing OrElse (oCacheItem.AssetTypeID IsNot Nothing AndAlso DataRowExtensions.Field(Of Nullable(Of Integer))(row, Fields.ASSETTYPEID) = oCacheItem.AssetTypeID)) AndAlso
                                      (oCacheItem.FailureCategoryID Is Nothing OrElse (oCacheItem.FailureCategoryID IsNot Nothing AndAlso DataRowExtensions.Field(Of Nullable(Of Integer))(row, Fields.FAILURECATEGORYID) = oCacheItem.FailureCategoryID)) AndAlso
                                      (oCacheItem.IsInStock = False OrElse (oCacheItem.IsInStock = True AndAlso DataRowExtensions.Field(Of Boolean)(row, Fields.ISINSTOCK))) AndAlso
                                      (oCacheItem.IsLast = False OrElse (oCacheItem.IsLast = True AndAlso DataRowExtensions.Field(Of Boolean)(row, Fields.ISLAST))) AndAlso
                                      (oCacheItem.RepairSuccessYNAnswerID Is Nothing OrElse (oCacheItem.RepairSuccessYNAnswerID IsNot Nothing AndAlso DataRowExtensions.Field(Of Nullable(Of Integer))(row, Fields.REPAIRSUCCESSYNANSWERID) = oCacheItem.RepairSuccessYNAnswerID)) AndAlso
                                      (oCacheItem.ServiceContractID Is Nothing OrElse (oCacheItem.ServiceContractID IsNot Nothing AndAlso DataRowExtensions.Field(Of Nullable(Of Integer))(row, Fields.SERVICECONTRACTID) = oCacheItem.ServiceContractID)) AndAlso
                                      (oCacheItem.ServiceItemTypeID Is Nothing OrElse (oCacheItem.ServiceItemTypeID IsNot Nothing AndAlso DataRowExtensions.Field(Of Nullable(Of Integer))(row, Fields.SERVICEITEMTYPEID) = oCacheItem.ServiceItemTypeID)) AndAlso
                                      (oCacheItem.ConsignmentClientID Is Nothing OrElse (oCacheItem.ConsignmentClientID IsNot Nothing AndAlso DataRowExtensions.Field(Of Nullable(Of Integer))(row, Fields.CONSIGNMENTCLIENTID) = oCacheItem.ConsignmentClientID))
                                    Select row).ToList()
      Catch ex As Exception
        ' The wrapper names this export and keeps the original error as InnerException, so a
        ' missing column or a type mismatch stays visible to the caller.
        Throw New Exception("Linq filtering exception for AssetServiceItem_CodeAndFailureExport", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so the empty case falls back to Clone, which
      ' gives a table with the same columns and no rows. The unfiltered branch uses Copy, which
      ' takes the rows as well.
      oFilteredDataRows = oEnumerableRowCollection

      'create the filtered dataset from the linq results
      If oFilteredDataRows IsNot Nothing AndAlso oFilteredDataRows.Count > 0 Then

        'create filtered table from the linq data rows
        oCacheItem.MasterData = oFilteredDataRows.CopyToDataTable

      Else

        'no items matching the LINQ criteria so create an empty table
        oCacheItem.MasterData = Me.MasterData.Clone

      End If

    Else

      'no linq parameters specified so apply no filtering to the dataset
      oCacheItem.MasterData = Me.MasterData.Copy

    End If

    ' The caller gets the new item, and no branch reassigns the current item's MasterData.
    Return oCacheItem
  End Function

#End Region

End Class

End Namespace
