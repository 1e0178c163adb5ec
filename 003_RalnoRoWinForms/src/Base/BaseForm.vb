Imports Telerik.WinControls.UI

Namespace Base

    ''' <summary>Base of the framework's windows (the main form and the dialogs).</summary>
    Public Class BaseForm
        Inherits RadForm

        Public Sub New()
            Font = Helpers.StyleHelper.GetFont(8.25F, False, False)
        End Sub

    End Class

End Namespace
