' Declares an empty public class with no members or behaviour.
Namespace Silos.DBUser_IsTwoFactorAuthenticatorEmailPending
Public Class CacheExpiry
End Class
End Namespace
