' Holds column-name strings for reading user identity, name and email columns from cached rows.
Namespace Silos.DBUser_IsTwoFactorAuthenticatorEmailPending

Public Module Fields
  
  Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
  Public DBUSERID As String = "DBUSERID"
  Public DISPLAYNAME As String = "DISPLAYNAME"
  Public EMAILADDRESS As String = "EMAILADDRESS"
  
End Module
End Namespace
