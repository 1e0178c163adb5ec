' Names the columns of the code-and-failure list result table. CacheItem.ApplyLinq reads rows by
' these names, and the entries marked for filtering are exactly the eight columns it compares.
Imports <xmlns:ns="AssetServiceItem_CodeAndFailureList.ProcName.xsd">
Imports GALROREN.Common.ClientSpecifics
Namespace Silos.AssetServiceItem_CodeAndFailureList
	''' <summary>
	''' Values must match the result column names, because a name that is not in the table makes
	''' DataRow.Field throw, and ApplyLinq then wraps that error.
	''' </summary>
	Public Module Fields
		Public ASSETMODELID As String = "ASSETMODELID"                                                                  'REQUIRED FOR LINQ FILTERING
		Public ASSETMODELNAME As String = "ASSETMODELNAME"
		Public ASSETSERIALNO As String = "ASSETSERIALNO"                                                                'REQUIRED FOR LINQ FILTERING
		Public ASSETSERVICEITEMID As String = "ASSETSERVICEITEMID"
		Public ASSETSERVICEITEMSTATUSNAME As String = "ASSETSERVICEITEMSTATUSNAME"
		Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
		''' <summary>
		''' These three share names with CacheItem properties but are not used in ApplyLinq; those
		''' values reach only the stored procedure.
		''' </summary>
		Public ASSETTYPEID As String = "ASSETTYPEID"
		Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
		Public FAILURECATEGORYID As String = "FAILURECATEGORYID"                                                        'REQUIRED FOR LINQ FILTERING
		Public FAILURECATEGORYNAME As String = "FAILURECATEGORYNAME"
		Public FILTERASSETSERVICEITEMSTATUSID As String = "FILTERASSETSERVICEITEMSTATUSID"
		''' <summary>
		''' ISINSTOCK and ISLAST are read as non-nullable Boolean, so a null in either column fails
		''' the filter once that flag is set.
		''' </summary>
		Public ISINSTOCK As String = "ISINSTOCK"                                                                        'REQUIRED FOR LINQ FILTERING
		Public ISLAST As String = "ISLAST"                                                                              'REQUIRED FOR LINQ FILTERING
		Public POSTTESTRESULTTEXT As String = "POSTTESTRESULTTEXT"
		Public PRETESTRESULTTEXT As String = "PRETESTRESULTTEXT"
		Public PROCESSEDDATETIME As String = "PROCESSEDDATETIME"
		Public REPAIRSUCCESSYNANSWERID As String = "REPAIRSUCCESSYNANSWERID"                                            'REQUIRED FOR LINQ FILTERING
		Public REPAIRSUCCESSYNANSWERNAME As String = "REPAIRSUCCESSYNANSWERNAME"
		Public SALESORDERNO As String = "SALESORDERNO"
		Public SERVICECONTRACTID As String = "SERVICECONTRACTID"                                                        'REQUIRED FOR LINQ FILTERING
		Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
		Public SERVICEITEMFULLNAME As String = "SERVICEITEMFULLNAME"
		Public SERVICEITEMSHORTNOTES As String = "SERVICEITEMSHORTNOTES"
		Public SERVICEITEMTYPEID As String = "SERVICEITEMTYPEID"                                                        'REQUIRED FOR LINQ FILTERING
		Public SOFTWARECODE As String = "SOFTWARECODE"
	End Module
End Namespace
