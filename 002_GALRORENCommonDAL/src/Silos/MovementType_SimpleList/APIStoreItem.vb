' Stores the credentials Get uses to open its database connection.
Namespace Silos.MovementType_SimpleList

Partial Public Class API
  Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
End Class
End Namespace
