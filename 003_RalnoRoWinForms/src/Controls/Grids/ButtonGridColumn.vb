' Command grid column that overrides ReadOnly with its own auto-property, which the constructor
' sets to False.
Imports Telerik.WinControls.UI

Namespace Controls.Grids
Public Class ButtonGridColumn
    Inherits GridViewCommandColumn

    Public Sub New()
        [ReadOnly] = False
    End Sub

    Public Overloads Overrides Property [ReadOnly] As Boolean
End Class
End Namespace
