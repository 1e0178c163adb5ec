Namespace Contact_RepatAssetAllOwnerRecipient.List
    ''' <summary>
    ''' Holds no state; the constructor ignores the configuration. The grid's "Owner Details >>"
    ''' button is meant to open Client.Details, which is not in the build yet, so it is not wired.
    ''' Written after DestructionPermit.List's controller (a list with one grid and no filters).
    ''' </summary>
    Public Class Controller

#Region "Constructor"
        Public Sub New(ByVal config As Configuration)

        End Sub
#End Region

#Region "Methods"

#End Region

    End Class
End Namespace
