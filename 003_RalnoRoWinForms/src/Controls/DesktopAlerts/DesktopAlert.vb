' Pops up an auto-closing desktop alert at the bottom-left, captioned with the application title
' and themed with the application theme.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Namespace Controls.DesktopAlerts
Public Class DesktopAlert

    Public Shared Sub Show(contentText As String)

        Dim DesktopAlert As New RadDesktopAlert With {
            .AutoClose = True,
            .CaptionText = RalnoRo.WinForms.Settings.WFSV.AppTitle & " Notification",
            .ContentText = contentText,
            .AutoSize = True,
            .ShowPinButton = False,
            .ShowOptionsButton = False,
            .ScreenPosition = AlertScreenPosition.BottomLeft
        }

        DesktopAlert.ThemeName = ThemeResolutionService.ApplicationThemeName
        ' Each alert disposes itself once closed, because Show returns at once and nothing else
        ' keeps a reference to it.
        AddHandler DesktopAlert.Closed, Sub(sender, e) DesktopAlert.Dispose()

        With DesktopAlert
            .Show()
        End With
    End Sub

End Class
End Namespace
