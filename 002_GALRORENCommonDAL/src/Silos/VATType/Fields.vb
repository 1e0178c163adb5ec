' Public strings naming the two VAT type columns, each equal to its field name.
Namespace Silos.VATType
    Public Module Fields
        Public VATTYPEID As String = "VATTYPEID"
        Public VATTYPENAME As String = "VATTYPENAME"
    End Module
End Namespace
