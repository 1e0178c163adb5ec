' Column-name strings for two-factor device rows, each equal to its name.
Namespace Silos.TwoFactorDevice


Public Module Fields
    Public DBUSERID As String = "DBUSERID"
    Public DEVICENAME As String = "DEVICENAME"
    Public SESSIONID As String = "SESSIONID"
End Module


End Namespace
