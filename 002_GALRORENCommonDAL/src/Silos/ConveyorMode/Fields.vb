' Public module of string fields, each equal to its own name, for the conveyor mode ID, the mode
' name and six IS-prefixed columns.
Namespace Silos.ConveyorMode
    Public Module Fields
        Public CONVEYORMODEID As String = "CONVEYORMODEID"
        Public ISCHECKIN As String = "ISCHECKIN"
        Public ISPOSTCHECKINRESORT As String = "ISPOSTCHECKINRESORT"
        Public MODENAME As String = "MODENAME"
        Public ISDISPATCHPICK As String = "ISDISPATCHPICK"
        Public ISSTOCKTAKERESORT As String = "ISSTOCKTAKERESORT"
        Public ISCONVEYOROUTPUT As String = "ISCONVEYOROUTPUT"
        Public ISDISPATCHPALLETRESORT As String = "ISDISPATCHPALLETRESORT"
    End Module
End Namespace
