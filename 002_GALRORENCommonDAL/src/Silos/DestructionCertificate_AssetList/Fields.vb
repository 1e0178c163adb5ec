' Names the asset-list result columns as public string fields, giving callers one spelling for
' reading rows.
Namespace Silos.DestructionCertificate_AssetList

  Public Module Fields

    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
    Public DESTROYEDQTY As String = "DESTROYEDQTY"
    Public DESTRUCTIONCERTIFICATEID As String = "DESTRUCTIONCERTIFICATEID"

  End Module

End Namespace
