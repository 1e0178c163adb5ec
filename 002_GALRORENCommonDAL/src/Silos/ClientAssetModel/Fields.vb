' Column name strings for client asset model data, held as public fields rather than constants, so
' they can be reassigned at run time.
Namespace Silos.ClientAssetModel

  Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public CLIENTASSETMODELID As String = "CLIENTASSETMODELID"
    Public CLIENTID As String = "CLIENTID"
    Public MAXASSETPERSTOCKLAYER As String = "MAXASSETPERSTOCKLAYER"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
  End Module

End Namespace
