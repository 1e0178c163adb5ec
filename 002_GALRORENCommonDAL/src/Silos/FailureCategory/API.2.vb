Imports Microsoft.Data.SqlClient

Namespace Silos.FailureCategory
Partial Public Class API

#Region "Constructor"

    ''' <summary>
    ''' Keeps the given credentials. Nothing here checks them for Nothing.
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

End Class
End Namespace
