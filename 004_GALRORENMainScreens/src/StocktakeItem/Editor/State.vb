' Read-only snapshot of the editor's mode: whether it is adding, editing, and whether a stocktake
' item status ID exists. All three are set once by the constructor.
Namespace StocktakeItem.Editor
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasStocktakeItemStatusID As Boolean

        Public Sub New(ByVal Add As Boolean,
                       ByVal Edit As Boolean,
                       ByVal HasStocktakeItemStatusID As Boolean)
            _Add = Add
            _Edit = Edit
            _HasStocktakeItemStatusID = HasStocktakeItemStatusID
        End Sub


    End Structure
End Namespace
