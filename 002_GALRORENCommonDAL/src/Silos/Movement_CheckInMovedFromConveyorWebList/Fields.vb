' Column-name strings for check-in rows; CLIENTID drives ApplyLinq's row-security filter.
Namespace Silos.Movement_CheckInMovedFromConveyorWebList
  Public Module Fields

#Region " Declarations "

    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public MOVEMENTID As String = "MOVEMENTID"
    Public CLIENTID As String = "CLIENTID"

    Public WEBUID As String = "WEBUID"

#End Region

  End Module
End Namespace
