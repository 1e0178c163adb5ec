' A fixed-size dialog, centred on screen, whose behaviour comes from an attached Configuration.
' Once shown, it selects the initial control and runs the post-show steps. Function keys, some Alt
' keys and the close-tab shortcut are forwarded to Configuration.KeyDown. On close it logs the
' event, deregisters itself with the main form and tells the configuration. Callers set the public
' Configuration and ScreenPanel fields.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace Layout.Screens
    Public Class DialogForm
        Inherits BaseForm

        Public ScreenPanel As Panels.LayoutPanel

        Public Configuration As Base.Configuration

        Public Sub New(ByVal width As Integer, height As Integer)
            Icon = MainForm.DialogIcon
            KeyPreview = True
            StartPosition = FormStartPosition.CenterScreen
            MinimizeBox = False
            MaximizeBox = False
            ' With no active form the test is Nothing, which If treats as False. The taskbar
            ' button is hidden only while another visible form is active.
            If Form.ActiveForm?.Visible Then _
                ShowInTaskbar = False
            ' The title bar offers no close button.
            FormElement.TitleBar.CloseButton.Visibility = Telerik.WinControls.ElementVisibility.Hidden
            FormBorderStyle = FormBorderStyle.Fixed3D
            BackColor = SystemColors.ControlLightLight
            Text = WFSV.AppTitle
            Me.Height = height
            Me.Width = width
            ' Equal minimum and maximum sizes lock the dialog at the size it was given.
            Me.MaximumSize = Me.Size
            Me.MinimumSize = Me.Size
        End Sub

        Protected Sub Form_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
            If Not Configuration Is Nothing _
                Then
                Configuration.SelectInitialControl()
                Configuration.PostShowScreen()
            End If
        End Sub

        Private Sub Dialog_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            ' KeyPreview lets the form see these keys before the focused control does: F1 to F12,
            ' Alt with L, F, C or S, and Control with WFSV.CloseTabKeys. All other keys go through
            ' normal handling.
            If e.KeyCode = Keys.F1 Or
                e.KeyCode = Keys.F2 Or
                e.KeyCode = Keys.F3 Or
                e.KeyCode = Keys.F4 Or
                e.KeyCode = Keys.F5 Or
                e.KeyCode = Keys.F6 Or
                e.KeyCode = Keys.F7 Or
                e.KeyCode = Keys.F8 Or
                e.KeyCode = Keys.F9 Or
                e.KeyCode = Keys.F10 Or
                e.KeyCode = Keys.F11 Or
                e.KeyCode = Keys.F12 Or
                (e.KeyCode = Keys.L And e.Alt) Or
                (e.KeyCode = Keys.F And e.Alt) Or
                (e.KeyCode = Keys.C And e.Alt) Or
                (e.KeyCode = Keys.S And e.Alt) Or
                (e.KeyCode = WFSV.CloseTabKeys And e.Control) _
                Then _
                PassThroughKeyDown(e)
        End Sub

        ''' <summary>
        ''' Requires Configuration to be set. Marking the event handled keeps the focused control
        ''' from also acting on the key.
        ''' </summary>
        Public Sub PassThroughKeyDown(keyEventArgs As KeyEventArgs)
            Configuration.KeyDown(keyEventArgs)
            keyEventArgs.Handled = True
        End Sub

        Private Sub Dialog_FormClosed() Handles Me.FormClosed
            ' The null-conditional calls let a dialog close without a configuration.
            WFSV.LogUserActivity.Invoke($"{Configuration?.FullName} Dialog Closed")
            MainForm.DeregisterOpenDialog()
            Configuration?.ScreenClosed()
        End Sub

    End Class

End Namespace
