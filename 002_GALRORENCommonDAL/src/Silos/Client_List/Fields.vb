' Names the Client_List result columns; ApplyLinq reads the six flag columns through these names
' with Field(Of Boolean), and a name the result table lacks makes its filter throw.
Namespace Silos.Client_List
Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public ISACTIVE As String = "ISACTIVE"
    Public KEYCONTACTNAME As String = "KEYCONTACTNAME"
    Public ISINSTALLER As String = "ISINSTALLER"
    Public ISOWNER As String = "ISOWNER"
    Public CLIENTREF As String = "CLIENTREF"
    Public HASACTIVECONFIRMEDSERVICECONTRACT As String = "HASACTIVECONFIRMEDSERVICECONTRACT"
    Public ISMANUFACTURER As String = "ISMANUFACTURER"
    Public ISOTHER As String = "ISOTHER"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module
End Namespace
