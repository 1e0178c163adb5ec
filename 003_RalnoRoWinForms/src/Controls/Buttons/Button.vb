' Button control that wraps a Telerik button, TelerikButton, inside the BaseControl framework. A
' click on the inner button is logged and re-raised as this class's own Click event with Me as
' sender, and RemoteButtonClick takes the same path from code. The first caption set is kept so
' that ResetCaption can restore it. Permission changes enable or disable the inner button, and
' going to full access first discards pending mouse messages through user32 PeekMessage.
Imports RalnoRo
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Constants
Imports System.Runtime.InteropServices
Imports Telerik.WinControls


Namespace Controls.Buttons
    Partial Public Class Button
        Inherits RalnoRo.WinForms.Controls.Base.BaseControl

#Region " C'tor "

        ''' <summary>
        ''' Fills its parent, so the parent container decides the button's size.
        ''' </summary>
        Public Sub New()
            InitializeComponent()

            ' Layout
            Me.Dock = System.Windows.Forms.DockStyle.Fill

            Me.TabStop = True


            ' Style
            Me.TelerikButton.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, True, False)


            Me.TelerikButton.ButtonElement.BorderElement.BoxStyle = Telerik.WinControls.BorderBoxStyle.SingleBorder
        End Sub

#End Region

#Region " Delegates "

        Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Public Properties "

        ' Caption
        Public Property Caption() As String
            Get
                Return TelerikButton.Text
            End Get
            Set(ByVal Value As String)
                TelerikButton.Text = Value
                ' Only the first non-Nothing caption is kept; for example, setting "Save" and then
                ' "Saving..." leaves OriginalCaption as "Save".
                If _originalCaption Is Nothing Then
                    _originalCaption = Value
                End If
            End Set
        End Property


        Public Overrides Property BackColor() As Color
            Get
                Return TelerikButton.BackColor
            End Get
            Set(ByVal Value As Color)
                TelerikButton.BackColor = Value
            End Set
        End Property

        Public Overrides Property ForeColor() As Color
            Get
                Return TelerikButton.ForeColor
            End Get
            Set(ByVal Value As Color)
                TelerikButton.ForeColor = Value
            End Set
        End Property

        Public ReadOnly Property OriginalCaption() As String
            Get
                Return _originalCaption
            End Get
        End Property

#End Region

#Region " Friend Methods "

        ''' <summary>
        ''' Runs the same logging and Click event as a real click, but handlers receive Nothing as
        ''' the EventArgs.
        ''' </summary>
        Friend Sub RemoteButtonClick()
            Button_Click(Me, Nothing)
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Before any caption has been set, this assigns Nothing to the text.
        ''' </summary>
        Public Sub ResetCaption()
            TelerikButton.Text = _originalCaption
        End Sub

        Public Sub Highlight()
            TelerikButton.ButtonElement.Focus()
        End Sub

#End Region

#Region " Private Methods "

        Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TelerikButton.Click
            Settings.WFSV.LogUserActivity($"{Me.Name} Clicked")
            RaiseEvent Click(Me, e)
        End Sub

#End Region

#Region " IPermissionable Method Overrides "

        Public Overrides Sub ApplyPermissionType()

            ' If the permission type changed (or if there was never a first) then do the appropriate modifications
            ' to accomodate the new permission level.
            If ControlPermissionHelper.CurrentPermissionType <> ControlPermissionHelper.LastPermissionType OrElse ReadOnlyBackColor <> CType(ControlPermissionHelper.control, RalnoRo.WinForms.Controls.Base.BaseControl).BackColor Then
                ControlPermissionHelper.LastPermissionType = ControlPermissionHelper.CurrentPermissionType

                Select Case ControlPermissionHelper.CurrentPermissionType
                    Case Security.PermissionType.FullAccess
                        ' Mouse messages queued while the button was disabled are discarded before
                        ' it is enabled, so they are not acted on afterwards.
                        Me.FlushMouseMessages()

                        Me.ApplyFullAccess()

                    Case Security.PermissionType.ReadOnly
                        ' On a read-only screen only data-action buttons are disabled; for
                        ' example, a button with IsDataAction False stays clickable there.
                        If IsDataAction Then
                            Me.ApplyReadOnly()
                        Else
                            Me.ApplyFullAccess()
                        End If


                    Case Security.PermissionType.AccessDenied
                        Me.ApplyReadOnly()

                End Select

                TelerikButton.Refresh()
            End If
        End Sub

        Public Overrides Sub ApplyFullAccess()
            MyBase.ApplyFullAccess()
            Me.TelerikButton.Enabled = True
        End Sub

        Public Overrides Sub ApplyReadOnly()
            MyBase.ApplyReadOnly()
            Me.TelerikButton.Enabled = False
        End Sub

#End Region

#Region " Buttons 'Weird' Click Handling "

        Private Const WM_MOUSEFIRST As UInt32 = &H200
        Private Const WM_MOUSELAST As UInt32 = &H20D
        Private Const PM_REMOVE As Integer = &H1


        ''' <summary>
        ''' Pulls every mouse message in the WM_MOUSEFIRST to WM_MOUSELAST range for this control's
        ''' handle off the thread's queue, one PeekMessage call per message, until none remain.
        ''' </summary>
        Private Sub FlushMouseMessages()
            ' user32 is Windows only; Mono's WinForms keeps its own queue, so there is nothing to flush.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub
            Dim msg As New NativeMessage
            While PeekMessage(msg, Me.Handle, WM_MOUSEFIRST, WM_MOUSELAST, PM_REMOVE)
                ' Remove the mouse message
            End While
        End Sub

        Private Declare Auto Function PeekMessage Lib "user32.dll" (ByRef lpMsg As NativeMessage, ByVal hWnd As IntPtr, ByVal wMsgFilterMin As System.UInt32, ByVal wMsgFilterMax As System.UInt32, ByVal flags As System.UInt32) As Boolean

        ''' <summary>
        ''' Sequential layout matching the Win32 MSG structure, so PeekMessage can fill it through
        ''' the ByRef argument.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure NativeMessage
            Public handle As IntPtr
            Public msg As System.UInt32
            Public wParam As System.IntPtr
            Public lParam As System.IntPtr
            Public time As System.UInt32
            Public p As System.Drawing.Point
        End Structure

#End Region

#Region " Private Members "


        Private _originalCaption As String = Nothing

#End Region


        ''' <summary>
        ''' Read by ApplyPermissionType to decide whether read-only permission disables this button.
        ''' </summary>
        Public Property IsDataAction As Boolean = False


        ''' <summary>
        ''' Subscribers holding a Button reference get this event, which is raised from the inner
        ''' button's click.
        ''' </summary>
        Public Event Click As ClickEventHandler


        ''' <summary>
        ''' Exposes the inner Telerik button through the IButtonControl interface.
        ''' </summary>
        Public ReadOnly Property ButtonControl As IButtonControl
            Get
                Return TelerikButton
            End Get
        End Property

        ''' <summary>
        ''' Gives the base class the inner button, so its Height and permission code act on it.
        ''' </summary>
        Friend Overrides ReadOnly Property TelerikControl As RadControl
            Get
                Return TelerikButton
            End Get
        End Property


    End Class

End Namespace
