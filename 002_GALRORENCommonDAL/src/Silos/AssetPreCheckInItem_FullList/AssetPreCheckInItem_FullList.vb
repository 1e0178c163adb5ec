' Holds the filter values for the full list of asset pre-check-in items and turns them into
' SqlParameter objects, and can narrow rows that are already loaded in memory without querying
' again. The thirteen filter properties of CacheItem feed SQLParameters. ApplyLinq builds a second
' CacheItem that keeps the current item's date filters, status filter and cache settings, takes
' eight new filter values, and fills its MasterData with the matching rows of the current
' MasterData. The Fields module supplies the column names those row tests read.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetPreCheckInItem_FullList

    ''' <summary>
    ''' One filter set plus the cached result it produced; the base class supplies MasterData and
    ''' the cache settings copied by ApplyLinq.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property AddedFromDate As Date?
        Public Property AddedToDate As Date?
        Public Property CheckedInFromDate As Date?
        Public Property CheckedInToDate As Date?
        Public Property AddedByUID As Integer?
        Public Property AssetModelID As Integer?
        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        Public Property CheckedInByUID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property ReturnReasonID As Integer?
        Public Property TrackingCode As String
        Public Property FilterAssetPreCheckInStatusID As Integer?
        ''' <summary>
        ''' Each read builds a new list of thirteen parameters in this fixed order, one per filter
        ''' property, with Nothing values handed to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Return New List(Of SqlParameter) From {CreateParameter("AddedFromDate", SqlDbType.Date, ParameterDirection.Input, AddedFromDate),
                        CreateParameter("AddedToDate", SqlDbType.Date, ParameterDirection.Input, AddedToDate),
                        CreateParameter("CheckedInFromDate", SqlDbType.Date, ParameterDirection.Input, CheckedInFromDate),
                        CreateParameter("CheckedInToDate", SqlDbType.Date, ParameterDirection.Input, CheckedInToDate),
                        CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID),
                        CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                        CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                        CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                        CreateParameter("CheckedInByUID", SqlDbType.Int, ParameterDirection.Input, CheckedInByUID),
                        CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                        CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID),
                        CreateParameter("TrackingCode", SqlDbType.VarChar, ParameterDirection.Input, TrackingCode),
                        CreateParameter("FilterAssetPreCheckInStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetPreCheckInStatusID)}

            End Get
        End Property
        ''' <summary>
        ''' A fresh list each time, holding the same thirteen parameters as SQLParameters, so a
        ''' caller that edits it leaves no trace on this item.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim al As New List(Of SqlParameter)
                al.AddRange(SQLParameters)
                Return al
            End Get
        End Property
        ''' <summary>
        ''' Leaves every filter as Nothing, which means no restriction on any column.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(AddedFromDate As Date?,
                        AddedToDate As Date?,
                        CheckedInFromDate As Date?,
                        CheckedInToDate As Date?,
                        AddedByUID As Integer?,
                        AssetModelID As Integer?,
                        AssetSerialNo As String,
                        AssetTypeID As Integer?,
                        CheckedInByUID As Integer?,
                        ConsignmentClientID As Integer?,
                        ReturnReasonID As Integer?,
                        TrackingCode As String,
                        FilterAssetPreCheckInStatusID As Integer?)

            Me.AddedFromDate = AddedFromDate
            Me.AddedToDate = AddedToDate
            Me.CheckedInFromDate = CheckedInFromDate
            Me.CheckedInToDate = CheckedInToDate
            Me.AddedByUID = AddedByUID
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.CheckedInByUID = CheckedInByUID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ReturnReasonID = ReturnReasonID
            Me.TrackingCode = TrackingCode
            Me.FilterAssetPreCheckInStatusID = FilterAssetPreCheckInStatusID

        End Sub


        ''' <summary>
        ''' Returns a new item and leaves this one untouched. A Nothing argument clears that filter
        ''' in the result, even if this item had it set. The four date filters and the status filter
        ''' are never tested against rows here; they pass through only as parameter values.
        ''' </summary>
        Public Function ApplyLinq(AddedByUID As Integer?, AssetModelID As Integer?, AssetSerialNo As String, AssetTypeID As Integer?, CheckedInByUID As Integer?, ConsignmentClientID As Integer?, ReturnReasonID As Integer?, TrackingCode As String) As CacheItem

            ' The constructor is seeded with this item's values, and the eight non-date filters
            ' are replaced just below, so only the date and status filters survive from this item.
            ApplyLinq = New CacheItem(AddedFromDate, AddedToDate, CheckedInFromDate, CheckedInToDate, Me.AddedByUID, Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.CheckedInByUID, Me.ConsignmentClientID, Me.ReturnReasonID, Me.TrackingCode, FilterAssetPreCheckInStatusID)

            ApplyLinq.AddedByUID = AddedByUID
            ApplyLinq.AssetModelID = AssetModelID
            ApplyLinq.AssetSerialNo = AssetSerialNo
            ApplyLinq.AssetTypeID = AssetTypeID
            ApplyLinq.CheckedInByUID = CheckedInByUID
            ApplyLinq.ConsignmentClientID = ConsignmentClientID
            ApplyLinq.ReturnReasonID = ReturnReasonID
            ApplyLinq.TrackingCode = TrackingCode

            ' The cache identity, expiry and row-limit flag are carried over, so the narrowed item
            ' describes the same cached load as its source.
            ApplyLinq.CacheItemID = CacheItemID
            ApplyLinq.CacheExpiryMins = CacheExpiryMins
            ApplyLinq.ExpiryDateTime = ExpiryDateTime
            ApplyLinq.ProcName = ProcName
            ApplyLinq.RootName = RootName
            ApplyLinq.RootDisplayName = RootDisplayName
            ApplyLinq.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                ' An Integer filter that is set drops any row whose column is DBNull, because
                ' Integer? = Integer? gives Nothing and Where treats Nothing as False. The two
                ' String filters compare upper-cased text, with a null column read as "". For
                ' example, a filter of "ab12" keeps a row holding "AB12", and a filter of "" keeps
                ' rows whose value is null or empty.
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query inside this Try, so errors from a missing column or a
                    ' bad cast are wrapped here; rows.Count and CopyToDataTable below read the
                    ' list.
                    rows = (From row In MasterData.AsEnumerable
                                 Where (ApplyLinq.AddedByUID Is Nothing OrElse row.Field(Of Integer?)(Fields.ADDEDBYUID) = ApplyLinq.AddedByUID) _
                                 AndAlso (ApplyLinq.AssetModelID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETMODELID) = ApplyLinq.AssetModelID) _
                                 AndAlso CType(ApplyLinq.AssetSerialNo Is Nothing OrElse (If(row.Field(Of String)(Fields.ASSETSERIALNO), "")).ToUpper = (ApplyLinq.AssetSerialNo).ToUpper, Boolean?) _
                                 AndAlso (ApplyLinq.AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = ApplyLinq.AssetTypeID) _
                                 AndAlso (ApplyLinq.CheckedInByUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CHECKEDINBYUID) = ApplyLinq.CheckedInByUID) _
                                 AndAlso (ApplyLinq.ConsignmentClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = ApplyLinq.ConsignmentClientID) _
                                 AndAlso (ApplyLinq.ReturnReasonID Is Nothing OrElse row.Field(Of Integer?)(Fields.RETURNREASONID) = ApplyLinq.ReturnReasonID) _
                                 AndAlso CType(ApplyLinq.TrackingCode Is Nothing OrElse (If(row.Field(Of String)(Fields.TRACKINGCODE), "")).ToUpper = (ApplyLinq.TrackingCode).ToUpper, Boolean?)
                                 Select row).ToList()
                Catch ex As Exception
                    ' Any failure inside the query is rethrown with the item type named and the
                    ' original exception kept as InnerException.
                    Throw New Exception("Linq filtering exception for AssetPreCheckInItem_FullList", ex)
                End Try

                ' Count and CopyToDataTable read the list; the filter has already run once.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, which is why the empty case
                    ' takes the other branch.
                    ApplyLinq.MasterData = rows.CopyToDataTable
                Else
                    ' Clone copies the columns without the rows, so callers get an empty table
                    ' with the same schema instead of Nothing.
                    ApplyLinq.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both the schema and the rows, so the new item does not share a
                ' DataTable with this one.
                ApplyLinq.MasterData = MasterData.Copy
            End If

            Return ApplyLinq

        End Function


    End Class


End Namespace


Namespace Silos.AssetPreCheckInItem_FullList

    ''' <summary>
    ''' Upper-case column names that must match the columns of MasterData. ApplyLinq reads only
    ''' eight of them: the ID, serial-number and tracking-code columns behind its filters.
    ''' </summary>
    Public Module Fields
        Public ADDEDBYUID As String = "ADDEDBYUID"
        Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETPRECHECKINITEMID As String = "ASSETPRECHECKINITEMID"
        Public ASSETPRECHECKINSTATUSNAME As String = "ASSETPRECHECKINSTATUSNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CHECKEDINBYUID As String = "CHECKEDINBYUID"
        Public CHECKEDINBYUSERDISPLAYNAME As String = "CHECKEDINBYUSERDISPLAYNAME"
        Public CHECKEDINDATETIME As String = "CHECKEDINDATETIME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public RETURNREASONID As String = "RETURNREASONID"
        Public RETURNREASONNAME As String = "RETURNREASONNAME"
        Public TRACKINGCODE As String = "TRACKINGCODE"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public WORKREQATCHECKINISYES As String = "WORKREQATCHECKINISYES"
        Public ASSETID As String = "ASSETID"
        Public FILTERASSETPRECHECKINSTATUSID As String = "FILTERASSETPRECHECKINSTATUSID"
        Public HASSALESORDERLINEID As String = "HASSALESORDERLINEID"


    End Module

End Namespace
