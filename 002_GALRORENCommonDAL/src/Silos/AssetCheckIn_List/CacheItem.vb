' Holds the filter values for the asset check-in list query, turns them into stored procedure
' parameters and inherits the cache bookkeeping from Framework.CacheItem. The nine nullable
' properties feed SQLParameters, which is rebuilt from their current values on every read, so they
' must be set before the parameters are taken for a database fetch. ApplyLinq then narrows
' MasterData that is already loaded, in memory, by five integer ID columns. It returns a separate
' CacheItem with its own table.
Imports Microsoft.Data

Namespace Silos.AssetCheckIn_List
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "SQL Parameters"
        Public Property DateFrom As Date?
        Public Property DateTo As Date?
        Public Property AssetModelID As Integer?
        Public Property BadgeClientID As Integer?
        Public Property LabelClientID As Integer?
        Public Property DBSearchText As String
        Public Property AssetTypeID As Integer?
        Public Property SalesOrderID As Integer?
        Public Property FilterConveyorStatusID As Integer?
#End Region

#Region "Properties"
        ''' <summary>
        ''' Builds a new list on every read, with one input parameter per filter property in
        ''' declaration order, so a property changed after an earlier read shows up in the next one.
        ''' </summary>
        ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                        Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                        Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                        Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                        Helpers.ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID),
                        Helpers.ParameterHelper.CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID),
                        Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                        Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                        Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
                        Helpers.ParameterHelper.CreateParameter("FilterConveyorStatusID", SqlDbType.Int, ParameterDirection.Input, FilterConveyorStatusID)}
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into a new list; ApplyLinq tests its count to decide whether to
        ''' filter MasterData.
        ''' </summary>
        ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
                _LinqParameters.AddRange(SQLParameters)
                Return _LinqParameters
            End Get
        End Property
#End Region

#Region "Constructors"
        Sub New()
        End Sub

        ''' <summary>
        ''' Sets all nine filters in one call; ApplyLinq uses it to carry the date range, search
        ''' text and conveyor status filter over to the new item.
        ''' </summary>
        Sub New(DateFrom As Date?, DateTo As Date?, AssetModelID As Integer?, BadgeClientID As Integer?, LabelClientID As Integer?, DBSearchText As String, AssetTypeID As Integer?, SalesOrderID As Integer?, FilterConveyorStatusID As Integer?)
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.AssetModelID = AssetModelID
            Me.BadgeClientID = BadgeClientID
            Me.LabelClientID = LabelClientID
            Me.DBSearchText = DBSearchText
            Me.AssetTypeID = AssetTypeID
            Me.SalesOrderID = SalesOrderID
            Me.FilterConveyorStatusID = FilterConveyorStatusID
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' NEW instance of cache item with linq filter.
        ''' </summary>
        Public Function ApplyLinq(AssetModelID As Integer?, BadgeClientID As Integer?, LabelClientID As Integer?, AssetTypeID As Integer?, SalesOrderID As Integer?) As CacheItem
            ' Starts the new item from this item's own filter values, so the date range, search
            ' text and conveyor status filter stay as they were for the loaded data, because those
            ' cannot be applied in memory here.
            Dim htmlColors As New CacheItem(DateFrom, DateTo, Me.AssetModelID, Me.BadgeClientID, Me.LabelClientID, DBSearchText, Me.AssetTypeID, Me.SalesOrderID, FilterConveyorStatusID)

            ' Overwrites the five ID filters with the arguments and copies the cache bookkeeping,
            ' so the new item reports the same cache ID, expiry, procedure and max-row flag as the
            ' data it was cut from.
            With htmlColors
                .AssetModelID = AssetModelID
                .BadgeClientID = BadgeClientID
                .LabelClientID = LabelClientID
                .AssetTypeID = AssetTypeID
                .SalesOrderID = SalesOrderID
                .CacheItemID = CacheItemID
                .CacheExpiryMins = CacheExpiryMins
                .ExpiryDateTime = ExpiryDateTime
                .ProcName = ProcName
                .RootName = RootName
                .RootDisplayName = RootDisplayName
                .IsMaxRows = IsMaxRows

                If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
                    Dim _LinqRows As IEnumerable(Of DataRow)
                    Try
                        ' A Nothing argument switches that column's test off. A set argument keeps
                        ' only rows whose column equals it, and a row with a null in that column
                        ' is dropped because the comparison yields Nothing, which Where treats as
                        ' false. For example, AssetModelID 5 with the other four Nothing keeps
                        ' just the rows whose ASSETMODELID is 5.
                        _LinqRows = (From row In MasterData
                                     Where (.AssetModelID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETMODELID) = .AssetModelID) _
                                     AndAlso (.BadgeClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.BADGECLIENTID) = .BadgeClientID) _
                                     AndAlso (.LabelClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.LABELCLIENTID) = .LabelClientID) _
                                     AndAlso (.AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = .AssetTypeID) _
                                     AndAlso (.SalesOrderID Is Nothing OrElse row.Field(Of Integer?)(Fields.SALESORDERID) = .SalesOrderID) _
                                     Select row).ToList()
                    Catch ex As Exception
                        ' Wraps any query failure, such as a column missing from MasterData, with
                        ' the silo name so the source is clear.
                        Throw New Exception("Linq filtering exception for AssetCheckIn_List", ex)
                    End Try
                    ' CopyToDataTable throws on an empty sequence, so a filter with no matches
                    ' gets a Clone instead, which has the same columns and no rows.
                    If Not _LinqRows Is Nothing AndAlso _LinqRows.Count > 0 Then
                        .MasterData = _LinqRows.CopyToDataTable
                    Else
                        .MasterData = MasterData.Clone
                    End If
                Else
                    ' Copy takes both the schema and the rows, leaving the new item with a table
                    ' of its own.
                    .MasterData = MasterData.Copy
                End If

            End With

            Return htmlColors

        End Function
#End Region

    End Class
End Namespace
