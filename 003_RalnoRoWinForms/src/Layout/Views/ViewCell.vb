' A layout cell that wraps one control and an optional report object.
Namespace Layout.Views
Public Class ViewCell
    Inherits BaseViewItem
    Dim _control As Control

    Public Sub New()

    End Sub

    Public Property Control As Control
        Get
            Return _control
        End Get
        Set(value As Control)
            _control = value
            ' A control set here is made to fill the cell; Nothing is stored without touching any
            ' control.
            If _control IsNot Nothing Then
                _control.Dock = DockStyle.Fill
                _control.Anchor = AnchorStyles.Left + AnchorStyles.Right + AnchorStyles.Top + AnchorStyles.Bottom
            End If
        End Set
    End Property

    Public Property Report As Object

End Class
End Namespace
