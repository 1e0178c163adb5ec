' Holds the upper-case status column names as string fields.
Namespace Silos.PickListStatus

  Public Module Fields

    #Region "Variables"

    Public PICKLISTSTATUSID As String = "PICKLISTSTATUSID"
    Public PICKLISTSTATUSNAME As String = "PICKLISTSTATUSNAME"

    #End Region

  End Module

End Namespace
