Imports GALROREN.Common.DAL.Framework

Namespace Silos.DispatchOrder_ValidImport

''' <summary>
''' Each variable holds its own name as text; they are public fields, not constants, so any caller
''' can reassign them.
''' </summary>
Public Module Fields
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public DISPATCHORDERID As String = "DISPATCHORDERID"
  Public DISPATCHORDERIMPORTID As String = "DISPATCHORDERIMPORTID"
  Public ROWNO As String = "ROWNO"
End Module

End Namespace
