' Holds one set of filter values for a cached result list, turns them into SQL parameters for a
' database call, and filters already cached rows in memory. Sixteen criteria sit in backing fields
' behind plain properties. SQLParameters packs all of them into input parameters. ApplyLinq copies
' the item, replaces most criteria with its arguments and narrows the inherited MasterData table
' to the matching rows. It returns a new CacheItem and leaves the one it is called on unchanged,
' so one cached full result can serve many differently filtered requests.
Imports Microsoft.Data.SqlClient
Imports System
Imports System.Data
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Framework.Chaching
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_UndoDispatchApprovalList

    ''' <summary>
    ''' Extends Framework.CacheItem. MasterData, CacheItemID, CacheExpiryMins, ExpiryDateTime,
    ''' ProcName, RootName, RootDisplayName and IsMaxRows are not declared here and are inherited.
    ''' This class adds only the criteria and the code that uses them.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Params"

        ''' <summary>
        ''' Each field holds one criterion. In ApplyLinq a Nothing value means that criterion does
        ''' not filter, and a set value must match the row's column exactly. String criteria are
        ''' matched without regard to case.
        ''' </summary>
        Private _AssetModelID As Nullable(Of Integer)
        Private _AssetSerialNo As String
        Private _AssetTypeID As Nullable(Of Integer)
        ''' <summary>
        ''' Sent to the database by SQLParameters, but ApplyLinq takes no argument for it and never
        ''' tests it against rows. A filtered copy simply carries over the source item's value.
        ''' </summary>
        Private _DispatchApprovedDate As Nullable(Of DateTime)
        ''' <summary>
        ''' Unlike the other criteria this is a plain Boolean, so False is the "no filter" state.
        ''' True keeps only rows whose IsInStorage column is True. If both this and IsNotInStorage
        ''' are True, a row needs both columns True to pass.
        ''' </summary>
        Private _IsInStorage As Boolean
        Private _IsNotInStorage As Boolean
        Private _LocationID As Nullable(Of Integer)
        Private _ManufacturerID As Nullable(Of Integer)
        Private _SalesOrderID As Nullable(Of Integer)
        ''' <summary>
        ''' Like DispatchApprovedDate, this is passed to SQL but not used by the in-memory filter.
        ''' ApplyLinq keeps the source item's value.
        ''' </summary>
        Private _DispatchOrderID As Nullable(Of Integer)
        Private _DispatchApprovedByUID As Nullable(Of Integer)
        Private _HandlingUnitStockLocationName As String
        Private _RepatAssetDecisionID As Nullable(Of Integer)
        Private _CriticalFailureCategoryID As Nullable(Of Integer)
        Private _ConsignmentClientID As Nullable(Of Integer)
        Private _StockLocationName As String

#End Region

#Region "Properties"

        Public Property AssetModelID As Nullable(Of Integer)
            Get
                Return _AssetModelID
            End Get
            Set(value As Nullable(Of Integer))
                _AssetModelID = value
            End Set
        End Property
        Public Property AssetSerialNo As String
            Get
                Return _AssetSerialNo
            End Get
            Set(value As String)
                _AssetSerialNo = value
            End Set
        End Property
        Public Property AssetTypeID As Nullable(Of Integer)
            Get
                Return _AssetTypeID
            End Get
            Set(value As Nullable(Of Integer))
                _AssetTypeID = value
            End Set
        End Property
        Public Property DispatchApprovedDate As Nullable(Of DateTime)
            Get
                Return _DispatchApprovedDate
            End Get
            Set(value As Nullable(Of DateTime))
                _DispatchApprovedDate = value
            End Set
        End Property
        Public Property IsInStorage As Boolean
            Get
                Return _IsInStorage
            End Get
            Set(value As Boolean)
                _IsInStorage = value
            End Set
        End Property
        Public Property IsNotInStorage As Boolean
            Get
                Return _IsNotInStorage
            End Get
            Set(value As Boolean)
                _IsNotInStorage = value
            End Set
        End Property
        Public Property LocationID As Nullable(Of Integer)
            Get
                Return _LocationID
            End Get
            Set(value As Nullable(Of Integer))
                _LocationID = value
            End Set
        End Property
        Public Property ManufacturerID As Nullable(Of Integer)
            Get
                Return _ManufacturerID
            End Get
            Set(value As Nullable(Of Integer))
                _ManufacturerID = value
            End Set
        End Property
        Public Property SalesOrderID As Nullable(Of Integer)
            Get
                Return _SalesOrderID
            End Get
            Set(value As Nullable(Of Integer))
                _SalesOrderID = value
            End Set
        End Property
        Public Property DispatchOrderID As Nullable(Of Integer)
            Get
                Return _DispatchOrderID
            End Get
            Set(value As Nullable(Of Integer))
                _DispatchOrderID = value
            End Set
        End Property
        Public Property DispatchApprovedByUID As Nullable(Of Integer)
            Get
                Return _DispatchApprovedByUID
            End Get
            Set(value As Nullable(Of Integer))
                _DispatchApprovedByUID = value
            End Set
        End Property
        Public Property HandlingUnitStockLocationName As String
            Get
                Return _HandlingUnitStockLocationName
            End Get
            Set(value As String)
                _HandlingUnitStockLocationName = value
            End Set
        End Property
        Public Property RepatAssetDecisionID As Nullable(Of Integer)
            Get
                Return _RepatAssetDecisionID
            End Get
            Set(value As Nullable(Of Integer))
                _RepatAssetDecisionID = value
            End Set
        End Property
        Public Property CriticalFailureCategoryID As Nullable(Of Integer)
            Get
                Return _CriticalFailureCategoryID
            End Get
            Set(value As Nullable(Of Integer))
                _CriticalFailureCategoryID = value
            End Set
        End Property
        Public Property ConsignmentClientID As Nullable(Of Integer)
            Get
                Return _ConsignmentClientID
            End Get
            Set(value As Nullable(Of Integer))
                _ConsignmentClientID = value
            End Set
        End Property
        Public Property StockLocationName As String
            Get
                Return _StockLocationName
            End Get
            Set(value As String)
                _StockLocationName = value
            End Set
        End Property


        ''' <summary>
        ''' Builds a new list on every read, with sixteen input parameters in a fixed order whose
        ''' names match the property names. Date is sent as SqlDbType.Date, which holds no time of
        ''' day. The three string criteria are sent as VarChar.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)({
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("DispatchApprovedDate", SqlDbType.Date, ParameterDirection.Input, DispatchApprovedDate),
                    ParameterHelper.CreateParameter("IsInStorage", SqlDbType.Bit, ParameterDirection.Input, IsInStorage),
                    ParameterHelper.CreateParameter("IsNotInStorage", SqlDbType.Bit, ParameterDirection.Input, IsNotInStorage),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                    ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
                    ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID),
                    ParameterHelper.CreateParameter("DispatchApprovedByUID", SqlDbType.Int, ParameterDirection.Input, DispatchApprovedByUID),
                    ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName),
                    ParameterHelper.CreateParameter("RepatAssetDecisionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetDecisionID),
                    ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName)
                })
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameter objects as a fresh SQLParameters
        ''' call. ApplyLinq reads it twice in its guard, and each read builds the parameters again.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim objList As New List(Of SqlParameter)
                objList.AddRange(SQLParameters)
                Return objList

            End Get
        End Property
#End Region

#Region "Methods"

        ''' <summary>
        ''' Leaves every nullable criterion and string as Nothing and both storage flags False. An
        ''' item built this way has no criteria set.
        ''' </summary>
        Public Sub New()
            'Construtor
        End Sub

        ''' <summary>
        ''' Assigns every criterion through its property in declaration order. ApplyLinq uses this
        ''' constructor to start its copy from the current item's values.
        ''' </summary>
        Public Sub New(ByVal AssetModelID As Nullable(Of Integer), ByVal AssetSerialNo As String, ByVal AssetTypeID As Nullable(Of Integer), ByVal DispatchApprovedDate As Nullable(Of DateTime), ByVal IsInStorage As Boolean, ByVal IsNotInStorage As Boolean, ByVal LocationID As Nullable(Of Integer), ByVal ManufacturerID As Nullable(Of Integer), ByVal SalesOrderID As Nullable(Of Integer), ByVal DispatchOrderID As Nullable(Of Integer), ByVal DispatchApprovedByUID As Nullable(Of Integer), ByVal HandlingUnitStockLocationName As String, ByVal RepatAssetDecisionID As Nullable(Of Integer), ByVal CriticalFailureCategoryID As Nullable(Of Integer), ByVal ConsignmentClientID As Nullable(Of Integer), ByVal StockLocationName As String)
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.DispatchApprovedDate = DispatchApprovedDate
            Me.IsInStorage = IsInStorage
            Me.IsNotInStorage = IsNotInStorage
            Me.LocationID = LocationID
            Me.ManufacturerID = ManufacturerID
            Me.SalesOrderID = SalesOrderID
            Me.DispatchOrderID = DispatchOrderID
            Me.DispatchApprovedByUID = DispatchApprovedByUID
            Me.HandlingUnitStockLocationName = HandlingUnitStockLocationName
            Me.RepatAssetDecisionID = RepatAssetDecisionID
            Me.CriticalFailureCategoryID = CriticalFailureCategoryID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.StockLocationName = StockLocationName
        End Sub

        ''' <summary>
        ''' Filters this item's MasterData and returns a new item; neither Me nor its table is
        ''' modified. The copy starts with all sixteen values of Me. The fourteen arguments then
        ''' overwrite their matching criteria, so DispatchApprovedDate and DispatchOrderID keep the
        ''' values from Me. Passing Nothing for an argument removes that filter even if Me had it
        ''' set. Example: with every argument Nothing or False except AssetSerialNo = "ab12", a row
        ''' whose serial is "AB12" is kept and one with "AB13" is dropped.
        ''' </summary>
        Public Function ApplyLinq(ByVal AssetModelID As Nullable(Of Integer), ByVal AssetSerialNo As String, ByVal AssetTypeID As Nullable(Of Integer), ByVal IsInStorage As Boolean, ByVal IsNotInStorage As Boolean, ByVal LocationID As Nullable(Of Integer), ByVal ManufacturerID As Nullable(Of Integer), ByVal SalesOrderID As Nullable(Of Integer), ByVal DispatchApprovedByUID As Nullable(Of Integer), ByVal HandlingUnitStockLocationName As String, ByVal RepatAssetDecisionID As Nullable(Of Integer), ByVal CriticalFailureCategoryID As Nullable(Of Integer), ByVal ConsignmentClientID As Nullable(Of Integer), ByVal StockLocationName As String) As CacheItem
            Dim objLinqItem As CacheItem = New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.DispatchApprovedDate, Me.IsInStorage, Me.IsNotInStorage, Me.LocationID, Me.ManufacturerID, Me.SalesOrderID, Me.DispatchOrderID, Me.DispatchApprovedByUID, Me.HandlingUnitStockLocationName, Me.RepatAssetDecisionID, Me.CriticalFailureCategoryID, Me.ConsignmentClientID, Me.StockLocationName)
            objLinqItem.AssetModelID = AssetModelID
            objLinqItem.AssetSerialNo = AssetSerialNo
            objLinqItem.AssetTypeID = AssetTypeID
            objLinqItem.IsInStorage = IsInStorage
            objLinqItem.IsNotInStorage = IsNotInStorage
            objLinqItem.LocationID = LocationID
            objLinqItem.ManufacturerID = ManufacturerID
            objLinqItem.SalesOrderID = SalesOrderID
            objLinqItem.DispatchApprovedByUID = DispatchApprovedByUID
            objLinqItem.HandlingUnitStockLocationName = HandlingUnitStockLocationName
            objLinqItem.RepatAssetDecisionID = RepatAssetDecisionID
            objLinqItem.CriticalFailureCategoryID = CriticalFailureCategoryID
            objLinqItem.ConsignmentClientID = ConsignmentClientID
            objLinqItem.StockLocationName = StockLocationName

            ' Carries the source item's cache bookkeeping onto the copy, so the filtered item
            ' reports the same ID, expiry and procedure details as the cached item it came from.
            objLinqItem.CacheItemID = Me.CacheItemID
            objLinqItem.CacheExpiryMins = Me.CacheExpiryMins
            objLinqItem.ExpiryDateTime = Me.ExpiryDateTime
            objLinqItem.ProcName = Me.ProcName
            objLinqItem.RootName = Me.RootName
            objLinqItem.RootDisplayName = Me.RootDisplayName
            objLinqItem.IsMaxRows = Me.IsMaxRows

            ' Decides between filtering and a plain copy of all rows. Both branches give the
            ' result its own DataTable, never the source table itself.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                ' Declared outside the Try so the count and copy steps after End Try can read it.
                Dim objDV As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query here, so rows are tested inside the Try, not when
                    ' Count and CopyToDataTable read it below. Each filter is skipped when its value is
                    ' Nothing, or False for the storage flags, and all set filters must match
                    ' together. When an integer filter is set, a row whose column is null compares
                    ' to Nothing and is left out.
                    objDV = (From row In Me.MasterData
                            Where _
                                (objLinqItem.AssetModelID Is Nothing OrElse (objLinqItem.AssetModelID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.ASSETMODELID) = objLinqItem.AssetModelID)) AndAlso
                                (objLinqItem.AssetSerialNo Is Nothing OrElse (objLinqItem.AssetSerialNo IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = objLinqItem.AssetSerialNo.ToUpper)) AndAlso
                                (objLinqItem.AssetTypeID Is Nothing OrElse (objLinqItem.AssetTypeID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.ASSETTYPEID) = objLinqItem.AssetTypeID)) AndAlso
                                (objLinqItem.IsInStorage = False OrElse (objLinqItem.IsInStorage = True AndAlso row.Field(Of Boolean)(Fields.ISINSTORAGE) = True)) AndAlso
                                (objLinqItem.IsNotInStorage = False OrElse (objLinqItem.IsNotInStorage = True AndAlso row.Field(Of Boolean)(Fields.ISNOTINSTORAGE) = True)) AndAlso
                                (objLinqItem.LocationID Is Nothing OrElse (objLinqItem.LocationID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.LOCATIONID) = objLinqItem.LocationID)) AndAlso
                                (objLinqItem.ManufacturerID Is Nothing OrElse (objLinqItem.ManufacturerID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.MANUFACTURERID) = objLinqItem.ManufacturerID)) AndAlso
                                (objLinqItem.SalesOrderID Is Nothing OrElse (objLinqItem.SalesOrderID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.SALESORDERID) = objLinqItem.SalesOrderID)) AndAlso
                                (objLinqItem.DispatchApprovedByUID Is Nothing OrElse (objLinqItem.DispatchApprovedByUID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.DISPATCHAPPROVEDBYUID) = objLinqItem.DispatchApprovedByUID)) AndAlso
                                (objLinqItem.HandlingUnitStockLocationName Is Nothing OrElse (objLinqItem.HandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.HANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = objLinqItem.HandlingUnitStockLocationName.ToUpper)) AndAlso
                                (objLinqItem.RepatAssetDecisionID Is Nothing OrElse (objLinqItem.RepatAssetDecisionID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.REPATASSETDECISIONID) = objLinqItem.RepatAssetDecisionID)) AndAlso
                                (objLinqItem.CriticalFailureCategoryID Is Nothing OrElse (objLinqItem.CriticalFailureCategoryID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.CRITICALFAILURECATEGORYID) = objLinqItem.CriticalFailureCategoryID)) AndAlso
                                (objLinqItem.ConsignmentClientID Is Nothing OrElse (objLinqItem.ConsignmentClientID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Fields.CONSIGNMENTCLIENTID) = objLinqItem.ConsignmentClientID)) AndAlso
                                (objLinqItem.StockLocationName Is Nothing OrElse (objLinqItem.StockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), "").ToUpper = objLinqItem.StockLocationName.ToUpper))
                            Select row).ToList()


                Catch ex As Exception
                    ' Any failure while rows are tested is rethrown with the original exception as
                    ' InnerException. Examples are a column missing from MasterData, or a DBNull
                    ' in the IsInStorage or IsNotInStorage column. Field(Of Boolean) throws on
                    ' DBNull. Because OrElse stops early, it is read only for rows tested while
                    ' that flag is True. A null string column does not throw, because If(..., "")
                    ' turns it into an empty string first. A string filter of "" therefore matches
                    ' rows whose column is null or empty.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_UndoDispatchApprovalList", ex)
                End Try

                ' CopyToDataTable throws when given no rows, so the count is checked first. When
                ' rows match, the copy builds a new table from them.
                If objDV IsNot Nothing AndAlso objDV.Count > 0 Then
                    objLinqItem.MasterData = objDV.CopyToDataTable
                Else
                    ' Clone copies the columns and constraints without rows. When nothing matches,
                    ' callers still get a table with the usual schema and a row count of zero, not
                    ' Nothing.
                    objLinqItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows. The returned item owns a separate table,
                ' and changes to it do not reach the cached source.
                objLinqItem.MasterData = Me.MasterData.Copy
            End If

            ' The caller receives the filtered copy, while this item and its full MasterData stay
            ' as they were for later calls.
            Return objLinqItem
        End Function


#End Region

    End Class

End Namespace
