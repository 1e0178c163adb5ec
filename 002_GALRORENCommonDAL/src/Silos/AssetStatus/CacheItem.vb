' Holds one cached AssetStatus query: eight filter values, the stored-procedure parameters built
' from them, and MasterData rows from the framework cache item it inherits. SQLParameters turns
' the current filter values into eight input parameters, and LinqParameters wraps the same entries
' in a new list. ApplyLinq builds a second item that shares this item's cache metadata but carries
' new filter values and only the MasterData rows that pass them. This item's own table is left
' unchanged.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetStatus
''' <summary>
''' Nothing validates the filter properties, and a flag left at its default of False places no limit
''' on rows in ApplyLinq.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' In ApplyLinq, a Nothing status argument places no limit on the status column.
    ''' </summary>
    Private _AssetStatusID? As Integer
    Public Property AssetStatusID As Integer?
        Get
            Return _AssetStatusID
        End Get
        Set(value As Integer?)
            _AssetStatusID = value
        End Set
    End Property

    Private _CanBeServiceContractTransfer As Boolean
    Public Property CanBeServiceContractTransfer As Boolean
        Get
            Return _CanBeServiceContractTransfer
        End Get
        Set(value As Boolean)
            _CanBeServiceContractTransfer = value
        End Set
    End Property

    Private _IsAllCheckedInAndNotTransferred As Boolean
    Public Property IsAllCheckedInAndNotTransferred As Boolean
        Get
            Return _IsAllCheckedInAndNotTransferred
        End Get
        Set(value As Boolean)
            _IsAllCheckedInAndNotTransferred = value
        End Set
    End Property

    Private _IsAllInStock As Boolean
    Public Property IsAllInStock As Boolean
        Get
            Return _IsAllInStock
        End Get
        Set(value As Boolean)
            _IsAllInStock = value
        End Set
    End Property

    Private _IsNotComposite As Boolean
    Public Property IsNotComposite As Boolean
        Get
            Return _IsNotComposite
        End Get
        Set(value As Boolean)
            _IsNotComposite = value
        End Set
    End Property

    Private _CanBeDispatchApproval As Boolean
    Public Property CanBeDispatchApproval As Boolean
        Get
            Return _CanBeDispatchApproval
        End Get
        Set(value As Boolean)
            _CanBeDispatchApproval = value
        End Set
    End Property

    ''' <summary>
    ''' ApplyLinq takes no argument for this flag. The filtered copy keeps this item's value, and
    ''' rows are never tested against it.
    ''' </summary>
    Private _CompositeCanBeDestructionApproval As Boolean
    Public Property CompositeCanBeDestructionApproval As Boolean
        Get
            Return _CompositeCanBeDestructionApproval
        End Get
        Set(value As Boolean)
            _CompositeCanBeDestructionApproval = value
        End Set
    End Property

    Private _IsAllRepatAsset As Boolean
    Public Property IsAllRepatAsset As Boolean
        Get
            Return _IsAllRepatAsset
        End Get
        Set(value As Boolean)
            _IsAllRepatAsset = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every read from fresh CreateParameter calls, so each caller gets a new list that
    ''' reflects the current property values. Flags are sent as SQL bit and the nullable ID as int.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

                params.Add(ParameterHelper.CreateParameter("AssetStatusID", SqlDbType.Int, ParameterDirection.Input, AssetStatusID))
                params.Add(ParameterHelper.CreateParameter("CanBeServiceContractTransfer", SqlDbType.Bit, ParameterDirection.Input, CanBeServiceContractTransfer))
                params.Add(ParameterHelper.CreateParameter("IsAllCheckedInAndNotTransferred", SqlDbType.Bit, ParameterDirection.Input, IsAllCheckedInAndNotTransferred))
                params.Add(ParameterHelper.CreateParameter("IsAllInStock", SqlDbType.Bit, ParameterDirection.Input, IsAllInStock))
                params.Add(ParameterHelper.CreateParameter("IsNotComposite", SqlDbType.Bit, ParameterDirection.Input, IsNotComposite))
                params.Add(ParameterHelper.CreateParameter("CanBeDispatchApproval", SqlDbType.Bit, ParameterDirection.Input, CanBeDispatchApproval))
                params.Add(ParameterHelper.CreateParameter("CompositeCanBeDestructionApproval", SqlDbType.Bit, ParameterDirection.Input, CompositeCanBeDestructionApproval))
                params.Add(ParameterHelper.CreateParameter("IsAllRepatAsset", SqlDbType.Bit, ParameterDirection.Input, IsAllRepatAsset))

            Return params
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the entries SQLParameters built on this read, so callers can
    ''' change the list without affecting later reads.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    ''' <summary>
    ''' Leaves AssetStatusID as Nothing and every flag False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Sets all eight filters through the properties, in parameter order.
    ''' </summary>
    Public Sub New(
            ByVal AssetStatusID As Integer?,
            ByVal CanBeServiceContractTransfer As Boolean,
            ByVal IsAllCheckedInAndNotTransferred As Boolean,
            ByVal IsAllInStock As Boolean,
            ByVal IsNotComposite As Boolean,
            ByVal CanBeDispatchApproval As Boolean,
            ByVal CompositeCanBeDestructionApproval As Boolean,
            ByVal IsAllRepatAsset As Boolean)

        MyBase.New()

        Me.AssetStatusID = AssetStatusID
        Me.CanBeServiceContractTransfer = CanBeServiceContractTransfer
        Me.IsAllCheckedInAndNotTransferred = IsAllCheckedInAndNotTransferred
        Me.IsAllInStock = IsAllInStock
        Me.IsNotComposite = IsNotComposite
        Me.CanBeDispatchApproval = CanBeDispatchApproval
        Me.CompositeCanBeDestructionApproval = CompositeCanBeDestructionApproval
        Me.IsAllRepatAsset = IsAllRepatAsset
    End Sub

#Region "ApplyLinq"

    ''' <summary>
    ''' The arguments shadow the properties of the same names, so inside this method the bare names
    ''' mean the requested values and Me. reaches this item's own. A True flag keeps only rows whose
    ''' column is True, and a False flag keeps rows whatever the column holds. Example: IsAllInStock
    ''' True with AssetStatusID 4 keeps only rows that have status 4 and IsAllInStock True.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssetStatusID As Integer?, ByVal CanBeServiceContractTransfer As Boolean, ByVal IsAllCheckedInAndNotTransferred As Boolean, ByVal IsAllInStock As Boolean, ByVal IsNotComposite As Boolean, ByVal CanBeDispatchApproval As Boolean, ByVal IsAllRepatAsset As Boolean) As CacheItem

        ' The copy starts from this item's values and then has seven of them overwritten, so only
        ' CompositeCanBeDestructionApproval carries over from this item.
        Dim cel As New GALROREN.Common.DAL.Silos.AssetStatus.CacheItem(Me.AssetStatusID, Me.CanBeServiceContractTransfer, Me.IsAllCheckedInAndNotTransferred, Me.IsAllInStock, Me.IsNotComposite, Me.CanBeDispatchApproval, CompositeCanBeDestructionApproval, Me.IsAllRepatAsset)

        cel.AssetStatusID = AssetStatusID
        cel.CanBeServiceContractTransfer = CanBeServiceContractTransfer
        cel.IsAllCheckedInAndNotTransferred = IsAllCheckedInAndNotTransferred
        cel.IsAllInStock = IsAllInStock
        cel.IsNotComposite = IsNotComposite
        cel.CanBeDispatchApproval = CanBeDispatchApproval
        cel.IsAllRepatAsset = IsAllRepatAsset

        'base class items
        cel.CacheItemID = Me.CacheItemID
        ' Copies cache identity, expiry, procedure name and row-cap state, so the filtered item
        ' reports the same origin as this one.
        cel.CacheExpiryMins = Me.CacheExpiryMins
        cel.ExpiryDateTime = Me.ExpiryDateTime
        cel.ProcName = Me.ProcName
        cel.RootName = Me.RootName
        cel.RootDisplayName = Me.RootDisplayName
        cel.IsMaxRows = Me.IsMaxRows

        ' LinqParameters reflects this item's own SQLParameters, not the arguments, so this test
        ' does not depend on which filters were requested.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            ' Declared outside the Try so the result stays in scope for the checks below.
            Dim rows As IEnumerable(Of DataRow) = Nothing
            Try
                ' ToList runs the query here, so errors from reading row fields are raised
                ' inside this Try.
                rows = (From row In Me.MasterData
                    Where (AssetStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETSTATUSID) = AssetStatusID) AndAlso
                          (CanBeServiceContractTransfer = False OrElse row.Field(Of Boolean)(Fields.CANBESERVICECONTRACTTRANSFER) = CanBeServiceContractTransfer) AndAlso
                          (IsAllCheckedInAndNotTransferred = False OrElse row.Field(Of Boolean)(Fields.ISALLCHECKEDINANDNOTTRANSFERRED) = IsAllCheckedInAndNotTransferred) AndAlso
                          (IsAllInStock = False OrElse row.Field(Of Boolean)(Fields.ISALLINSTOCK) = IsAllInStock) AndAlso
                          (IsNotComposite = False OrElse row.Field(Of Boolean)(Fields.ISNOTCOMPOSITE) = IsNotComposite) AndAlso
                          (CanBeDispatchApproval = False OrElse row.Field(Of Boolean)(Fields.CANBEDISPATCHAPPROVAL) = CanBeDispatchApproval) AndAlso
                        (IsAllRepatAsset = False OrElse row.Field(Of Boolean)(Fields.ISALLREPATASSET) = IsAllRepatAsset)
                    Select row).ToList()
            Catch ex As Exception
                ' Wraps any failure, such as a DBNull column read as Boolean, so callers see which
                ' silo failed, with the original error kept inside.
                Throw New Exception("Linq filtering exception for AssetStatus", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, hence the count check.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                cel.MasterData = rows.CopyToDataTable
            Else
                ' Clone gives the same columns with no rows, so a filter that matches nothing
                ' still yields a usable empty table.
                cel.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, so the new item gets its own table.
            cel.MasterData = Me.MasterData.Copy
        End If

        Return cel
    End Function

#End Region

End Class
End Namespace
