' Holds one cached result set of the operative summary query together with the eight filter values
' that produced it. SQLParameters turns those filters into stored-procedure parameters, and
' ApplyLinq turns a cached table into the caller's result. It narrows the rows by ProcessedByUID
' and UserRoleID and returns a new item with its own DataTable, which leaves the cached data
' intact.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_OperativeSummaryTotalList

    ''' <summary>
    ''' Adds the query's filter values to the shared cache fields of the base class, such as
    ''' MasterData, ExpiryDateTime and IsMaxRows.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property DateFrom As Date?
        Public Property DateTo As Date?
        Public Property AssetModelID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property ProcessedByUID As Integer?
        Public Property ServiceContractID As Integer?
        Public Property UserRoleID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, with the eight filters in a fixed order and named after
        ''' the procedure's parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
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
        ''' A new list holding another freshly built set of the same eight parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies each filter argument unchanged; a Nothing stays Nothing.
        ''' </summary>
        Public Sub New(DateFrom As Date?,
                       DateTo As Date?,
                       AssetModelID As Integer?,
                       AssetTypeID As Integer?,
                       ConsignmentClientID As Integer?,
                       ProcessedByUID As Integer?,
                       ServiceContractID As Integer?,
                       UserRoleID As Integer?)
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
        ''' Called on the cached entry with the caller's own two filter values, which may be
        ''' narrower than the ones the entry was fetched with.
        ''' </summary>
        Public Function ApplyLinq(ProcessedByUID As Integer?,
                                  UserRoleID As Integer?) As CacheItem

            Dim filteredItem As New CacheItem(Me.DateFrom,
                                              Me.DateTo,
                                              Me.AssetModelID,
                                              Me.AssetTypeID,
                                              Me.ConsignmentClientID,
                                              Me.ProcessedByUID,
                                              Me.ServiceContractID,
                                              Me.UserRoleID)

            ' The result reports the caller's filters rather than the wider ones used for the
            ' fetch.
            filteredItem.ProcessedByUID = ProcessedByUID
            filteredItem.UserRoleID = UserRoleID

            ' Cache metadata is copied so the caller can see expiry and the row cap; MasterData is
            ' set below.
            filteredItem.CacheItemID = CacheItemID
            filteredItem.CacheExpiryMins = CacheExpiryMins
            filteredItem.ExpiryDateTime = ExpiryDateTime
            filteredItem.ProcName = ProcName
            filteredItem.RootName = RootName
            filteredItem.RootDisplayName = RootDisplayName
            filteredItem.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim rows As IEnumerable(Of DataRow)

                Try
                    ' A filter left as Nothing keeps every row. When a filter is set, a row with a
                    ' null value in that column compares to Nothing, and Where treats Nothing as
                    ' False, so that row is dropped.
                    rows = (From row In MasterData.AsEnumerable
                           Where (Not filteredItem.ProcessedByUID.HasValue OrElse (filteredItem.ProcessedByUID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROCESSEDBYUID) = filteredItem.ProcessedByUID)) _
                           AndAlso (Not filteredItem.UserRoleID.HasValue OrElse (filteredItem.UserRoleID.HasValue AndAlso row.Field(Of Integer?)(Fields.USERROLEID) = filteredItem.UserRoleID))
                           Select row).ToList()
                Catch ex As Exception
                    ' Wraps any failure, such as a missing column or no MasterData, and keeps the
                    ' original as the inner exception.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_OperativeSummaryTotalList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone
                ' supplies an empty table with the same columns.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    filteredItem.MasterData = rows.CopyToDataTable
                Else
                    filteredItem.MasterData = MasterData.Clone 'ensure an empty data table is returned
                End If

            Else
                ' Copy duplicates the schema and rows, so the caller cannot alter the cached
                ' table.
                filteredItem.MasterData = MasterData.Copy 'return source data
            End If

            Return filteredItem

        End Function

    End Class

    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads PROCESSEDBYUID and USERROLEID
    ''' through these names.
    ''' </summary>
    Public Module Fields
        Public ASSETCHECKEDINCOUNT As String = "ASSETCHECKEDINCOUNT"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public DESTROYEDCOUNT As String = "DESTROYEDCOUNT"
        Public FUNCTIONALTESTCOUNT As String = "FUNCTIONALTESTCOUNT"
        Public LOADTESTCOUNT As String = "LOADTESTCOUNT"
        Public PACKINGCOUNT As String = "PACKINGCOUNT"
        Public PAINTCHECKCOUNT As String = "PAINTCHECKCOUNT"
        Public PROCESSEDBYUID As String = "PROCESSEDBYUID"
        Public PROCESSEDDATE As String = "PROCESSEDDATE"
        Public PROCESSEDUSERINITIALS As String = "PROCESSEDUSERINITIALS"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public VISUALTESTCOUNT As String = "VISUALTESTCOUNT"
        Public USERROLEID As String = "USERROLEID"
        Public USERROLENAME As String = "USERROLENAME"
        Public CHECKINPHOTOCOUNT As String = "CHECKINPHOTOCOUNT"
        Public DISPATCHORDERPICK As String = "DISPATCHORDERPICK"
        Public STOCKTAKEASSETCOUNT As String = "STOCKTAKEASSETCOUNT"
        Public CAPSAPPLIEDCOUNT As String = "CAPSAPPLIEDCOUNT"
    End Module

End Namespace
