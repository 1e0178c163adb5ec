' Holds the criteria and cached result table for one sales-order-line foreign asset decision
' review list. It turns those criteria into either SQL parameters or an in-memory row filter. The
' eleven properties are set by the constructor and read by two members. SQLParameters builds one
' input parameter per property. ApplyLinq copies this item, replaces nine criteria with its
' arguments, carries over the inherited cache settings and then filters the inherited MasterData
' rows by column names taken from the Fields module. ApplyLinq does not change this item; it
' returns a new CacheItem holding its own table.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Utilities
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetDecisionReviewList

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property AssetModelID As Integer?
        Public Property AssetSerialNo As String
        Public Property AssetStatusID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property ForeignAssetDecisionByUID As Integer?
        ''' <summary>
        ''' ApplyLinq keeps this date from the source item rather than taking it as an argument, and
        ''' its row filter does not test it.
        ''' </summary>
        Public Property ForeignAssetDecisionDate As Date?
        Public Property ForeignAssetDecisionID As Integer?
        ''' <summary>
        ''' A plain Boolean, so it always has a value. ApplyLinq copies it without filtering on it,
        ''' and SQLParameters always sends it as a bit.
        ''' </summary>
        Public Property IsLastForeignAssetDecision As Boolean
        Public Property LocationID As Integer?
        Public Property ServiceContractID As Integer?

        ''' <summary>
        ''' Builds a fresh list on every read, with one input parameter per property in declaration
        ''' order, eleven in all. A list already taken does not follow later property changes.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetStatusID", SqlDbType.Int, ParameterDirection.Input, AssetStatusID),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("ForeignAssetDecisionByUID", SqlDbType.Int, ParameterDirection.Input, ForeignAssetDecisionByUID),
                    ParameterHelper.CreateParameter("ForeignAssetDecisionDate", SqlDbType.Date, ParameterDirection.Input, ForeignAssetDecisionDate),
                    ParameterHelper.CreateParameter("ForeignAssetDecisionID", SqlDbType.Int, ParameterDirection.Input, ForeignAssetDecisionID),
                    ParameterHelper.CreateParameter("IsLastForeignAssetDecision", SqlDbType.Bit, ParameterDirection.Input, IsLastForeignAssetDecision),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameter objects as a new SQLParameters read,
        ''' so a caller can add to it without affecting any other list. ApplyLinq reads it twice and
        ''' uses its count to decide whether to filter.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Parameterless form, for callers that set the properties one by one.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets all eleven criteria at once. The base part is built through its parameterless
        ''' constructor, which VB calls implicitly here.
        ''' </summary>
        Public Sub New(AssetModelID As Integer?, AssetSerialNo As String, AssetStatusID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, ForeignAssetDecisionByUID As Integer?, ForeignAssetDecisionDate As Date?, ForeignAssetDecisionID As Integer?, IsLastForeignAssetDecision As Boolean, LocationID As Integer?, ServiceContractID As Integer?)
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetStatusID = AssetStatusID
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ForeignAssetDecisionByUID = ForeignAssetDecisionByUID
            Me.ForeignAssetDecisionDate = ForeignAssetDecisionDate
            Me.ForeignAssetDecisionID = ForeignAssetDecisionID
            Me.IsLastForeignAssetDecision = IsLastForeignAssetDecision
            Me.LocationID = LocationID
            Me.ServiceContractID = ServiceContractID
        End Sub

        ''' <summary>
        ''' Produces a filtered copy. The nine arguments replace this item's values as the result's
        ''' criteria, so passing Nothing for one removes that filter even if this item had a value.
        ''' For example, LocationID 5 with every other argument Nothing keeps only rows whose
        ''' LOCATIONID is 5.
        ''' </summary>
        Public Function ApplyLinq(AssetModelID As Integer?, AssetSerialNo As String, AssetStatusID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, ForeignAssetDecisionByUID As Integer?, ForeignAssetDecisionID As Integer?, LocationID As Integer?, ServiceContractID As Integer?) As CacheItem
            ' Starts from a full copy so the two criteria not passed in, the decision date and the
            ' last-decision flag, are carried over.
            Dim result As New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetStatusID, Me.AssetTypeID, Me.ConsignmentClientID, Me.ForeignAssetDecisionByUID, Me.ForeignAssetDecisionDate, Me.ForeignAssetDecisionID, Me.IsLastForeignAssetDecision, Me.LocationID, Me.ServiceContractID)

            result.AssetModelID = AssetModelID
            result.AssetSerialNo = AssetSerialNo
            result.AssetStatusID = AssetStatusID
            result.AssetTypeID = AssetTypeID
            result.ConsignmentClientID = ConsignmentClientID
            result.ForeignAssetDecisionByUID = ForeignAssetDecisionByUID
            result.ForeignAssetDecisionID = ForeignAssetDecisionID
            result.LocationID = LocationID
            result.ServiceContractID = ServiceContractID

            ' Gives the filtered copy the same cache id, expiry settings, procedure and root
            ' names, and max-rows flag as its source.
            result.CacheItemID = MyBase.CacheItemID
            result.CacheExpiryMins = MyBase.CacheExpiryMins

            result.ExpiryDateTime = MyBase.ExpiryDateTime
            result.ProcName = MyBase.ProcName
            result.RootName = MyBase.RootName
            result.RootDisplayName = MyBase.RootDisplayName
            result.IsMaxRows = MyBase.IsMaxRows

            '                if there are parameters, then apply search criteria (params only), otherwise just send back a copy of all masterdata 
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                ' Declared outside the Try so the list can be used after it.
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' For each criterion, Nothing means "match any row". When an ID is given, rows
                    ' whose column is NULL are dropped, because the nullable comparison yields
                    ' Nothing and Where treats that as False. Serial numbers are compared
                    ' case-insensitively, and a NULL serial counts as "". For example, "ab12"
                    ' matches "AB12", and "" matches rows whose serial is NULL or empty. The query
                    ' runs here (ToList), inside the Try, not at rows.Count and CopyToDataTable.
                    rows = (From row In MasterData
                           Where (Not result.AssetModelID.HasValue OrElse (result.AssetModelID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = result.AssetModelID)) AndAlso
                                 (result.AssetSerialNo Is Nothing OrElse (result.AssetSerialNo IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper() = result.AssetSerialNo.ToUpper())) AndAlso
                                 (Not result.AssetStatusID.HasValue OrElse (result.AssetStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETSTATUSID) = result.AssetStatusID)) AndAlso
                                 (Not result.AssetTypeID.HasValue OrElse (result.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = result.AssetTypeID)) AndAlso
                                 (Not result.ConsignmentClientID.HasValue OrElse (result.ConsignmentClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = result.ConsignmentClientID)) AndAlso
                                 (Not result.ForeignAssetDecisionByUID.HasValue OrElse (result.ForeignAssetDecisionByUID.HasValue AndAlso row.Field(Of Integer?)(Fields.FOREIGNASSETDECISIONBYUID) = result.ForeignAssetDecisionByUID)) AndAlso
                                 (Not result.ForeignAssetDecisionID.HasValue OrElse (result.ForeignAssetDecisionID.HasValue AndAlso row.Field(Of Integer?)(Fields.FOREIGNASSETDECISIONID) = result.ForeignAssetDecisionID)) AndAlso
                                 (Not result.LocationID.HasValue OrElse (result.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = result.LocationID)) AndAlso
                                 (Not result.ServiceContractID.HasValue OrElse (result.ServiceContractID.HasValue AndAlso row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = result.ServiceContractID))
                           Select row).ToList()
                    '                       using a select to handle skim type properties
                Catch ex As Exception
                    ' Wraps any failure, such as a missing column or a cell of another type, and
                    ' keeps the original as the inner exception.
                    Throw New Exception($"Linq filtering exception for SalesOrderLine_ForeignAssetDecisionReviewList", ex)
                End Try
                '               Load masterdata with results from the [rows]
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' CopyToDataTable throws when the sequence has no rows, hence the count check
                    ' before it.
                    result.MasterData = rows.CopyToDataTable
                Else
                    ' When nothing matches, Clone gives an empty table with the same columns, so
                    ' callers still see the expected schema.
                    result.MasterData = MasterData.Clone
                End If
            Else
                '               copy all data from masterdata to the result  
                result.MasterData = MasterData.Copy
            End If

            ' The result always holds its own MasterData table, because CopyToDataTable, Clone and
            ' Copy each create a new one.
            Return result
        End Function
    End Class
End Namespace
