' Holds the filter values for one cached result set of the code-and-failure list and turns them
' into stored-procedure parameters. It can also build a narrower cached result in memory.
' ApplyLinq makes a new item that keeps this item's date range, asset type, consignment client,
' status filter and cache metadata, and takes the eight other criteria from its arguments. It then
' filters this item's MasterData rows against those eight columns, which are named in Fields. A
' Nothing criterion, or False for the two flags, means that column is not filtered.
Imports Microsoft.Data.SqlClient
Imports <xmlns:ns="AssetServiceItem_CodeAndFailureList.ProcName.xsd">
Imports GALROREN.Common.ClientSpecifics
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.AssetServiceItem_CodeAndFailureList

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The date range, asset type, consignment client and status filter go only to the
        ''' procedure; ApplyLinq carries them into the derived item unchanged and never filters rows
        ''' by them.
        ''' </summary>
        Public Property ProcessedFromDate As Date?
        Public Property ProcessedToDate As Date?
        Public Property AssetModelID As Integer?
        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property FailureCategoryID As Integer?
        Public Property FilterAssetServiceItemStatusID As Integer?
        ''' <summary>
        ''' IsInStock and IsLast are plain Booleans, so False means "no filter" in ApplyLinq, not
        ''' "must be false".
        ''' </summary>
        Public Property IsInStock As Boolean
        Public Property IsLast As Boolean
        Public Property RepairSuccessYNAnswerID As Integer?
        Public Property ServiceContractID As Integer?
        Public Property ServiceItemTypeID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, with one input parameter per property in declaration
        ''' order; nullable values are handed to ParameterHelper.CreateParameter as they are.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ProcessedFromDate", SqlDbType.Date, ParameterDirection.Input, ProcessedFromDate),
                    ParameterHelper.CreateParameter("ProcessedToDate", SqlDbType.Date, ParameterDirection.Input, ProcessedToDate),
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("FailureCategoryID", SqlDbType.Int, ParameterDirection.Input, FailureCategoryID),
                    ParameterHelper.CreateParameter("FilterAssetServiceItemStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetServiceItemStatusID),
                    ParameterHelper.CreateParameter("IsInStock", SqlDbType.Bit, ParameterDirection.Input, IsInStock),
                    ParameterHelper.CreateParameter("IsLast", SqlDbType.Bit, ParameterDirection.Input, IsLast),
                    ParameterHelper.CreateParameter("RepairSuccessYNAnswerID", SqlDbType.Int, ParameterDirection.Input, RepairSuccessYNAnswerID),
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                    ParameterHelper.CreateParameter("ServiceItemTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceItemTypeID)}
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list filled from a fresh SQLParameters call, so changing it does not
        ''' affect later reads; ApplyLinq only checks whether it has entries.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim ret As New List(Of SqlParameter)
                ret.AddRange(SQLParameters)
                Return ret
            End Get
        End Property

        ''' <summary>
        ''' Leaves every nullable filter as Nothing and both flags False, which ApplyLinq treats as
        ''' no filtering.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(
            ProcessedFromDate As Date?,
            ProcessedToDate As Date?,
            AssetModelID As Integer?,
            AssetSerialNo As String,
            AssetTypeID As Integer?,
            ConsignmentClientID As Integer?,
            FailureCategoryID As Integer?,
            FilterAssetServiceItemStatusID As Integer?,
            IsInStock As Boolean,
            IsLast As Boolean,
            RepairSuccessYNAnswerID As Integer?,
            ServiceContractID As Integer?,
            ServiceItemTypeID As Integer?
        )
            Me.ProcessedFromDate = ProcessedFromDate
            Me.ProcessedToDate = ProcessedToDate
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.FailureCategoryID = FailureCategoryID
            Me.FilterAssetServiceItemStatusID = FilterAssetServiceItemStatusID
            Me.IsInStock = IsInStock
            Me.IsLast = IsLast
            Me.RepairSuccessYNAnswerID = RepairSuccessYNAnswerID
            Me.ServiceContractID = ServiceContractID
            Me.ServiceItemTypeID = ServiceItemTypeID
        End Sub

        ''' <summary>
        ''' Derives a new item from this one's rows without querying the database; this item and its
        ''' MasterData are not modified.
        ''' </summary>
        Public Function ApplyLinq(
            AssetModelID As Integer?,
            AssetSerialNo As String,
            FailureCategoryID As Integer?,
            IsInStock As Boolean,
            IsLast As Boolean,
            RepairSuccessYNAnswerID As Integer?,
            ServiceContractID As Integer?,
            ServiceItemTypeID As Integer?
        ) As CacheItem

            ' Starts from a full copy of this item's filters; the eight arguments then overwrite
            ' their matching properties, so only the other five values come from this item.
            Dim _new As New CacheItem(
            ProcessedFromDate,
            ProcessedToDate,
            Me.AssetModelID,
            Me.AssetSerialNo,
            AssetTypeID,
            ConsignmentClientID,
            Me.FailureCategoryID,
            FilterAssetServiceItemStatusID,
            Me.IsInStock,
            Me.IsLast,
            Me.RepairSuccessYNAnswerID,
            Me.ServiceContractID,
            Me.ServiceItemTypeID
            )
            _new.AssetModelID = AssetModelID
            _new.AssetSerialNo = AssetSerialNo
            _new.FailureCategoryID = FailureCategoryID
            _new.IsInStock = IsInStock
            _new.IsLast = IsLast
            _new.RepairSuccessYNAnswerID = RepairSuccessYNAnswerID
            _new.ServiceContractID = ServiceContractID
            _new.ServiceItemTypeID = ServiceItemTypeID

            ' Base-class cache metadata is copied so the derived item keeps this item's identity,
            ' expiry and procedure details.
            _new.CacheItemID = CacheItemID
            _new.CacheExpiryMins = CacheExpiryMins
            _new.ExpiryDateTime = ExpiryDateTime
            _new.ProcName = ProcName
            _new.RootName = RootName
            _new.RootDisplayName = RootDisplayName
            _new.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filtered As IEnumerable(Of DataRow)
                Try
                    ' Each condition passes when its criterion is unset; otherwise the row must
                    ' match. For example, AssetSerialNo "ab12" keeps a row with "AB12", a null
                    ' serial is compared as "" and fails, and a null ID column never equals a set
                    ' ID.
                    filtered = From row In MasterData
                               Where (_new.AssetModelID Is Nothing OrElse If(_new.AssetModelID Is Nothing, False, row.Field(Of Integer?)(Fields.ASSETMODELID) = _new.AssetModelID)) AndAlso
                                     (_new.AssetSerialNo Is Nothing OrElse If(_new.AssetSerialNo Is Nothing, False, (If(row.Field(Of String)(Fields.ASSETSERIALNO), "")).ToUpper() = _new.AssetSerialNo.ToUpper)) AndAlso
                                     (_new.FailureCategoryID Is Nothing OrElse If(_new.FailureCategoryID Is Nothing, False, row.Field(Of Integer?)(Fields.FAILURECATEGORYID) = _new.FailureCategoryID)) AndAlso
                                     (Not _new.IsInStock OrElse If(Not _new.IsInStock, False, row.Field(Of Boolean)(Fields.ISINSTOCK))) AndAlso
                                     (Not _new.IsLast OrElse If(Not _new.IsLast, False, row.Field(Of Boolean)(Fields.ISLAST))) AndAlso
                                     (_new.RepairSuccessYNAnswerID Is Nothing OrElse If(_new.RepairSuccessYNAnswerID Is Nothing, False, row.Field(Of Integer?)(Fields.REPAIRSUCCESSYNANSWERID) = _new.RepairSuccessYNAnswerID)) AndAlso
                                     (_new.ServiceContractID Is Nothing OrElse If(_new.ServiceContractID Is Nothing, False, row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = _new.ServiceContractID)) AndAlso
                                     (_new.ServiceItemTypeID Is Nothing OrElse If(_new.ServiceItemTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.SERVICEITEMTYPEID) = _new.ServiceItemTypeID))
                               Select row
                    ' The query is lazy, so any row error surfaces here or in CopyToDataTable,
                    ' both inside the Try. CopyToDataTable throws on an empty sequence, so no
                    ' matches give an empty Clone with the same columns.
                    If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
                        _new.MasterData = filtered.CopyToDataTable
                    Else
                        _new.MasterData = MasterData.Clone
                    End If
                Catch ex As Exception
                    ' Wraps every failure, such as a missing column name or a DBNull in ISINSTOCK
                    ' or ISLAST read as Boolean, with the original as the inner exception.
                    Throw New Exception("Linq filtering exception for AssetServiceItem_CodeAndFailureList", ex)
                End Try
            Else
                ' Copy duplicates both schema and rows, so the derived table is independent of
                ' this item's table.
                _new.MasterData = MasterData.Copy
            End If

            Return _new
        End Function

    End Class

End Namespace
