' List screen controller; its constructor takes the configuration but keeps nothing.
Namespace DestructionPermit.List
    Public Class Controller

#Region "Constructor"
        Public Sub New(ByVal config As Configuration)

        End Sub
#End Region

#Region "Methods"

#End Region

    End Class
End Namespace
