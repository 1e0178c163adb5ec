' Gives four column names as public module strings, numbered 1 to 4 in alphabetical order.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientSIMIMEI_ValidImport
Public Module Fields


  '1
  Public CLIENTID As String = "CLIENTID"
  '2
  Public CLIENTSIMIMEIIMPORTID As String = "CLIENTSIMIMEIIMPORTID"
  '3
  Public ROWNO As String = "ROWNO"
  '4
  Public SIMIMEINO As String = "SIMIMEINO"

End Module
End Namespace
