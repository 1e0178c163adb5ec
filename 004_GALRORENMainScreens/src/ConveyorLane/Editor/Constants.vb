' Holds the single tab name "Main" for the conveyor lane editor namespace.
Namespace ConveyorLane.Editor
    Module Constants

        Public Const TAB_MAIN As String = "Main"

    End Module
End Namespace
