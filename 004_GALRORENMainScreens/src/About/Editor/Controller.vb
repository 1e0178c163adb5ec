' Subscribes the business logic's CancelButton_Click to the Cancel button, so Configuration must
' create both first.
Option Strict On
Option Explicit On

Imports GALROREN.Common.Silos
Imports GALROREN.Common.WinForms.Interfaces

Namespace About.Editor

Public Class Controller

    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        End With
    End Sub

End Class
End Namespace
