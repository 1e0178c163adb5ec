Namespace Silos.SalesOrderTransferLine_List

    ''' <summary>
    ''' Column names for SalesOrderTransferLine_List result rows; each value spells its member name
    ''' exactly. The CANBLANK names are columns of their own, each sharing its suffix with a column
    ''' listed above.
    ''' </summary>
    Public Module Fields

        Public ASSETTYPE As String = "ASSETTYPE"
        Public BREAKDESCRIPTION As String = "BREAKDESCRIPTION"
        Public ID As String = "ID"
        Public IMPORTID As String = "IMPORTID"
        Public LINECREATEDBY As String = "LINECREATEDBY"
        Public LINECREATEDDATE As String = "LINECREATEDDATE"
        Public LINEMODIFIEDBY As String = "LINEMODIFIEDBY"
        Public LINEMODIFIEDDATE As String = "LINEMODIFIEDDATE"
        Public NEWASSETLIFEENDDATE As String = "NEWASSETLIFEENDDATE"
        Public NEWASSETOWNER As String = "NEWASSETOWNER"
        Public NEWASSETSTOCKLOCATION As String = "NEWASSETSTOCKLOCATION"
        Public NEWASSETSTOCKLOCATIONCATEGORY As String = "NEWASSETSTOCKLOCATIONCATEGORY"
        Public NEWSERVICECONTRACT As String = "NEWSERVICECONTRACT"
        Public SERIALNO As String = "SERIALNO"
        Public SYSTEMSTATUS As String = "SYSTEMSTATUS"
        Public CANBLANKBREAKDESCRIPTION As String = "CANBLANKBREAKDESCRIPTION"
        Public CANBLANKNEWASSETLIFEENDDATE As String = "CANBLANKNEWASSETLIFEENDDATE"
        Public CANBLANKNEWASSETOWNER As String = "CANBLANKNEWASSETOWNER"
        Public CANBLANKNEWASSETSTOCKLOCATION As String = "CANBLANKNEWASSETSTOCKLOCATION"
        Public CANBLANKNEWASSETSTOCKLOCATIONCATEGORY As String = "CANBLANKNEWASSETSTOCKLOCATIONCATEGORY"
        Public CANBLANKNEWSERVICECONTRACT As String = "CANBLANKNEWSERVICECONTRACT"

    End Module
End Namespace
