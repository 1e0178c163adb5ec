Imports RalnoRo.WinForms.Interfaces

Namespace Layout.Screens

    ''' <summary>What a dialog returns: how it was closed and its fields.</summary>
    Public Class ScreenResult
        Public Property Result As DialogResult
        Public Property Fields As IFields
        Public Property HasRowVersionValidation As Boolean
    End Class

End Namespace
