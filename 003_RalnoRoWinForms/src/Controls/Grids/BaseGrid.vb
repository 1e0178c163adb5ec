' RadGridView whose only change is turning on double buffering to reduce flicker.
Namespace Controls.Grids
Public Class BaseGrid
    Inherits Telerik.WinControls.UI.RadGridView

    Public Sub New()
        DoubleBuffered = True
    End Sub

End Class
End Namespace
