' Holds the single tab name "Main" for the conveyor asset editor namespace.
Namespace ConveyorAsset.Editor
    Module Constants

        Public Const TAB_MAIN As String = "Main"

    End Module
End Namespace
