' Fields holds upper-case column names for rows in the InvalidImport silo, so callers can read
' DataRow values by name; CacheExpiry declares no members.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.DispatchOrder_InvalidImport

  Public Class CacheExpiry
  End Class


  Public Module Fields

    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public DISPATCHORDERIMPORTID As String = "DISPATCHORDERIMPORTID"
    Public ERRORMESSAGE As String = "ERRORMESSAGE"
    Public ROWNO As String = "ROWNO"
    Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"

  End Module

End Namespace
