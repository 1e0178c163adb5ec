' Names the upper-case column names of pick list data as string fields, each with a value equal to
' its own identifier. This lets callers refer to a column through a symbol instead of repeating a
' string literal. Several names come in opposite pairs, such as ISCOMPLETE and ISNOTCOMPLETE,
' ISCANCELLED and ISNOTCANCELLED, ISABORTED and ISNOTABORTED, and ISINBOUND and ISOUTBOUND.
Namespace Silos.PickList

  Public Module Fields

    #Region "Variables"

    ''' <summary>
    ''' The fields are Public module variables rather than Const, so they are read at run time and
    ''' every caller sees the same instance.
    ''' </summary>
    Public ADDEDTEXT As String = "ADDEDTEXT"
    Public CONFIRMEDTEXT As String = "CONFIRMEDTEXT"
    Public PICKLISTID As String = "PICKLISTID"
    Public FROMLOCATIONID As String = "FROMLOCATIONID"
    Public TOLOCATIONID As String = "TOLOCATIONID"
    Public PICKDATE As String = "PICKDATE"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public PICKLISTREF As String = "PICKLISTREF"
    Public SUBTITLETEXT As String = "SUBTITLETEXT"
    Public HASPICKLISTITEM As String = "HASPICKLISTITEM"
    ''' <summary>
    ''' Has the same name and value as the field in the PickListStatus module.
    ''' </summary>
    Public PICKLISTSTATUSNAME As String = "PICKLISTSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ISCANCELLED As String = "ISCANCELLED"
    Public STOCKLOCATIONMOVEMENTCOUNT As String = "STOCKLOCATIONMOVEMENTCOUNT"
    Public FROMSTOCKLOCATIONID As String = "FROMSTOCKLOCATIONID"
    Public ISCOMPLETE As String = "ISCOMPLETE"
    Public NOTES As String = "NOTES"
    Public TOSTOCKLOCATIONID As String = "TOSTOCKLOCATIONID"
    Public VEHICLEREG As String = "VEHICLEREG"
    Public COMPLETEDTEXT As String = "COMPLETEDTEXT"
    Public PICKLISTITEMCOUNT As String = "PICKLISTITEMCOUNT"
    Public ABORTEDTEXT As String = "ABORTEDTEXT"
    Public CANCELLEDTEXT As String = "CANCELLEDTEXT"
    Public ISINBOUND As String = "ISINBOUND"
    Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
    Public ISOUTBOUND As String = "ISOUTBOUND"
    Public ISNOTCANCELLED As String = "ISNOTCANCELLED"
    Public ISABORTED As String = "ISABORTED"
    Public ISNOTABORTED As String = "ISNOTABORTED"
    Public ISOPEN As String = "ISOPEN"
    Public FROMLOCATIONNAME As String = "FROMLOCATIONNAME"
    Public TOLOCATIONNAME As String = "TOLOCATIONNAME"
    Public FROMSTOCKLOCATIONNAME As String = "FROMSTOCKLOCATIONNAME"
    Public TOSTOCKLOCATIONNAME As String = "TOSTOCKLOCATIONNAME"
    Public ISLOCKED As String = "ISLOCKED"

    #End Region

  End Module

End Namespace
