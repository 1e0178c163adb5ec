' Column-name strings for the AssetServiceFile result table, each holding its own upper-case name.
' ApplyLinq reads ASSETSERVICEITEMID by name through them.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Imports System.Data.Common

Namespace Silos.AssetServiceFile
  Public Module Fields
  Public ASSETSERVICEFILEID As String = "ASSETSERVICEFILEID"
  Public ASSETSERVICEITEMID As String = "ASSETSERVICEITEMID"
  Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
  Public FILEREFID As String = "FILEREFID"
  Public CLIENTID As String = "CLIENTID"
  Public FILESIZEMB As String = "FILESIZEMB"
  Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
End Module
End Namespace
