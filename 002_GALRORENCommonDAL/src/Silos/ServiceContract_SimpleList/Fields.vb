' Holds the service-contract simple-list column names as public string variables, each set to its
' own name, so code can refer to columns through this module instead of literal strings.
Namespace Silos.ServiceContract_SimpleList
    Public Module Fields
        ''' <summary>
        ''' These are variables rather than constants, so any code can reassign them at runtime.
        ''' </summary>
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public CLIENTID As String = "CLIENTID"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public SERVICECONTRACTFULLNAME As String = "SERVICECONTRACTFULLNAME"
        Public SERVICETYPEID As String = "SERVICETYPEID"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public SERVICECONTRACTNAMEWITHDEFAULT As String = "SERVICECONTRACTNAMEWITHDEFAULT"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISNOTQUARANTINE As String = "ISNOTQUARANTINE"
        Public ISNOTREPATRIATION As String = "ISNOTREPATRIATION"
        Public ISCONFIRMED As String = "ISCONFIRMED"
    End Module
End Namespace
