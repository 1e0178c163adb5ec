Imports RalnoRo.WinForms.Interfaces

Namespace StockLocation_StockCage.Editor

    ''' <summary>
    ''' Optional pre-filter values for opening the screen. HasSpawnCallValue becomes True once any
    ''' value is set, and no setter turns it back to False, so assigning Nothing after a value
    ''' leaves the flag True.
    ''' </summary>
    Public Class SpawnParameters : Implements ISpawnParameters

        ''' <summary>
        ''' Its setter is public, so callers can also assign it directly, including back to False,
        ''' which is the only way it returns to False after a property setter has raised it.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' No member of this class sets this flag; callers set it directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Integer filters start as Nothing, so a fresh instance reports no value for each of them;
        ''' 0 counts as a value, not as unset.
        ''' </summary>
        Private _AssetTypeID As System.Nullable(Of Integer) = Nothing
        Private _ConsignmentClientID As System.Nullable(Of Integer) = Nothing
        ''' <summary>
        ''' These three flags start as False rather than Nothing, so reading one before any
        ''' assignment gives False.
        ''' </summary>
        Private _IsInternal As System.Nullable(Of Boolean) = False
        ''' <summary>
        ''' A getter returning False cannot tell an unassigned flag from one explicitly set to
        ''' False, and neither case raises HasSpawnCallValue.
        ''' </summary>
        Private _IsStockCageForeignAsset As System.Nullable(Of Boolean) = False
        Private _IsStockCageRepatriation As System.Nullable(Of Boolean) = False
        Private _LocationID As System.Nullable(Of Integer) = Nothing
        Private _StockCageAssetModelID As System.Nullable(Of Integer) = Nothing
        Private _StockCageAssetStatusID As System.Nullable(Of Integer) = Nothing
        Private _StockCageFailureCategoryID As System.Nullable(Of Integer) = Nothing
        Private _StockCageModelGroupID As System.Nullable(Of Integer) = Nothing
        Private _StockCageOwnerClientID As System.Nullable(Of Integer) = Nothing
        Private _StockCageReturnReasonID As System.Nullable(Of Integer) = Nothing
        Private _StockCageServiceContractID As System.Nullable(Of Integer) = Nothing

        ''' <summary>
        ''' Each integer property has the same shape: the getter returns its backing field, and the
        ''' setter stores the value first and then raises HasSpawnCallValue. On a fresh instance,
        ''' AssetTypeID = Nothing stores Nothing and leaves the flag False, while AssetTypeID = 7
        ''' stores 7 and sets the flag True.
        ''' </summary>
        Public Property AssetTypeID As Integer?
            Get
                Return _AssetTypeID
            End Get
            Set(value As Integer?)
                _AssetTypeID = value
                ' Any non-null value raises the flag, including 0.
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' Same store-then-raise rule as AssetTypeID; a null assignment clears only this field, not
        ''' the flag.
        ''' </summary>
        Public Property ConsignmentClientID As Integer?
            Get
                Return _ConsignmentClientID
            End Get
            Set(value As Integer?)
                _ConsignmentClientID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' Boolean filters differ from the integer ones, because a non-null value is not enough. On
        ''' a fresh instance, IsInternal = False stores False and leaves HasSpawnCallValue False,
        ''' while IsInternal = True stores True and sets it.
        ''' </summary>
        Public Property IsInternal As Boolean?
            Get
                Return _IsInternal
            End Get
            Set(value As Boolean?)
                ' Assigning Nothing here replaces the initial False, so the getter then returns
                ' Nothing rather than False.
                _IsInternal = value
                ' Only True raises the flag. False leaves it unchanged, and so does Nothing,
                ' because comparing Nothing with True yields Nothing, which If treats as not met.
                If value = True Then HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' Follows the IsInternal rule: only an assigned True raises HasSpawnCallValue, and
        ''' assigning Nothing replaces the initial False with Nothing.
        ''' </summary>
        Public Property IsStockCageForeignAsset As Boolean?
            Get
                Return _IsStockCageForeignAsset
            End Get
            Set(value As Boolean?)
                _IsStockCageForeignAsset = value
                If value = True Then HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' Same True-only rule as IsInternal and IsStockCageForeignAsset.
        ''' </summary>
        Public Property IsStockCageRepatriation As Boolean?
            Get
                Return _IsStockCageRepatriation
            End Get
            Set(value As Boolean?)
                _IsStockCageRepatriation = value
                If value = True Then HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' Integer rule again: LocationID = 0 raises HasSpawnCallValue just as any other non-null
        ''' number does.
        ''' </summary>
        Public Property LocationID As Integer?
            Get
                Return _LocationID
            End Get
            Set(value As Integer?)
                _LocationID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' The remaining integer properties below all use the same store-then-raise rule, and each
        ''' keeps its own backing field, so setting one never changes another.
        ''' </summary>
        Public Property StockCageAssetModelID As Integer?
            Get
                Return _StockCageAssetModelID
            End Get
            Set(value As Integer?)
                _StockCageAssetModelID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property StockCageAssetStatusID As Integer?
            Get
                Return _StockCageAssetStatusID
            End Get
            Set(value As Integer?)
                _StockCageAssetStatusID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' A value of 0 or a negative number is stored as given and raises the flag, because the
        ''' setter applies no range check.
        ''' </summary>
        Public Property StockCageFailureCategoryID As Integer?
            Get
                Return _StockCageFailureCategoryID
            End Get
            Set(value As Integer?)
                _StockCageFailureCategoryID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property StockCageModelGroupID As Integer?
            Get
                Return _StockCageModelGroupID
            End Get
            Set(value As Integer?)
                _StockCageModelGroupID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property StockCageOwnerClientID As Integer?
            Get
                Return _StockCageOwnerClientID
            End Get
            Set(value As Integer?)
                _StockCageOwnerClientID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property StockCageReturnReasonID As Integer?
            Get
                Return _StockCageReturnReasonID
            End Get
            Set(value As Integer?)
                _StockCageReturnReasonID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' Like the other setters, this one never reads or changes HasVisibleFilterSpawnCallValue,
        ''' so the two flags can disagree.
        ''' </summary>
        Public Property StockCageServiceContractID As Integer?
            Get
                Return _StockCageServiceContractID
            End Get
            Set(value As Integer?)
                _StockCageServiceContractID = value
                If Not value Is Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class


End Namespace
