' Holds a fixed snapshot of 27 Boolean flags describing the stocktake details screen. The flags
' cover add or edit mode, stocktake type, completion and cancellation, and whether various grids
' and counts are empty. The constructor is the only place the private fields are written, and
' every property just returns its field, so a State never changes after it is built. A different
' situation needs a new State. Being a Structure, it is copied on assignment and when passed
' ByVal, so each holder works on its own independent copy.
Namespace Stocktake.Details

    ''' <summary>
    ''' A Structure still has an implicit parameterless constructor, so Dim s As State or New
    ''' State() gives all 27 flags False. In that case both IsAssetAudit and IsNotAssetAudit read
    ''' False, so code that branches on either member of a pair finds neither branch active.
    ''' </summary>
    Public Structure State

        ''' <summary>
        ''' One backing field per property, listed in the same alphabetical order as the properties
        ''' and the constructor parameters.
        ''' </summary>
        Private _Add As Boolean
        Private _Edit As Boolean
        Private _HasNoMovementGridData As Boolean
        Private _HasNoStockLocationMovementGridData As Boolean
        ''' <summary>
        ''' HasNoStocktakeAssetAuditImport and HasStocktakeAssetAuditImport are stored separately.
        ''' They are opposites only if the caller passes opposite values.
        ''' </summary>
        Private _HasNoStocktakeAssetAuditImport As Boolean
        Private _HasNoStocktakeAssetGridData As Boolean
        Private _HasNoStocktakeItemGridData As Boolean
        Private _HasStocktakeAssetAudit As Boolean
        Private _HasStocktakeAssetAuditImport As Boolean
        Private _IsAssetAudit As Boolean
        ''' <summary>
        ''' This combined flag is stored as given, not computed from IsAssetAudit and
        ''' HasStocktakeAssetAudit. It agrees with them only when the caller passes a matching
        ''' value, for example False whenever IsAssetAudit is False.
        ''' </summary>
        Private _IsAssetAuditAndHasNoStocktakeAssetAudit As Boolean
        Private _IsCancelled As Boolean
        Private _IsComplete As Boolean
        Private _IsDispatchPalletAssetWithReSort As Boolean
        ''' <summary>
        ''' These negated flags sit beside their positives: IsAssetAudit,
        ''' IsDispatchPalletAssetWithReSort, IsStockCageAssetWithoutResort and
        ''' StockTakeTypeID_IsStockLocation. Nothing here keeps a pair complementary, so a caller
        ''' passing True for both IsAssetAudit and IsNotAssetAudit gets both properties True.
        ''' </summary>
        Private _IsNotAssetAudit As Boolean
        Private _IsNotDispatchPalletAssetWithReSort As Boolean
        Private _IsNotStockCageAssetWithoutResort As Boolean
        Private _IsNotStockLocation As Boolean
        Private _IsStockCageAssetWithoutResort As Boolean
        ''' <summary>
        ''' The stock location filter flags for the asset tab and the item tab are independent. One
        ''' tab's filter can read complete while the other's does not.
        ''' </summary>
        Private _StocktakeAsset_StocktakeStockLocationIDFilter_IsComplete As Boolean
        Private _StocktakeItem_StocktakeStockLocationIDFilter_IsComplete As Boolean
        Private _StockTakeTypeID_IsStockLocation As Boolean
        ''' <summary>
        ''' Count flags come in two phrasings, so read each by its own sense. For the two
        ''' GreaterThanZero totals, True means non-empty; for the three Zero counts below, True
        ''' means empty.
        ''' </summary>
        Private _TotalStocktakeAssetCount_GreaterThanZero As Boolean
        Private _TotalStocktakeItemCount_GreaterThanZero As Boolean
        Private _ZeroMovementCount As Boolean
        Private _ZeroStockLocationMovementCount As Boolean
        Private _ZeroStocktakeStockLocationCount As Boolean

        ''' <summary>
        ''' Every property is ReadOnly with only a Get, so a State can be read but not changed flag
        ''' by flag. Assigning to any of these properties, even on a copy, does not compile.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property

        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property

        ''' <summary>
        ''' The grid-data flags are separate from the count flags further down, such as
        ''' ZeroMovementCount. The structure does not link them, so a State can report
        ''' HasNoMovementGridData True while ZeroMovementCount is False.
        ''' </summary>
        Public ReadOnly Property HasNoMovementGridData As Boolean
            Get
                Return _HasNoMovementGridData
            End Get
        End Property

        Public ReadOnly Property HasNoStockLocationMovementGridData As Boolean
            Get
                Return _HasNoStockLocationMovementGridData
            End Get
        End Property

        Public ReadOnly Property HasNoStocktakeAssetAuditImport As Boolean
            Get
                Return _HasNoStocktakeAssetAuditImport
            End Get
        End Property

        Public ReadOnly Property HasNoStocktakeAssetGridData As Boolean
            Get
                Return _HasNoStocktakeAssetGridData
            End Get
        End Property

        Public ReadOnly Property HasNoStocktakeItemGridData As Boolean
            Get
                Return _HasNoStocktakeItemGridData
            End Get
        End Property

        Public ReadOnly Property HasStocktakeAssetAudit As Boolean
            Get
                Return _HasStocktakeAssetAudit
            End Get
        End Property

        Public ReadOnly Property HasStocktakeAssetAuditImport As Boolean
            Get
                Return _HasStocktakeAssetAuditImport
            End Get
        End Property

        Public ReadOnly Property IsAssetAudit As Boolean
            Get
                Return _IsAssetAudit
            End Get
        End Property

        Public ReadOnly Property IsAssetAuditAndHasNoStocktakeAssetAudit As Boolean
            Get
                Return _IsAssetAuditAndHasNoStocktakeAssetAudit
            End Get
        End Property

        Public ReadOnly Property IsCancelled As Boolean
            Get
                Return _IsCancelled
            End Get
        End Property

        Public ReadOnly Property IsComplete As Boolean
            Get
                Return _IsComplete
            End Get
        End Property

        Public ReadOnly Property IsDispatchPalletAssetWithReSort As Boolean
            Get
                Return _IsDispatchPalletAssetWithReSort
            End Get
        End Property

        Public ReadOnly Property IsNotAssetAudit As Boolean
            Get
                Return _IsNotAssetAudit
            End Get
        End Property

        Public ReadOnly Property IsNotDispatchPalletAssetWithReSort As Boolean
            Get
                Return _IsNotDispatchPalletAssetWithReSort
            End Get
        End Property

        Public ReadOnly Property IsNotStockCageAssetWithoutResort As Boolean
            Get
                Return _IsNotStockCageAssetWithoutResort
            End Get
        End Property

        Public ReadOnly Property IsNotStockLocation As Boolean
            Get
                Return _IsNotStockLocation
            End Get
        End Property

        Public ReadOnly Property IsStockCageAssetWithoutResort As Boolean
            Get
                Return _IsStockCageAssetWithoutResort
            End Get
        End Property

        Public ReadOnly Property StocktakeAsset_StocktakeStockLocationIDFilter_IsComplete As Boolean
            Get
                Return _StocktakeAsset_StocktakeStockLocationIDFilter_IsComplete
            End Get
        End Property

        Public ReadOnly Property StocktakeItem_StocktakeStockLocationIDFilter_IsComplete As Boolean
            Get
                Return _StocktakeItem_StocktakeStockLocationIDFilter_IsComplete
            End Get
        End Property

        Public ReadOnly Property StockTakeTypeID_IsStockLocation As Boolean
            Get
                Return _StockTakeTypeID_IsStockLocation
            End Get
        End Property

        Public ReadOnly Property TotalStocktakeAssetCount_GreaterThanZero As Boolean
            Get
                Return _TotalStocktakeAssetCount_GreaterThanZero
            End Get
        End Property

        Public ReadOnly Property TotalStocktakeItemCount_GreaterThanZero As Boolean
            Get
                Return _TotalStocktakeItemCount_GreaterThanZero
            End Get
        End Property

        Public ReadOnly Property ZeroMovementCount As Boolean
            Get
                Return _ZeroMovementCount
            End Get
        End Property

        Public ReadOnly Property ZeroStockLocationMovementCount As Boolean
            Get
                Return _ZeroStockLocationMovementCount
            End Get
        End Property

        Public ReadOnly Property ZeroStocktakeStockLocationCount As Boolean
            Get
                Return _ZeroStocktakeStockLocationCount
            End Get
        End Property

        ''' <summary>
        ''' Takes all 27 flags positionally, in the same order as the fields. Because every
        ''' parameter is Boolean, swapping two arguments still compiles and silently sets the wrong
        ''' flags. Named arguments such as IsCancelled:=True make each call site state which flag it
        ''' sets.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoMovementGridData As Boolean, ByVal HasNoStockLocationMovementGridData As Boolean, ByVal HasNoStocktakeAssetAuditImport As Boolean, ByVal HasNoStocktakeAssetGridData As Boolean, ByVal HasNoStocktakeItemGridData As Boolean, ByVal HasStocktakeAssetAudit As Boolean, ByVal HasStocktakeAssetAuditImport As Boolean, ByVal IsAssetAudit As Boolean, ByVal IsAssetAuditAndHasNoStocktakeAssetAudit As Boolean, ByVal IsCancelled As Boolean, ByVal IsComplete As Boolean, ByVal IsDispatchPalletAssetWithReSort As Boolean, ByVal IsNotAssetAudit As Boolean, ByVal IsNotDispatchPalletAssetWithReSort As Boolean, ByVal IsNotStockCageAssetWithoutResort As Boolean, ByVal IsNotStockLocation As Boolean, ByVal IsStockCageAssetWithoutResort As Boolean, ByVal StocktakeAsset_StocktakeStockLocationIDFilter_IsComplete As Boolean, ByVal StocktakeItem_StocktakeStockLocationIDFilter_IsComplete As Boolean, ByVal StockTakeTypeID_IsStockLocation As Boolean, ByVal TotalStocktakeAssetCount_GreaterThanZero As Boolean, ByVal TotalStocktakeItemCount_GreaterThanZero As Boolean, ByVal ZeroMovementCount As Boolean, ByVal ZeroStockLocationMovementCount As Boolean, ByVal ZeroStocktakeStockLocationCount As Boolean)
            ' Inside this constructor each parameter name hides the property of the same name, so
            ' the assignments target the underscore fields. Writing Add = Add here would only
            ' assign the parameter to itself.
            _Add = Add
            _Edit = Edit
            _HasNoMovementGridData = HasNoMovementGridData
            _HasNoStockLocationMovementGridData = HasNoStockLocationMovementGridData
            _HasNoStocktakeAssetAuditImport = HasNoStocktakeAssetAuditImport
            _HasNoStocktakeAssetGridData = HasNoStocktakeAssetGridData
            _HasNoStocktakeItemGridData = HasNoStocktakeItemGridData
            _HasStocktakeAssetAudit = HasStocktakeAssetAudit
            _HasStocktakeAssetAuditImport = HasStocktakeAssetAuditImport
            _IsAssetAudit = IsAssetAudit
            _IsAssetAuditAndHasNoStocktakeAssetAudit = IsAssetAuditAndHasNoStocktakeAssetAudit
            _IsCancelled = IsCancelled
            _IsComplete = IsComplete
            _IsDispatchPalletAssetWithReSort = IsDispatchPalletAssetWithReSort
            _IsNotAssetAudit = IsNotAssetAudit
            _IsNotDispatchPalletAssetWithReSort = IsNotDispatchPalletAssetWithReSort
            _IsNotStockCageAssetWithoutResort = IsNotStockCageAssetWithoutResort
            _IsNotStockLocation = IsNotStockLocation
            _IsStockCageAssetWithoutResort = IsStockCageAssetWithoutResort
            _StocktakeAsset_StocktakeStockLocationIDFilter_IsComplete = StocktakeAsset_StocktakeStockLocationIDFilter_IsComplete
            _StocktakeItem_StocktakeStockLocationIDFilter_IsComplete = StocktakeItem_StocktakeStockLocationIDFilter_IsComplete
            _StockTakeTypeID_IsStockLocation = StockTakeTypeID_IsStockLocation
            _TotalStocktakeAssetCount_GreaterThanZero = TotalStocktakeAssetCount_GreaterThanZero
            _TotalStocktakeItemCount_GreaterThanZero = TotalStocktakeItemCount_GreaterThanZero
            _ZeroMovementCount = ZeroMovementCount
            _ZeroStockLocationMovementCount = ZeroStockLocationMovementCount
            ' Every field is assigned, so no flag keeps its default False by omission. Adding a
            ' flag means adding a field, a property, a parameter in the matching position and an
            ' assignment here.
            _ZeroStocktakeStockLocationCount = ZeroStocktakeStockLocationCount
        End Sub

    End Structure

End Namespace
