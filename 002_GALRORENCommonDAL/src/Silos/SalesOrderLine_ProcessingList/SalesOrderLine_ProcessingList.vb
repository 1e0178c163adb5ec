' Holds one cached result of the sales order line processing list along with the arguments that
' produced it, and derives narrower results from it in memory. The constructor and properties
' record a date range and five optional IDs. SQLParameters turns all seven into typed input
' parameters for the database call. ApplyLinq builds a new CacheItem that keeps this item's date
' range and consignment client, swaps in four new ID filters, and fills its MasterData with the
' matching rows of the current table. The Fields module supplies the column names the filter
' reads.
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_ProcessingList

    ''' <summary>
    ''' The inherited members used below (MasterData, CacheItemID, CacheExpiryMins, ExpiryDateTime,
    ''' ProcName, RootName, RootDisplayName, IsMaxRows) are copied onto every item that ApplyLinq
    ''' returns.
    ''' </summary>
    Public Class CacheItem : Inherits Framework.CacheItem

        ''' <summary>
        ''' The date range is sent as SqlDbType.Date parameters; ApplyLinq copies it unchanged and
        ''' never filters rows by it.
        ''' </summary>
        Public Property DateFrom As Nullable(Of Date)
        Public Property DateTo As Nullable(Of Date)

#Region "CacheItem Linq Filters"

        ''' <summary>
        ''' ApplyLinq matches only ASSETMODELID, ASSETTYPEID, SERVICECONTRACTID and SERVICETYPEID in
        ''' memory; ConsignmentClientID is sent to the database and carried over, but rows are not
        ''' filtered on it.
        ''' </summary>
        Public Property AssetModelID As Nullable(Of Integer)
        Public Property AssetTypeID As Nullable(Of Integer)
        Public Property ConsignmentClientID As Nullable(Of Integer)
        Public Property ServiceContractID As Nullable(Of Integer)
        Public Property ServiceTypeID As Nullable(Of Integer)

#End Region

        ''' <summary>
        ''' Leaves every property Nothing, so SQLParameters would hand Nothing to CreateParameter
        ''' for each of the seven values.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal DateFrom As Nullable(Of Date), ByVal DateTo As Nullable(Of Date), ByVal AssetModelID As Nullable(Of Integer), ByVal AssetTypeID As Nullable(Of Integer), ByVal ConsignmentClientID As Nullable(Of Integer), ByVal ServiceContractID As Nullable(Of Integer), ByVal ServiceTypeID As Nullable(Of Integer))
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.AssetModelID = AssetModelID
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ServiceContractID = ServiceContractID
            Me.ServiceTypeID = ServiceTypeID
        End Sub

        ''' <summary>
        ''' Builds a new list on every read, in a fixed order: the two dates typed as Date, then the
        ''' five IDs typed as Int, all input-only.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                    Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                    Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                    Helpers.ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a fresh list of the seven parameters that SQLParameters has just built. Its
        ''' Count is seven on every read, and callers may change the list without affecting another
        ''' read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a new item and leaves this one untouched. A Nothing argument means no filter on
        ''' that column, even if this item had one, because the constructor first copies this item's
        ''' four IDs and the With block then replaces them with the arguments. For example,
        ''' ApplyLinq(5, Nothing, Nothing, 2) keeps rows whose ASSETMODELID is 5 and SERVICETYPEID
        ''' is 2, whatever their asset type or contract. Rows come from this item's MasterData, so
        ''' filtering an already-filtered item can only narrow it further.
        ''' </summary>
        Public Function ApplyLinq(ByVal AssetModelID As Nullable(Of Integer), ByVal AssetTypeID As Nullable(Of Integer), ByVal ServiceContractID As Nullable(Of Integer), ByVal ServiceTypeID As Nullable(Of Integer)) As CacheItem

            Dim cachePool As New CacheItem(DateFrom, DateTo, Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID, Me.ServiceContractID, Me.ServiceTypeID) With {
                .AssetModelID = AssetModelID,
                .AssetTypeID = AssetTypeID,
                .ServiceContractID = ServiceContractID,
                .ServiceTypeID = ServiceTypeID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            ' LinqParameters is rebuilt on each of these two reads.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim filteredTable As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query here. Rows are read and the Field casts run inside this
                    ' Try, not when Count and CopyToDataTable read it below.
                    filteredTable = MasterData.AsEnumerable.Where(
                                        Function(row)
                                            ' Each clause passes when its argument is Nothing, so
                                            ' a call with all four arguments Nothing keeps every
                                            ' row.
                                            Return (cachePool.AssetModelID Is Nothing OrElse (row.Field(Of Integer?)(Fields.ASSETMODELID) = cachePool.AssetModelID)) AndAlso
                                                   (cachePool.AssetTypeID Is Nothing OrElse (row.Field(Of Integer?)(Fields.ASSETTYPEID) = cachePool.AssetTypeID)) AndAlso
                                                   (cachePool.ServiceContractID Is Nothing OrElse (row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = cachePool.ServiceContractID)) AndAlso
                                                   (cachePool.ServiceTypeID Is Nothing OrElse (row.Field(Of Integer?)(Fields.SERVICETYPEID) = cachePool.ServiceTypeID))
                                        End Function).Select(Function(row) row).ToList()
                Catch ex As Exception
                    ' The original error is kept as InnerException, and the new message names this
                    ' silo so the caller can tell which list failed.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_ProcessingList", ex)
                End Try

                ' Count and CopyToDataTable read the list, so the filter runs once, in the Try.
                ' CopyToDataTable throws on an empty sequence, which is why an empty result takes
                ' the Clone branch.
                If filteredTable IsNot Nothing AndAlso filteredTable.Count > 0 Then
                    ' CopyToDataTable makes a new table with the source schema and copies of the
                    ' kept rows, so the result shares no rows with this item.
                    cachePool.MasterData = filteredTable.CopyToDataTable
                Else
                    ' Clone copies the columns and constraints without rows, so a filter that
                    ' matches nothing still returns a table that callers can read by the Fields
                    ' names.
                    cachePool.MasterData = MasterData.Clone
                End If

            Else
                ' Copy duplicates the schema and every row, so the returned item still owns its
                ' own table.
                cachePool.MasterData = MasterData.Copy
            End If

            Return cachePool

        End Function

    End Class

    ''' <summary>
    ''' Column names in MasterData, read by name; ApplyLinq reads four of them. If a column is
    ''' renamed in the database result, it must be renamed here too, or the Field reads in ApplyLinq
    ''' throw at run time and are wrapped in the filtering exception.
    ''' </summary>
    Public Module Fields

        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public DESTROYEDDATE As String = "DESTROYEDDATE"
        Public DISPATCHEDDATE As String = "DISPATCHEDDATE"
        Public DISPATCHORDERNOTEXT As String = "DISPATCHORDERNOTEXT"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public ISFUNCTIONALTESTCRITICALFAIL As String = "ISFUNCTIONALTESTCRITICALFAIL"
        Public ISFUNCTIONALTESTFAIL As String = "ISFUNCTIONALTESTFAIL"
        Public ISFUNCTIONALTESTPASS As String = "ISFUNCTIONALTESTPASS"
        Public ISFUNCTIONALTESTPASSAFTERREPAIR As String = "ISFUNCTIONALTESTPASSAFTERREPAIR"
        Public ISLOADTESTCRITICALFAIL As String = "ISLOADTESTCRITICALFAIL"
        Public ISLOADTESTFAIL As String = "ISLOADTESTFAIL"
        Public ISLOADTESTPASS As String = "ISLOADTESTPASS"
        Public ISLOADTESTPASSAFTERREPAIR As String = "ISLOADTESTPASSAFTERREPAIR"
        Public ISPACKINGCRITICALFAIL As String = "ISPACKINGCRITICALFAIL"
        Public ISPACKINGFAIL As String = "ISPACKINGFAIL"
        Public ISPACKINGPASS As String = "ISPACKINGPASS"
        Public ISPACKINGPASSAFTERREPAIR As String = "ISPACKINGPASSAFTERREPAIR"
        Public ISVISUALTESTCRITICALFAIL As String = "ISVISUALTESTCRITICALFAIL"
        Public ISVISUALTESTFAIL As String = "ISVISUALTESTFAIL"
        Public ISVISUALTESTPASS As String = "ISVISUALTESTPASS"
        Public ISVISUALTESTPASSAFTERREPAIR As String = "ISVISUALTESTPASSAFTERREPAIR"
        Public ASSETREPORTSTATUSNAME As String = "ASSETREPORTSTATUSNAME"
        Public COMPOSITEPROCESSINGCOMPLETEDATE As String = "COMPOSITEPROCESSINGCOMPLETEDATE"
        Public TRANSFERFROMORIGINATORCLIENTNAME As String = "TRANSFERFROMORIGINATORCLIENTNAME"
        Public TRANSFERFROMSALESORDERNO As String = "TRANSFERFROMSALESORDERNO"
        Public TRANSFERTOSALESORDERNO As String = "TRANSFERTOSALESORDERNO"
        Public SERVICETYPEID As String = "SERVICETYPEID"
        Public SERVICETYPENAME As String = "SERVICETYPENAME"
        Public HASPROCESSINGCOMPLETE As String = "HASPROCESSINGCOMPLETE"
        Public HASFUNCTIONALTESTCOMPLETE As String = "HASFUNCTIONALTESTCOMPLETE"
        Public HASLOADTESTCOMPLETE As String = "HASLOADTESTCOMPLETE"
        Public HASPACKINGCOMPLETE As String = "HASPACKINGCOMPLETE"
        Public HASVISUALTESTCOMPLETE As String = "HASVISUALTESTCOMPLETE"
        Public HASCLEANINGCHECKCOMPLETE As String = "HASCLEANINGCHECKCOMPLETE"
        Public ISCLEANINGCHECKCRITICALFAIL As String = "ISCLEANINGCHECKCRITICALFAIL"
        Public ISCLEANINGCHECKFAIL As String = "ISCLEANINGCHECKFAIL"
        Public ISCLEANINGCHECKPASS As String = "ISCLEANINGCHECKPASS"
        Public ISCLEANINGCHECKPASSAFTERREPAIR As String = "ISCLEANINGCHECKPASSAFTERREPAIR"
        Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
        Public DISPATCHLAYERSTOCKLOCATIONNAME As String = "DISPATCHLAYERSTOCKLOCATIONNAME"
        Public DISPATCHPALLETSTOCKLOCATIONNAME As String = "DISPATCHPALLETSTOCKLOCATIONNAME"
        Public INSTOCKHANDLINGUNITSTOCKLOCATIONNAME As String = "INSTOCKHANDLINGUNITSTOCKLOCATIONNAME"
        Public INSTOCKSTOCKCAGESTOCKLOCATIONNAME As String = "INSTOCKSTOCKCAGESTOCKLOCATIONNAME"
        Public INSTOCKSTOCKLAYERSTOCKLOCATIONNAME As String = "INSTOCKSTOCKLAYERSTOCKLOCATIONNAME"

    End Module

End Namespace
