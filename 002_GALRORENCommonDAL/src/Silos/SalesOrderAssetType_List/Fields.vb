' Public string fields naming the columns of the SalesOrderAssetType_List result, for reading
' MasterData rows by name.
Namespace Silos.SalesOrderAssetType_List

  Public Module Fields

    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public SALESORDERASSETTYPEID As String = "SALESORDERASSETTYPEID"
    Public SALESORDERID As String = "SALESORDERID"
    Public ISSELECTED As String = "ISSELECTED"

  End Module

End Namespace
