' Public string constants naming the two ClientType fields.
Namespace Silos.ClientType
Public Module Fields
    'SSW_REQ_FIELDS
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"

End Module
End Namespace
