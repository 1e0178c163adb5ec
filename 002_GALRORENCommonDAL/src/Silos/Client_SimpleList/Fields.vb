' Column names of the Client_SimpleList result, which ApplyLinq reads through DataRow.Field. They
' are public module fields, not constants, so assigning a new value to one changes the column that
' every later lookup uses.
Namespace Silos.Client_SimpleList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTOTHER As String = "ISNOTOTHER"
    Public HASCLIENTASSETIMPORT As String = "HASCLIENTASSETIMPORT"
    Public HASSERVICECONTRACT As String = "HASSERVICECONTRACT"
    Public HASACTIVECONFIRMEDSERVICECONTRACT As String = "HASACTIVECONFIRMEDSERVICECONTRACT"
    Public ISMANUFACTURER As String = "ISMANUFACTURER"
    Public ISMIXEDREPATSTOCKCAGE As String = "ISMIXEDREPATSTOCKCAGE"
    Public HASCLIENTINVOICELINETYPE As String = "HASCLIENTINVOICELINETYPE"

    Public DEFAULTCLIENTINVOICEGROUPTYPEID As String = "DEFAULTCLIENTINVOICEGROUPTYPEID"
End Module
End Namespace
