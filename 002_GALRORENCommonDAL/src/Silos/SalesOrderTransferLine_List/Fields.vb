' Column-name strings for the rows of the transfer line list result, used to index its DataTable
' columns by shared fields instead of repeated literals. The module is Partial, so its names must
' not clash with any other declaration of Fields in this namespace.
Namespace Silos.SalesOrderTransferLine_List

    Partial Public Module Fields

        ''' <summary>
        ''' Each value equals its own name, so a column is looked up by the exact upper-case text
        ''' the procedure returns.
        ''' </summary>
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
        ''' <summary>
        ''' Each CANBLANK name matches a column above with the prefix added, for example
        ''' CANBLANKNEWASSETOWNER with NEWASSETOWNER.
        ''' </summary>
        Public CANBLANKBREAKDESCRIPTION As String = "CANBLANKBREAKDESCRIPTION"
        Public CANBLANKNEWASSETLIFEENDDATE As String = "CANBLANKNEWASSETLIFEENDDATE"
        Public CANBLANKNEWASSETOWNER As String = "CANBLANKNEWASSETOWNER"
        Public CANBLANKNEWASSETSTOCKLOCATION As String = "CANBLANKNEWASSETSTOCKLOCATION"
        Public CANBLANKNEWASSETSTOCKLOCATIONCATEGORY As String = "CANBLANKNEWASSETSTOCKLOCATIONCATEGORY"
        Public CANBLANKNEWSERVICECONTRACT As String = "CANBLANKNEWSERVICECONTRACT"



#Region " Constants "

    ''' <summary>
    ''' These sit in the same module despite the region and outer indent, so they are reached as
    ''' Fields members like those above. Names shared with the invalid import Fields, such as
    ''' ASSETSERIALNO and SALESORDERID, do not clash because each module sits in its own namespace.
    ''' </summary>
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SALESORDERTRANSFERLINEID As String = "SALESORDERTRANSFERLINEID"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public TRANSFERFROMSALESORDERLINEID As String = "TRANSFERFROMSALESORDERLINEID"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETID As String = "ASSETID"
    Public CURRENTSALESORDERID As String = "CURRENTSALESORDERID"
    Public CURRENTSERVICECONTRACTID As String = "CURRENTSERVICECONTRACTID"
    Public CURRENTSERVICECONTRACTNAME As String = "CURRENTSERVICECONTRACTNAME"
    Public HASTRANSFERTOSERVICECONTRACT As String = "HASTRANSFERTOSERVICECONTRACT"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public SUGGESTEDOWNERCLIENTID As String = "SUGGESTEDOWNERCLIENTID"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
    Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"
    Public TRANSFERTOSERVICECONTRACTNAME As String = "TRANSFERTOSERVICECONTRACTNAME"

#End Region

    End Module
End Namespace
