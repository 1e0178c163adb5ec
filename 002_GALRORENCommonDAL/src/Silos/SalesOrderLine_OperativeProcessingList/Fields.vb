Namespace Silos.SalesOrderLine_OperativeProcessingList
    ''' <summary>
    ''' Column names returned by usp_GetSalesOrderLine_OperativeProcessingList. ApplyLinq reads the
    ''' six ID columns by these names as Integer?, so a renamed or retyped column breaks filtering.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Each member is a Public field rather than a Const, so any code that assigns to it
        ''' changes the column name every reader uses from then on; each value is the same text as
        ''' its member name.
        ''' </summary>
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public NOOFCAPS As String = "NOOFCAPS"
        Public OPERATIVEPROCESSINGSTATUSNAME As String = "OPERATIVEPROCESSINGSTATUSNAME"
        ''' <summary>
        ''' These three PROCESSED columns hold who processed the line and when, and follow the same
        ''' name-equals-value pattern as the ID and NAME pairs above.
        ''' </summary>
        Public PROCESSEDBYUID As String = "PROCESSEDBYUID"
        Public PROCESSEDDATETIME As String = "PROCESSEDDATETIME"
        Public PROCESSEDUSERINITIALS As String = "PROCESSEDUSERINITIALS"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public USERROLEID As String = "USERROLEID"
        Public USERROLENAME As String = "USERROLENAME"
        ''' <summary>
        ''' The status, dispatch and service type names below must match the returned columns
        ''' exactly, just like the earlier ones.
        ''' </summary>
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public DISPATCHEDDATE As String = "DISPATCHEDDATE"
        Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
        Public DISPATCHTOCLIENTNAME As String = "DISPATCHTOCLIENTNAME"
        Public DISPATCHTOFULLADDRESS As String = "DISPATCHTOFULLADDRESS"
        Public SERVICETYPENAME As String = "SERVICETYPENAME"
    End Module
End Namespace
