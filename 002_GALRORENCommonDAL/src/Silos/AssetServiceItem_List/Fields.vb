Namespace Silos.AssetServiceItem_List

    ''' <summary>
    ''' Column names expected in the result of usp_GetAssetServiceItem_List. ApplyLinq filters on
    ''' SERVICEITEMTYPEID.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' Each member's value is the same text as its own name, so callers can look up result
        ''' columns through the member instead of repeating literals. These are plain Public
        ''' variables, not Const, so assigning one anywhere changes the column name for every
        ''' caller.
        ''' </summary>
        Public ASSETSERVICEITEMID As String = "ASSETSERVICEITEMID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public SERVICEITEMTYPEID As String = "SERVICEITEMTYPEID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public ASSETSERVICEITEMSTATUSNAME As String = "ASSETSERVICEITEMSTATUSNAME"
        Public SERVICEITEMFULLNAME As String = "SERVICEITEMFULLNAME"
        Public COMPOSITEFAILURECODE As String = "COMPOSITEFAILURECODE"
        Public ASSETSERVICEFILECOUNT As String = "ASSETSERVICEFILECOUNT"
        Public CANHAVEASSETSERVICEFILE As String = "CANHAVEASSETSERVICEFILE"
        Public PROCESSEDTEXT As String = "PROCESSEDTEXT"
        ''' <summary>
        ''' A value must match the column name the procedure returns, or lookups by that member will
        ''' not find the column.
        ''' </summary>
        Public RESULTSTEXT As String = "RESULTSTEXT"

    End Module

End Namespace
