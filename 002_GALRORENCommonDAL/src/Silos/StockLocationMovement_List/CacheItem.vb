' Holds the criteria for a stock location movement list and uses them in two ways: as SQL input
' parameters, and as an in-memory filter over rows already held in the inherited MasterData table.
' ApplyLinq builds a new item that keeps the cache bookkeeping of the current one and takes fresh
' criteria from its arguments. It then fills the new item's MasterData with only the matching rows
' of the current item's table, which it reads without altering. A Nothing criterion, or False for
' IsInternal, places no restriction on rows.
Option Strict Off
Imports GALROREN.Common.DAL.CacheItemBase
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocationMovement_List

    ''' <summary>
    ''' Each property is one criterion. The base type supplies MasterData and the cache bookkeeping
    ''' members that ApplyLinq copies across to the items it returns.
    ''' </summary>
    Public Class CacheItem

        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " DataFields"

        ''' <summary>
        ''' String criteria work the same way. Nothing matches any row. Any other value, including
        ''' an empty string, is compared case-insensitively against the row's column in ApplyLinq.
        ''' </summary>
        Private _FromHandlingUnitStockLocationName As String

        Public Property FromHandlingUnitStockLocationName() As String
            Get
                Return Me._FromHandlingUnitStockLocationName
            End Get
            Set(ByVal value As String)
                Me._FromHandlingUnitStockLocationName = value
            End Set
        End Property

        Private _ToHandlingUnitStockLocationName As String

        Public Property ToHandlingUnitStockLocationName() As String
            Get
                Return Me._ToHandlingUnitStockLocationName
            End Get
            Set(ByVal value As String)
                Me._ToHandlingUnitStockLocationName = value
            End Set
        End Property

        Private _ItemStockLocationName As String

        Public Property ItemStockLocationName() As String
            Get
                Return Me._ItemStockLocationName
            End Get
            Set(ByVal value As String)
                Me._ItemStockLocationName = value
            End Set
        End Property

        Private _PickListRef As String

        Public Property PickListRef() As String
            Get
                Return Me._PickListRef
            End Get
            Set(ByVal value As String)
                Me._PickListRef = value
            End Set
        End Property

        Private _StocktakeRef As String

        Public Property StocktakeRef() As String
            Get
                Return Me._StocktakeRef
            End Get
            Set(ByVal value As String)
                Me._StocktakeRef = value
            End Set
        End Property

        ''' <summary>
        ''' The added date range is sent as SQL parameters but is not applied in the in-memory
        ''' filter. ApplyLinq carries these two values over from the source item instead of taking
        ''' them as arguments.
        ''' </summary>
        Private _AddedFromDate As Date?

        Public Property AddedFromDate() As Date?
            Get
                Return Me._AddedFromDate
            End Get
            Set(ByVal value As Date?)
                Me._AddedFromDate = value
            End Set
        End Property

        Private _AddedToDate As Date?

        Public Property AddedToDate() As Date?
            Get
                Return Me._AddedToDate
            End Get
            Set(ByVal value As Date?)
                Me._AddedToDate = value
            End Set
        End Property

        ''' <summary>
        ''' Integer criteria: Nothing disables the check. A value is compared with the row's
        ''' nullable column of the same name in ApplyLinq.
        ''' </summary>
        Private _AddedByUID As Integer?

        Public Property AddedByUID() As Integer?
            Get
                Return Me._AddedByUID
            End Get
            Set(ByVal value As Integer?)
                Me._AddedByUID = value
            End Set
        End Property

        Private _ConsignmentClientID As Integer?

        Public Property ConsignmentClientID() As Integer?
            Get
                Return Me._ConsignmentClientID
            End Get
            Set(ByVal value As Integer?)
                Me._ConsignmentClientID = value
            End Set
        End Property

        Private _DispatchOrderNo As Integer?

        Public Property DispatchOrderNo() As Integer?
            Get
                Return Me._DispatchOrderNo
            End Get
            Set(ByVal value As Integer?)
                Me._DispatchOrderNo = value
            End Set
        End Property

        Private _FromLocationID As Integer?

        Public Property FromLocationID() As Integer?
            Get
                Return Me._FromLocationID
            End Get
            Set(ByVal value As Integer?)
                Me._FromLocationID = value
            End Set
        End Property

        Private _FromStockLocationStockLocationID As Integer?

        Public Property FromStockLocationStockLocationID() As Integer?
            Get
                Return Me._FromStockLocationStockLocationID
            End Get
            Set(ByVal value As Integer?)
                Me._FromStockLocationStockLocationID = value
            End Set
        End Property

        ''' <summary>
        ''' This field is not nullable, so it cannot use Nothing to mean no filter. False leaves
        ''' rows unrestricted on this column and True keeps only internal rows. It is sent to SQL as
        ''' a bit even when False.
        ''' </summary>
        Private _IsInternal As Boolean

        Public Property IsInternal() As Boolean
            Get
                Return Me._IsInternal
            End Get
            Set(ByVal value As Boolean)
                Me._IsInternal = value
            End Set
        End Property

        Private _ItemStockLocationTypeID As Integer?

        Public Property ItemStockLocationTypeID() As Integer?
            Get
                Return Me._ItemStockLocationTypeID
            End Get
            Set(ByVal value As Integer?)
                Me._ItemStockLocationTypeID = value
            End Set
        End Property

        Private _MovementTypeID As Integer?

        Public Property MovementTypeID() As Integer?
            Get
                Return Me._MovementTypeID
            End Get
            Set(ByVal value As Integer?)
                Me._MovementTypeID = value
            End Set
        End Property

        Private _StockCageOwnerClientID As Integer?

        Public Property StockCageOwnerClientID() As Integer?
            Get
                Return Me._StockCageOwnerClientID
            End Get
            Set(ByVal value As Integer?)
                Me._StockCageOwnerClientID = value
            End Set
        End Property

        Private _ToLocationID As Integer?

        Public Property ToLocationID() As Integer?
            Get
                Return Me._ToLocationID
            End Get
            Set(ByVal value As Integer?)
                Me._ToLocationID = value
            End Set
        End Property

        Private _ToStockLocationStockLocationID As Integer?

        Public Property ToStockLocationStockLocationID() As Integer?
            Get
                Return Me._ToStockLocationStockLocationID
            End Get
            Set(ByVal value As Integer?)
                Me._ToStockLocationStockLocationID = value
            End Set
        End Property

#End Region

#Region " SQL Parameters"

        ''' <summary>
        ''' Builds a new list of 18 input parameters on every read, named after the properties and
        ''' holding their current values. Because each read returns new objects, each command gets
        ''' its own parameters; a SqlParameter already contained in one command's collection cannot
        ''' be added to another.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' Strings go as VarChar, the two dates as Date, the flag as Bit and the rest as
                ' Int. Each name here must match what the receiving SQL expects, so renaming a
                ' property does not rename its parameter.
                Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("FromHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.FromHandlingUnitStockLocationName),
                ParameterHelper.CreateParameter("ToHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.ToHandlingUnitStockLocationName),
                ParameterHelper.CreateParameter("ItemStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.ItemStockLocationName),
                ParameterHelper.CreateParameter("PickListRef", SqlDbType.VarChar, ParameterDirection.Input, Me.PickListRef),
                ParameterHelper.CreateParameter("StocktakeRef", SqlDbType.VarChar, ParameterDirection.Input, Me.StocktakeRef),
                ParameterHelper.CreateParameter("AddedFromDate", SqlDbType.Date, ParameterDirection.Input, Me.AddedFromDate),
                ParameterHelper.CreateParameter("AddedToDate", SqlDbType.Date, ParameterDirection.Input, Me.AddedToDate),
                ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, Me.AddedByUID),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                ParameterHelper.CreateParameter("DispatchOrderNo", SqlDbType.Int, ParameterDirection.Input, Me.DispatchOrderNo),
                ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, Me.FromLocationID),
                ParameterHelper.CreateParameter("FromStockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.FromStockLocationStockLocationID),
                ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, Me.IsInternal),
                ParameterHelper.CreateParameter("ItemStockLocationTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ItemStockLocationTypeID),
                ParameterHelper.CreateParameter("MovementTypeID", SqlDbType.Int, ParameterDirection.Input, Me.MovementTypeID),
                ParameterHelper.CreateParameter("StockCageOwnerClientID", SqlDbType.Int, ParameterDirection.Input, Me.StockCageOwnerClientID),
                ParameterHelper.CreateParameter("ToLocationID", SqlDbType.Int, ParameterDirection.Input, Me.ToLocationID),
                ParameterHelper.CreateParameter("ToStockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.ToStockLocationStockLocationID)
    }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameters as SQLParameters. ApplyLinq uses its
        ''' count to choose between filtering the cached rows and copying them whole.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _list As New List(Of SqlParameter)
                _list.AddRange(MyClass.SQLParameters)
                Return _list
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' With no arguments, every string and nullable field starts as Nothing and IsInternal as
        ''' False, so an item built this way restricts nothing in ApplyLinq.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Arguments are positional and several share a type, such as the eleven Integer? values.
        ''' ApplyLinq calls this constructor in the same order, so reordering these parameters would
        ''' silently swap criteria there.
        ''' </summary>
        Public Sub New(
                        ByVal FromHandlingUnitStockLocationName As String,
                        ByVal ToHandlingUnitStockLocationName As String,
                        ByVal ItemStockLocationName As String,
                        ByVal PickListRef As String,
                        ByVal StocktakeRef As String,
                        ByVal AddedFromDate As Date?,
                        ByVal AddedToDate As Date?,
                        ByVal AddedByUID As Integer?,
                        ByVal ConsignmentClientID As Integer?,
                        ByVal DispatchOrderNo As Integer?,
                        ByVal FromLocationID As Integer?,
                        ByVal FromStockLocationStockLocationID As Integer?,
                        ByVal IsInternal As Boolean,
                        ByVal ItemStockLocationTypeID As Integer?,
                        ByVal MovementTypeID As Integer?,
                        ByVal StockCageOwnerClientID As Integer?,
                        ByVal ToLocationID As Integer?,
                        ByVal ToStockLocationStockLocationID As Integer?)
            MyBase.New()
            Me.FromHandlingUnitStockLocationName = FromHandlingUnitStockLocationName
            Me.ToHandlingUnitStockLocationName = ToHandlingUnitStockLocationName
            Me.ItemStockLocationName = ItemStockLocationName
            Me.PickListRef = PickListRef
            Me.StocktakeRef = StocktakeRef
            Me.AddedFromDate = AddedFromDate
            Me.AddedToDate = AddedToDate
            Me.AddedByUID = AddedByUID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.DispatchOrderNo = DispatchOrderNo
            Me.FromLocationID = FromLocationID
            Me.FromStockLocationStockLocationID = FromStockLocationStockLocationID
            Me.IsInternal = IsInternal
            Me.ItemStockLocationTypeID = ItemStockLocationTypeID
            Me.MovementTypeID = MovementTypeID
            Me.StockCageOwnerClientID = StockCageOwnerClientID
            Me.ToLocationID = ToLocationID
            Me.ToStockLocationStockLocationID = ToStockLocationStockLocationID
        End Sub

        ''' <summary>
        ''' Returns a new item whose criteria are the given arguments and whose MasterData holds the
        ''' rows of this item's MasterData that pass them. This item keeps its own criteria and
        ''' table. The argument list matches the constructor's except that the two added dates are
        ''' left out.
        ''' </summary>
        Public Overloads Function ApplyLinq(
                        ByVal FromHandlingUnitStockLocationName As String,
                        ByVal ToHandlingUnitStockLocationName As String,
                        ByVal ItemStockLocationName As String,
                        ByVal PickListRef As String,
                        ByVal StocktakeRef As String,
                        ByVal AddedByUID As Integer?,
                        ByVal ConsignmentClientID As Integer?,
                        ByVal DispatchOrderNo As Integer?,
                        ByVal FromLocationID As Integer?,
                        ByVal FromStockLocationStockLocationID As Integer?,
                        ByVal IsInternal As Boolean,
                        ByVal ItemStockLocationTypeID As Integer?,
                        ByVal MovementTypeID As Integer?,
                        ByVal StockCageOwnerClientID As Integer?,
                        ByVal ToLocationID As Integer?,
                        ByVal ToStockLocationStockLocationID As Integer?) As CacheItem

            ' Seeding the new item from this item's values first is what keeps AddedFromDate and
            ' AddedToDate, which no argument replaces. Every other criterion is overwritten in the
            ' assignments that follow.
            Dim _cacheItem As New GALROREN.Common.DAL.Silos.StockLocationMovement_List.CacheItem(Me.FromHandlingUnitStockLocationName, Me.ToHandlingUnitStockLocationName, Me.ItemStockLocationName, Me.PickListRef, Me.StocktakeRef, Me.AddedFromDate, Me.AddedToDate, Me.AddedByUID, Me.ConsignmentClientID, Me.DispatchOrderNo, Me.FromLocationID, Me.FromStockLocationStockLocationID, Me.IsInternal, Me.ItemStockLocationTypeID, Me.MovementTypeID, Me.StockCageOwnerClientID, Me.ToLocationID, Me.ToStockLocationStockLocationID)
            _cacheItem.FromHandlingUnitStockLocationName = FromHandlingUnitStockLocationName
            _cacheItem.ToHandlingUnitStockLocationName = ToHandlingUnitStockLocationName
            _cacheItem.ItemStockLocationName = ItemStockLocationName
            _cacheItem.PickListRef = PickListRef
            _cacheItem.StocktakeRef = StocktakeRef
            _cacheItem.AddedByUID = AddedByUID
            _cacheItem.ConsignmentClientID = ConsignmentClientID
            _cacheItem.DispatchOrderNo = DispatchOrderNo
            _cacheItem.FromLocationID = FromLocationID
            _cacheItem.FromStockLocationStockLocationID = FromStockLocationStockLocationID
            _cacheItem.IsInternal = IsInternal
            _cacheItem.ItemStockLocationTypeID = ItemStockLocationTypeID
            _cacheItem.MovementTypeID = MovementTypeID
            _cacheItem.StockCageOwnerClientID = StockCageOwnerClientID
            _cacheItem.ToLocationID = ToLocationID
            _cacheItem.ToStockLocationStockLocationID = ToStockLocationStockLocationID
            ' Cache identity, expiry, procedure name, root names and the max-rows flag are copied
            ' so that the filtered item is tracked the same way as its source.
            _cacheItem.CacheItemID = Me.CacheItemID
            _cacheItem.CacheExpiryMins = Me.CacheExpiryMins
            _cacheItem.ExpiryDateTime = Me.ExpiryDateTime
            _cacheItem.ProcName = Me.ProcName
            _cacheItem.RootName = Me.RootName
            _cacheItem.RootDisplayName = Me.RootDisplayName
            _cacheItem.IsMaxRows = Me.IsMaxRows

            ' SQL applied cache item will contain a subset of data.
            If MyClass.LinqParameters IsNot Nothing AndAlso MyClass.LinqParameters.Count > 0 Then
                Dim _dr As IEnumerable(Of DataRow)

                Try
                    ' A row must pass all 16 checks joined by AndAlso. For strings, a null column
                    ' becomes an empty string before upper-casing. For example, with PickListRef
                    ' "pl-7", a row holding "PL-7" matches, a null row value fails, and a filter
                    ' of "" matches rows that are null or empty. The Boolean column is read only
                    ' when IsInternal is True, because AndAlso short-circuits.
                    _dr = (From row In MasterData
                          Where
                          (_cacheItem.FromHandlingUnitStockLocationName Is Nothing OrElse (_cacheItem.FromHandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = _cacheItem.FromHandlingUnitStockLocationName.ToUpper)) AndAlso
                              (_cacheItem.ToHandlingUnitStockLocationName Is Nothing OrElse (_cacheItem.ToHandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.TOHANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = _cacheItem.ToHandlingUnitStockLocationName.ToUpper)) AndAlso
                              (_cacheItem.ItemStockLocationName Is Nothing OrElse (_cacheItem.ItemStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ITEMSTOCKLOCATIONNAME), "").ToUpper = _cacheItem.ItemStockLocationName.ToUpper)) AndAlso
                              (_cacheItem.PickListRef Is Nothing OrElse (_cacheItem.PickListRef IsNot Nothing AndAlso If(row.Field(Of String)(Fields.PICKLISTREF), "").ToUpper = _cacheItem.PickListRef.ToUpper)) AndAlso
                              (_cacheItem.StocktakeRef Is Nothing OrElse (_cacheItem.StocktakeRef IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKTAKEREF), "").ToUpper = _cacheItem.StocktakeRef.ToUpper)) AndAlso
                              (_cacheItem.AddedByUID Is Nothing OrElse (_cacheItem.AddedByUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ADDEDBYUID) = _cacheItem.AddedByUID)) AndAlso
                              (_cacheItem.ConsignmentClientID Is Nothing OrElse (_cacheItem.ConsignmentClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = _cacheItem.ConsignmentClientID)) AndAlso
                              (_cacheItem.DispatchOrderNo Is Nothing OrElse (_cacheItem.DispatchOrderNo IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DISPATCHORDERNO) = _cacheItem.DispatchOrderNo)) AndAlso
                              (_cacheItem.FromLocationID Is Nothing OrElse (_cacheItem.FromLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.FROMLOCATIONID) = _cacheItem.FromLocationID)) AndAlso
                              (_cacheItem.FromStockLocationStockLocationID Is Nothing OrElse (_cacheItem.FromStockLocationStockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.FROMSTOCKLOCATIONSTOCKLOCATIONID) = _cacheItem.FromStockLocationStockLocationID)) AndAlso
                              ((_cacheItem.IsInternal = False) OrElse (_cacheItem.IsInternal = True AndAlso row.Field(Of Boolean)(Fields.ISINTERNAL) = True)) AndAlso
                              (_cacheItem.ItemStockLocationTypeID Is Nothing OrElse (_cacheItem.ItemStockLocationTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ITEMSTOCKLOCATIONTYPEID) = _cacheItem.ItemStockLocationTypeID)) AndAlso
                              (_cacheItem.MovementTypeID Is Nothing OrElse (_cacheItem.MovementTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MOVEMENTTYPEID) = _cacheItem.MovementTypeID)) AndAlso
                              (_cacheItem.StockCageOwnerClientID Is Nothing OrElse (_cacheItem.StockCageOwnerClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKCAGEOWNERCLIENTID) = _cacheItem.StockCageOwnerClientID)) AndAlso
                              (_cacheItem.ToLocationID Is Nothing OrElse (_cacheItem.ToLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.TOLOCATIONID) = _cacheItem.ToLocationID)) AndAlso
                              (_cacheItem.ToStockLocationStockLocationID Is Nothing OrElse (_cacheItem.ToStockLocationStockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.TOSTOCKLOCATIONSTOCKLOCATIONID) = _cacheItem.ToStockLocationStockLocationID))
                          Select row).ToList()
                Catch ex As Exception
                    ' Any failure while the query runs is rethrown with this list's name and the
                    ' original as the inner exception. One such failure is Field(Of Boolean)
                    ' meeting a null ISINTERNAL while IsInternal is True.
                    Throw New Exception("Linq filtering exception for StockLocationMovement_List", ex)
                End Try

                ' The query has already run inside the Try. Count and CopyToDataTable read the
                ' list.
                If _dr IsNot Nothing AndAlso _dr.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, which is why the count is
                    ' checked first. Clone in the other branch gives the same columns with no
                    ' rows, so callers still see the full schema.
                    _cacheItem.MasterData = _dr.CopyToDataTable
                Else
                    ' Hack for empty data tables to persist the table structure.
                    _cacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy contains same table structure and data as original.
                _cacheItem.MasterData = MasterData.Copy
            End If
            ' The returned item always owns a new DataTable, whether a filtered copy, an empty
            ' clone or a full copy. Changes made to it therefore do not reach this item's
            ' MasterData.
            Return _cacheItem
        End Function

#End Region

    End Class

End Namespace
