Imports GALROREN.Common.Helpers

Namespace Silos.DestructionCertificate_WebList
''' <summary>
''' Holds one search's parameters and result table; API.Get compares these parameters to decide
''' whether an entry can be reused.
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property DBSearchText As String
    Public Property DestroyedDateFrom As Date?
    Public Property DestroyedDateTo As Date?
    Public Property AssetTypeID As Integer?
    Public Property ConsignmentClientID As Integer?
    Public Property SalesOrderNo As Integer?

    'Declare so the SQLParameters can be gathered outside of the class
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Builds a new list on every read. Names must match the stored procedure's parameter
            ' names.
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
        DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
        DAL.Helpers.ParameterHelper.CreateParameter("DestroyedDateFrom", SqlDbType.Date, ParameterDirection.Input, DestroyedDateFrom),
        DAL.Helpers.ParameterHelper.CreateParameter("DestroyedDateTo", SqlDbType.Date, ParameterDirection.Input, DestroyedDateTo),
        DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
        DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
        DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderNo)}
        End Get
    End Property

    'Return sql parameters for the linq procedure
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' Always holds the six SQL parameters, so the count check in ApplyLinq is always true
            ' and filtering always runs.
            Dim Params = New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Params.AddRange(SQLParameters)
            Return Params
        End Get
    End Property


    Sub New()

    End Sub
    Sub New(DBSearchText As String, ByVal DestroyedDateFrom As Date?, ByVal DestroyedDateTo As Date?, ByVal AssetTypeID As Integer?, ByVal ConsignmentClientID As Integer?, ByVal SalesOrderNo As Integer?)
        Me.DBSearchText = DBSearchText
        Me.DestroyedDateFrom = DestroyedDateFrom
        Me.DestroyedDateTo = DestroyedDateTo
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.SalesOrderNo = SalesOrderNo
    End Sub

    'Applies LINq Filters, arranges and copies the output data to a data table to be loaded into a cache item for dalling
    Public Function ApplyLinq(ByVal AssetTypeID As Integer?, ByVal ConsignmentClientID As Integer?, ByVal WebUID As Integer?) As CacheItem
        Dim WebRowSecurityCIDs As List(Of Integer?) = Nothing


        Dim oItem As New CacheItem(DBSearchText, DestroyedDateFrom, DestroyedDateTo, Me.AssetTypeID, Me.ConsignmentClientID, SalesOrderNo)

        ' The caller's values replace the ones from this entry, so a broader cached entry is
        ' narrowed to the request.
        oItem.AssetTypeID = AssetTypeID
        oItem.ConsignmentClientID = ConsignmentClientID

        oItem.CacheItemID = CacheItemID
        oItem.CacheExpiryMins = CacheExpiryMins
        oItem.ExpiryDateTime = ExpiryDateTime
        oItem.ProcName = ProcName

        oItem.RootName = RootName
        oItem.RootDisplayName = RootDisplayName
        oItem.IsMaxRows = IsMaxRows


        'Sometimes data needs to be filtered in a LINQ statement
        WebRowSecurityCIDs = New List(Of Integer?)
        ' Looked up on every call with a WebUID, including cache hits.
        If WebUID.HasValue Then WebRowSecurityCIDs = GALROREN.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

        'copy data from the cache data into the new cache instance and discard the outer Cacheitem instance use LINQ
        If WebUID.HasValue OrElse
            (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then

            'Up to now only linq parameters are supported, ie use the master data to create a DrillData using linq

            'LinqParameters(Of ...) where necessary SQL was bypassed, build  the DRILLDATA datarable by looping through the MASTERTABLE
            'get parent records that match the search parameters, remember if first parent record is less than plist row start first search then must select child records
            'caution, recieved parameters may be 0 for top row paging
            Dim DRow As IEnumerable(Of DataRow)
            Try
                ' Rows with no CLIENTID pass the client check. A row with no ASSETTYPEID or
                ' CONSIGNMENTCLIENTID fails when that filter is set, since comparing with Nothing
                ' is not True.
                DRow = (From row In MasterData
            Where ((Not WebUID.HasValue OrElse (Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse WebRowSecurityCIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))) AndAlso
                    (Not oItem.AssetTypeID.HasValue OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = oItem.AssetTypeID) AndAlso
                    (Not oItem.ConsignmentClientID.HasValue OrElse row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = oItem.ConsignmentClientID))
            Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for DestructionCertificate_WebList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no matches give a clone with the
            ' same columns and no rows.
            If DRow IsNot Nothing AndAlso DRow.Count > 0 Then
                oItem.MasterData = DRow.CopyToDataTable
            Else
                oItem.MasterData = MasterData.Clone
            End If

        Else
            'just copy the master table, the presort is ok
            oItem.MasterData = MasterData.Copy
        End If

        Return oItem

    End Function


End Class
End Namespace
