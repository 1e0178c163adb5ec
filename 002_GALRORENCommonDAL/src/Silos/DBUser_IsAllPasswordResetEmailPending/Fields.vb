' Holds column-name strings for reading rows of the cached result, covering user identity, email
' address, user-type flags and reset values such as the temporary password and validation code.
Namespace Silos.DBUser_IsAllPasswordResetEmailPending

Public Module Fields
  
  Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
  Public DBUSERID As String = "DBUSERID"
  Public DISPLAYNAME As String = "DISPLAYNAME"
  Public EMAILADDRESS As String = "EMAILADDRESS"
  Public ISSQLSERVER As String = "ISSQLSERVER"
  Public ISWEBPASSWORDRESETREQUEST As String = "ISWEBPASSWORDRESETREQUEST"
  Public ISWEBUSER As String = "ISWEBUSER"
  Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"
  Public USERNAME As String = "USERNAME"
  Public VALIDATIONCODE As String = "VALIDATIONCODE"
  
End Module
End Namespace
