' Wraps one cached sub-total result set with the eight criteria used to fetch it, and narrows that
' result in memory instead of querying again. SQLParameters turns all eight criteria into input
' parameters for the inherited stored-procedure settings, and LinqParameters copies that list.
' ApplyLinq clones the item, keeps its dates, swaps in six new ID criteria and keeps only the
' MasterData rows that match them. The Fields module supplies the column names that the filter
' reads.
Namespace Silos.SalesOrderLine_OperativeSummarySubTotalList
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Dataset"

#End Region

#Region "Properties and Fields"
        ''' <summary>
        ''' The dates go only to SQL; ApplyLinq copies them unchanged and never filters rows by
        ''' date, so a date change needs a fresh query.
        ''' </summary>
        Public Property DateFrom As Date?
        Public Property DateTo As Date?
        ''' <summary>
        ''' For these six IDs, Nothing means no filter, both here and in ApplyLinq, where a Nothing
        ''' criterion lets every row through.
        ''' </summary>
        Public Property AssetModelID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property ProcessedByUID As Integer?
        Public Property ServiceContractID As Integer?
        Public Property UserRoleID As Integer?

        ''' <summary>
        ''' Builds a new list on each read, always with all eight parameters in the same order,
        ''' whether or not a criterion is Nothing.
        ''' </summary>
        ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                    Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                    Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    Helpers.ParameterHelper.CreateParameter("ProcessedByUID", SqlDbType.Int, ParameterDirection.Input, ProcessedByUID),
                    Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                    Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID)
                }
            End Get
        End Property
        ''' <summary>
        ''' Returns a separate list holding the same parameters as SQLParameters, so its count
        ''' always equals that list's count.
        ''' </summary>
        ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

#End Region

#Region "Construction"
        ''' <summary>
        ''' Leaves every criterion Nothing until the properties are set.
        ''' </summary>
        Public Sub New()
            MyBase.New()

        End Sub
        ''' <summary>
        ''' Arguments bind by position, so callers must pass the dates first and then the six IDs in
        ''' exactly this order.
        ''' </summary>
        Public Sub New(DateFrom As Date?, DateTo As Date?, AssetModelID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, ProcessedByUID As Integer?, ServiceContractID As Integer?, UserRoleID As Integer?)
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.AssetModelID = AssetModelID
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ProcessedByUID = ProcessedByUID
            Me.ServiceContractID = ServiceContractID
            Me.UserRoleID = UserRoleID
        End Sub

        ''' <summary>
        ''' Returns a new CacheItem and leaves this one unchanged; the given IDs replace the
        ''' source's IDs instead of narrowing them further, so passing Nothing removes a filter the
        ''' source had.
        ''' </summary>
        Public Overloads Function ApplyLinq(AssetModelID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, ProcessedByUID As Integer?, ServiceContractID As Integer?, UserRoleID As Integer?) As CacheItem

            ' The constructor copies the source's criteria; all six IDs are then overwritten, so
            ' only DateFrom and DateTo actually come from this item.
            Dim applied As New CacheItem(DateFrom, DateTo, Me.AssetModelID, Me.AssetTypeID, Me.ConsignmentClientID, Me.ProcessedByUID, Me.ServiceContractID, Me.UserRoleID)

            'This is a deep clone, will need to adjust the object parameters below
            applied.AssetModelID = AssetModelID
            ' Each assignment is unconditional, so a Nothing argument clears that criterion on the
            ' copy.
            applied.AssetTypeID = AssetTypeID
            applied.ConsignmentClientID = ConsignmentClientID
            applied.ProcessedByUID = ProcessedByUID
            applied.ServiceContractID = ServiceContractID
            applied.UserRoleID = UserRoleID

            ' Copies the inherited cache identity, expiry and procedure settings so the filtered
            ' copy expires and reports just like its source.
            applied.CacheItemID = CacheItemID
            applied.CacheExpiryMins = CacheExpiryMins
            applied.ExpiryDateTime = ExpiryDateTime
            applied.ProcName = ProcName
            applied.RootName = RootName
            applied.RootDisplayName = RootDisplayName
            applied.IsMaxRows = IsMaxRows

            ' Filters only when there are parameters; otherwise the branch below copies every row
            ' unchanged.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                ' Each clause is True when its criterion is Nothing and otherwise needs the column
                ' to equal it, and the clauses are joined with AndAlso. For example, with
                ' AssetTypeID = 5 and the rest Nothing, only rows whose ASSETTYPEID is 5 are kept.
                Dim AppliedData As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query here, inside the Try, not when Count and CopyToDataTable
                    ' read it below.
                    AppliedData = (From row In MasterData Where
                            (If(applied.AssetModelID Is Nothing, True, applied.AssetModelID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = applied.AssetModelID)) AndAlso
                            (If(applied.AssetTypeID Is Nothing, True, applied.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = applied.AssetTypeID)) AndAlso
                            (If(applied.ConsignmentClientID Is Nothing, True, applied.ConsignmentClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = applied.ConsignmentClientID)) AndAlso
                            (If(applied.ProcessedByUID Is Nothing, True, applied.ProcessedByUID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROCESSEDBYUID) = applied.ProcessedByUID)) AndAlso
                            (If(applied.ServiceContractID Is Nothing, True, applied.ServiceContractID.HasValue AndAlso row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = applied.ServiceContractID)) AndAlso
                            (If(applied.UserRoleID Is Nothing, True, applied.UserRoleID.HasValue AndAlso row.Field(Of Integer?)(Fields.USERROLEID) = applied.UserRoleID))
                            Select row).ToList()
                Catch ex As Exception
                    ' Wraps any failure, such as a missing column or a wrong column type, in an
                    ' exception naming this list and keeps the original as InnerException.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_OperativeSummarySubTotalList", ex)
                End Try

                ' CopyToDataTable throws when the sequence holds no rows, so an empty match has to
                ' take the other branch.
                If AppliedData IsNot Nothing AndAlso AppliedData.Count > 0 Then
                    applied.MasterData = AppliedData.CopyToDataTable
                Else
                    ' Clone copies the table's columns but no rows, so an empty result still has
                    ' the full schema.
                    applied.MasterData = MasterData.Clone
                End If
            Else
                ' Copy takes both schema and rows, so the new item does not share a table with the
                ' source.
                applied.MasterData = MasterData.Copy
            End If

            Return applied
        End Function
#End Region

#Region "Methods"

#End Region

    End Class

    ''' <summary>
    ''' Column names as they appear in MasterData; ApplyLinq reads the six ID columns through these
    ''' names, so a renamed column must be changed here.
    ''' </summary>
    Public Module Fields
        Public ASSETCHECKEDINCOUNT As String = "ASSETCHECKEDINCOUNT"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public DESTROYEDCOUNT As String = "DESTROYEDCOUNT"
        Public EXPECTEDORADDITIONALASSETCHECKEDINCOUNT As String = "EXPECTEDORADDITIONALASSETCHECKEDINCOUNT"
        Public FOREIGNASSETCHECKEDINCOUNT As String = "FOREIGNASSETCHECKEDINCOUNT"
        Public FUNCTIONALTESTCOUNT As String = "FUNCTIONALTESTCOUNT"
        Public FUNCTIONALTESTCRITICALFAILCOUNT As String = "FUNCTIONALTESTCRITICALFAILCOUNT"
        Public FUNCTIONALTESTNONCRITICALFAILCOUNT As String = "FUNCTIONALTESTNONCRITICALFAILCOUNT"
        Public FUNCTIONALTESTPASSEDWITHOUTREPAIRCOUNT As String = "FUNCTIONALTESTPASSEDWITHOUTREPAIRCOUNT"
        Public FUNCTIONALTESTPASSEDWITHREPAIRCOUNT As String = "FUNCTIONALTESTPASSEDWITHREPAIRCOUNT"
        Public LOADTESTCOUNT As String = "LOADTESTCOUNT"
        Public LOADTESTCRITICALFAILCOUNT As String = "LOADTESTCRITICALFAILCOUNT"
        Public LOADTESTNONCRITICALFAILCOUNT As String = "LOADTESTNONCRITICALFAILCOUNT"
        Public LOADTESTPASSEDWITHOUTREPAIRCOUNT As String = "LOADTESTPASSEDWITHOUTREPAIRCOUNT"
        Public LOADTESTPASSEDWITHREPAIRCOUNT As String = "LOADTESTPASSEDWITHREPAIRCOUNT"
        Public NOOFCAPSCOUNT As String = "NOOFCAPSCOUNT"
        Public PACKINGCOUNT As String = "PACKINGCOUNT"
        Public PACKINGCRITICALFAILCOUNT As String = "PACKINGCRITICALFAILCOUNT"
        Public PACKINGNONCRITICALFAILCOUNT As String = "PACKINGNONCRITICALFAILCOUNT"
        Public PACKINGPASSEDWITHOUTREPAIRCOUNT As String = "PACKINGPASSEDWITHOUTREPAIRCOUNT"
        Public PACKINGPASSEDWITHREPAIRCOUNT As String = "PACKINGPASSEDWITHREPAIRCOUNT"
        Public PAINTCHECKCOUNT As String = "PAINTCHECKCOUNT"
        Public PAINTCHECKCRITICALFAILCOUNT As String = "PAINTCHECKCRITICALFAILCOUNT"
        Public PAINTCHECKNONCRITICALFAILCOUNT As String = "PAINTCHECKNONCRITICALFAILCOUNT"
        Public PAINTCHECKPASSEDWITHOUTREPAIRCOUNT As String = "PAINTCHECKPASSEDWITHOUTREPAIRCOUNT"
        Public PAINTCHECKPASSEDWITHREPAIRCOUNT As String = "PAINTCHECKPASSEDWITHREPAIRCOUNT"
        Public PROCESSEDBYUID As String = "PROCESSEDBYUID"
        Public PROCESSEDDATE As String = "PROCESSEDDATE"
        Public PROCESSEDUSERINITIALS As String = "PROCESSEDUSERINITIALS"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public VISUALTESTCOUNT As String = "VISUALTESTCOUNT"
        Public VISUALTESTCRITICALFAILCOUNT As String = "VISUALTESTCRITICALFAILCOUNT"
        Public VISUALTESTNONCRITICALFAILCOUNT As String = "VISUALTESTNONCRITICALFAILCOUNT"
        Public VISUALTESTPASSEDWITHOUTREPAIRCOUNT As String = "VISUALTESTPASSEDWITHOUTREPAIRCOUNT"
        Public VISUALTESTPASSEDWITHREPAIRCOUNT As String = "VISUALTESTPASSEDWITHREPAIRCOUNT"
        Public USERROLEID As String = "USERROLEID"
        Public USERROLENAME As String = "USERROLENAME"
        Public SERVICETYPENAME As String = "SERVICETYPENAME"
        Public CHECKINPHOTOCOUNT As String = "CHECKINPHOTOCOUNT"
        Public DISPATCHORDERPICKCOUNT As String = "DISPATCHORDERPICKCOUNT"
        Public STOCKTAKEASSETCOUNT As String = "STOCKTAKEASSETCOUNT"
    End Module

End Namespace
