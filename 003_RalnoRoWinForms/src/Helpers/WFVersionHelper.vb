' Returns the version of the assembly that holds this class as dotted four-part text.
Imports System.Reflection

Namespace Helpers
    Public Class WFVersionHelper

        Public Shared Function GetAssemblyVersionAsString() As String
            Return GetType(WFVersionHelper).Assembly.GetName.Version.ToString()
        End Function

    End Class
End Namespace
