' Defines the column names and the cache entry for the SalesOrderLine_RepatAssetDecisionReviewList
' data set. A CacheItem holds a set of filter values and the result table in MasterData.
' SQLParameters turns the filter values into stored-procedure parameters. ApplyLinq builds a
' second entry by filtering the already loaded MasterData in memory with new filter values,
' reading each row by the names in Fields. The derived entry copies the source's cache metadata,
' so it stands for the same cached procedure with a narrower row set.
Imports System.Linq

Namespace Silos.SalesOrderLine_RepatAssetDecisionReviewList
    ''' <summary>
    ''' Each value equals its own name and must match a column in MasterData. ApplyLinq reads only
    ''' the ID, serial number and decision flag columns. The name and text columns are never read
    ''' here.
    ''' </summary>
    Public Module Fields
        Public ASSETID As String = "ASSETID"
        Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETSTATUSID As String = "ASSETSTATUSID"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public COMPOSITEREPATASSETDECISIONBYUID As String = "COMPOSITEREPATASSETDECISIONBYUID"
        Public COMPOSITEREPATASSETDECISIONDATE As String = "COMPOSITEREPATASSETDECISIONDATE"
        Public COMPOSITEREPATASSETDECISIONID As String = "COMPOSITEREPATASSETDECISIONID"
        Public COMPOSITEREPATASSETDECISIONNAME As String = "COMPOSITEREPATASSETDECISIONNAME"
        Public COMPOSITEREPATASSETDECISIONTEXT As String = "COMPOSITEREPATASSETDECISIONTEXT"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public HASSALESORDERID As String = "HASSALESORDERID"
        Public ISCOMPOSITELASTREPATASSETDECISION As String = "ISCOMPOSITELASTREPATASSETDECISION"
        Public LOCATIONID As String = "LOCATIONID"
        Public OWNERCLIENTID As String = "OWNERCLIENTID"
        Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
        Public PENDINGTRANSFERSALESORDERID As String = "PENDINGTRANSFERSALESORDERID"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public TRANSFERFROMSALESORDERNO As String = "TRANSFERFROMSALESORDERNO"
        Public TRANSFERTOSALESORDERNO As String = "TRANSFERTOSALESORDERNO"
        Public SHORTREPATASSETACTIONTEXT As String = "SHORTREPATASSETACTIONTEXT"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    End Module

    ''' <summary>
    ''' One instance pairs the filter values used to fetch the data with the DataTable they
    ''' produced.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' A new list is built on every read, with one parameter per filter property in a fixed
        ''' order. IsCompositeLastRepatAssetDecision is a Boolean, so its Bit parameter always
        ''' carries a value. The decision date is sent as SqlDbType.Date, which drops any time part
        ''' on the server side.
        ''' </summary>
        Public Overloads ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
                {GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetStatusID", SqlDbType.Int, ParameterDirection.Input, AssetStatusID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CompositeRepatAssetDecisionByUID", SqlDbType.Int, ParameterDirection.Input, CompositeRepatAssetDecisionByUID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CompositeRepatAssetDecisionDate", SqlDbType.Date, ParameterDirection.Input, CompositeRepatAssetDecisionDate),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CompositeRepatAssetDecisionID", SqlDbType.Int, ParameterDirection.Input, CompositeRepatAssetDecisionID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsCompositeLastRepatAssetDecision", SqlDbType.Bit, ParameterDirection.Input, IsCompositeLastRepatAssetDecision),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID)}
            End Get
        End Property

        ''' <summary>
        ''' This copies SQLParameters into a new list, so callers can add to it without touching the
        ''' parameter set. SQLParameters always yields ten entries, so the count check in ApplyLinq
        ''' passes whenever this property is the one used.
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim l As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                l.AddRange(SQLParameters)
                Return l
            End Get
        End Property

#Region " Properties "
        ''' <summary>
        ''' For each nullable filter, Nothing means "no filter on this column" in ApplyLinq.
        ''' </summary>
        Public Property AssetModelID As System.Nullable(Of Integer)
        Public Property AssetSerialNo As String
        Public Property AssetStatusID As System.Nullable(Of Integer)
        Public Property AssetTypeID As System.Nullable(Of Integer)
        Public Property CompositeRepatAssetDecisionByUID As System.Nullable(Of Integer)
        Public Property CompositeRepatAssetDecisionDate As System.Nullable(Of Date)
        Public Property CompositeRepatAssetDecisionID As System.Nullable(Of Integer)
        ''' <summary>
        ''' Only True filters rows; False lets every row through, so this filter can't select rows
        ''' where the flag is false.
        ''' </summary>
        Public Property IsCompositeLastRepatAssetDecision As Boolean
        Public Property LocationID As System.Nullable(Of Integer)
        Public Property OwnerClientID As System.Nullable(Of Integer)

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Leaves every nullable filter as Nothing and the flag False, which means no filtering at
        ''' all.
        ''' </summary>
        Public Sub New()


        End Sub
        ''' <summary>
        ''' Argument order matches the property order and the SQLParameters order, and ApplyLinq
        ''' relies on that order when it copies this item.
        ''' </summary>
        Public Sub New(ByVal AssetModelID As System.Nullable(Of Integer), ByVal AssetSerialNo As String, ByVal AssetStatusID As System.Nullable(Of Integer), ByVal AssetTypeID As System.Nullable(Of Integer), ByVal CompositeRepatAssetDecisionByUID As System.Nullable(Of Integer), ByVal CompositeRepatAssetDecisionDate As System.Nullable(Of Date), ByVal CompositeRepatAssetDecisionID As System.Nullable(Of Integer), ByVal IsCompositeLastRepatAssetDecision As Boolean, ByVal LocationID As System.Nullable(Of Integer), ByVal OwnerClientID As System.Nullable(Of Integer))
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetStatusID = AssetStatusID
            Me.AssetTypeID = AssetTypeID
            Me.CompositeRepatAssetDecisionByUID = CompositeRepatAssetDecisionByUID
            Me.CompositeRepatAssetDecisionDate = CompositeRepatAssetDecisionDate
            Me.CompositeRepatAssetDecisionID = CompositeRepatAssetDecisionID
            Me.IsCompositeLastRepatAssetDecision = IsCompositeLastRepatAssetDecision
            Me.LocationID = LocationID
            Me.OwnerClientID = OwnerClientID

        End Sub
#End Region

        ''' <summary>
        ''' The filter is built from the arguments, not from this item's own filter values. The
        ''' decision date is not an argument, so the new item keeps this item's date, and the date
        ''' never limits rows.
        ''' </summary>
        Public Overloads Function ApplyLinq(ByVal AssetModelID As System.Nullable(Of Integer),
                 ByVal AssetSerialNo As String,
                 ByVal AssetStatusID As System.Nullable(Of Integer),
                 ByVal AssetTypeID As System.Nullable(Of Integer),
                 ByVal CompositeRepatAssetDecisionByUID As System.Nullable(Of Integer),
                 ByVal CompositeRepatAssetDecisionID As System.Nullable(Of Integer),
                 ByVal IsCompositeLastRepatAssetDecision As Boolean,
                 ByVal LocationID As System.Nullable(Of Integer),
                 ByVal OwnerClientID As System.Nullable(Of Integer)) As CacheItem
            ' Copying every current value first is what carries CompositeRepatAssetDecisionDate
            ' across. The lines that follow overwrite the nine filter values that were passed in.
            Dim ret As New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetStatusID, Me.AssetTypeID, Me.CompositeRepatAssetDecisionByUID, Me.CompositeRepatAssetDecisionDate, Me.CompositeRepatAssetDecisionID, Me.IsCompositeLastRepatAssetDecision, Me.LocationID, Me.OwnerClientID)
            ret.AssetModelID = AssetModelID
            ret.AssetSerialNo = AssetSerialNo
            ret.AssetStatusID = AssetStatusID
            ret.AssetTypeID = AssetTypeID
            ret.CompositeRepatAssetDecisionByUID = CompositeRepatAssetDecisionByUID
            ret.CompositeRepatAssetDecisionID = CompositeRepatAssetDecisionID
            ret.IsCompositeLastRepatAssetDecision = IsCompositeLastRepatAssetDecision
            ret.LocationID = LocationID
            ret.OwnerClientID = OwnerClientID

            ' The cache identity, expiry and procedure details are copied unchanged, so the
            ' filtered item expires with its source.
            ret.CacheItemID = Me.CacheItemID
            ret.CacheExpiryMins = Me.CacheExpiryMins
            ret.ExpiryDateTime = Me.ExpiryDateTime
            ret.ProcName = Me.ProcName
            ret.RootName = Me.RootName
            ret.RootDisplayName = Me.RootDisplayName
            ret.IsMaxRows = Me.IsMaxRows


            'Apply Linq
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                ' The variable is declared outside the Try so the code after the block can read
                ' it. For example, with AssetModelID = 5 and every other filter Nothing or False,
                ' only rows whose ASSETMODELID is 5 remain. Rows with a null model ID fall out,
                ' because the nullable comparison gives Nothing. The serial number match ignores
                ' case: "ab12" matches "AB12". A null serial is treated as "", so it matches
                ' nothing but an empty filter.
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query here. Rows are evaluated inside this Try block, not when
                    ' rows.Count and CopyToDataTable read it below.
                    rows = (From row In Me.MasterData
                               Where (AssetModelID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETMODELID) = AssetModelID) AndAlso
                               (AssetSerialNo Is Nothing OrElse If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = AssetSerialNo.ToUpper) AndAlso
                               (AssetStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETSTATUSID) = AssetStatusID) AndAlso
                               (AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = AssetTypeID) AndAlso
                               (CompositeRepatAssetDecisionByUID Is Nothing OrElse row.Field(Of Integer?)(Fields.COMPOSITEREPATASSETDECISIONBYUID) = CompositeRepatAssetDecisionByUID) AndAlso
                               (CompositeRepatAssetDecisionID Is Nothing OrElse row.Field(Of Integer?)(Fields.COMPOSITEREPATASSETDECISIONID) = CompositeRepatAssetDecisionID) AndAlso
                               (IsCompositeLastRepatAssetDecision = False OrElse row.Field(Of Boolean)(Fields.ISCOMPOSITELASTREPATASSETDECISION) = IsCompositeLastRepatAssetDecision) AndAlso
                               (LocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.LOCATIONID) = LocationID) AndAlso
                               (OwnerClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.OWNERCLIENTID) = OwnerClientID)
                               Select row).ToList()
                Catch ex As Exception
                    ' A missing column, or a column whose type doesn't fit the Field type, fails
                    ' here. The original error is kept as the inner exception, and the data set
                    ' name is added to the message.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_RepatAssetDecisionReviewList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so the no-match case must take the
                ' other branch.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' The new table is built from the matched rows' values, so edits to it don't
                    ' reach this item's MasterData.
                    ret.MasterData = rows.CopyToDataTable
                Else
                    ' Clone copies the columns but no rows, so callers still get the full schema
                    ' when nothing matched.
                    ret.MasterData = Me.MasterData.Clone()
                End If
            Else
                ' Copy takes the schema and all the rows into a separate table, so the two items
                ' never share a DataTable.
                ret.MasterData = Me.MasterData.Copy
            End If

            ' This item's own filters and MasterData stay unchanged; only the returned item holds
            ' the narrowed rows.
            Return ret
        End Function

    End Class

End Namespace
