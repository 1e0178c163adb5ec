Namespace Silos.AssetStatus_CurrentList
    ''' <summary>
    ''' Column names of the AssetStatus_CurrentList result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        Public ASSETMODELID As String = "ASSETMODELID"
        ''' <summary>
        ''' ApplyLinq reads this column as a nullable Integer and compares it with AssetStatusID.
        ''' </summary>
        Public ASSETSTATUSID As String = "ASSETSTATUSID"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        ''' <summary>
        ''' ApplyLinq reads this column as a nullable Integer and compares it with AssetTypeID.
        ''' </summary>
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public HASTOTALCOUNT As String = "HASTOTALCOUNT"
        ''' <summary>
        ''' ApplyLinq reads this as a non-nullable Boolean when IsNotPendingDelivery is True, so a
        ''' DBNull here makes that filter throw.
        ''' </summary>
        Public ISNOTPENDINGDELIVERY As String = "ISNOTPENDINGDELIVERY"
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public OWNERCLIENTID As String = "OWNERCLIENTID"
        Public SERVICETYPEID As String = "SERVICETYPEID"
        Public TOTALCOUNT As String = "TOTALCOUNT"
    End Module
End Namespace
