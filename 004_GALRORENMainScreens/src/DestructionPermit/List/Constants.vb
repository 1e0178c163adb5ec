' Gives the one tab and the one grid of this list screen string keys; both keys have the value
' "Grid".
Namespace DestructionPermit.List
Module Constants

#Region "Tabs"

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region "Grids"

    Public Const GRID As String = "Grid"

#End Region

End Module
End Namespace
