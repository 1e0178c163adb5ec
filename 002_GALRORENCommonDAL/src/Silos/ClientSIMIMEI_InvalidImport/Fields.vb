' Gives six column names as public module strings, numbered 1 to 6 in alphabetical order, so code
' can refer to columns by constant.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientSIMIMEI_InvalidImport
Public Module Fields


  '1
  Public CLIENTID As String = "CLIENTID"
  '2
  Public CLIENTSIMIMEIIMPORTID As String = "CLIENTSIMIMEIIMPORTID"
  '3
  Public ERRORMESSAGE As String = "ERRORMESSAGE"
  '4
  Public ROWNO As String = "ROWNO"
  '5
  Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
  '6
  Public SIMIMEINO As String = "SIMIMEINO"

End Module
End Namespace
