' Holds three upper-case field-name strings as public module variables, which callers can
' reassign.
Namespace Silos.Client_DispatchToClientByDispatchLoadID

  Public Module Fields

    Public DISPATCHLOADID As String = "DISPATCHLOADID"
    Public DISPATCHTOCLIENTID As String = "DISPATCHTOCLIENTID"
    Public DISPATCHTOCLIENTNAME As String = "DISPATCHTOCLIENTNAME"

  End Module

End Namespace
