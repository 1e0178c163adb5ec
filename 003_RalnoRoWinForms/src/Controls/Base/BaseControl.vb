' Abstract base for the WinForms user controls that wrap a Telerik RadControl, giving them shared
' flicker-free painting, a height that follows the inner control, click logging, Alt+S/Alt+C
' forwarding and permission handling. Permission handling runs through ControlPermissionHelper:
' ApplyPermissionType reads its current type and dispatches to ApplyFullAccess, ApplyReadOnly or
' ApplyAccessDenied, which set IsReadOnly, TabStop, back colour and visibility. Subclasses supply
' TelerikControl, ForeColor and BackColor, and may override the Apply methods while calling back
' into these base versions.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports Telerik.WinControls


Namespace Controls.Base
    Partial Public MustInherit Class BaseControl
        Inherits UserControl
        Implements IPermissionable

        Private _isDisposed As Boolean = False
        Friend MustOverride ReadOnly Property TelerikControl As RadControl


        ''' <summary>
        ''' The helper is built with Me as its control; the Apply methods below read that control
        ''' back and cast it to BaseControl, which throws InvalidCastException if it is anything
        ''' else.
        ''' </summary>
        Public Property ControlPermissionHelper As ControlPermissionHelper = New ControlPermissionHelper(Me) Implements IPermissionable.ControlPermissionHelper
        ''' <summary>The screens' name for ControlPermissionHelper.</summary>
        Public ReadOnly Property ControlPermissions As ControlPermissionHelper
            Get
                Return ControlPermissionHelper
            End Get
        End Property
        Public Property IsFilter As Boolean = False Implements IPermissionable.IsFilter
        Public Property DefaultTabStop As Boolean = True
        ''' <summary>
        ''' Shadows rather than Overrides, so code holding this object as a plain Control or
        ''' UserControl bypasses these members; the same holds for Height, ForeColor and BackColor.
        ''' </summary>
        Public Overridable Shadows Property Font As Font
            Get
                Return MyBase.Font
            End Get
            Set(value As Font)
                MyBase.Font = value
            End Set
        End Property
        ''' <summary>
        ''' Reads and writes the wrapped Telerik control's height when one exists, otherwise the
        ''' user control's own; for example, setting 29 on a wrapper that has a Telerik control
        ''' changes only that inner control's Height.
        ''' </summary>
        Public Overridable Shadows Property Height() As Integer
            Get
                If TelerikControl IsNot Nothing Then
                    Return TelerikControl.Height()
                Else
                    Return MyBase.Height()
                End If

            End Get
            Set(value As Integer)
                If TelerikControl IsNot Nothing Then
                    TelerikControl.Height = value
                Else
                    MyBase.Height = value
                End If
            End Set
        End Property
        Friend ReadOnly Property IsStretchy As Boolean
            Get
                Return _isStretchy
            End Get
        End Property

        Friend Property IsReadOnly As Boolean Implements IPermissionable.IsReadOnly
        Protected _isStretchy As Boolean = False
        Private _readOnlyBackColor As Color = Color.FromArgb(236, 236, 236)
        Private _fullAccessBackColor As Color = Color.White

        Public Property ReadOnlyBackColor As Color Implements IPermissionable.ReadOnlyBackColor
            Get
                Return _readOnlyBackColor
            End Get
            Set(value As Color)
                _readOnlyBackColor = value
            End Set
        End Property

        Public Property FullAccessBackColor As Color Implements IPermissionable.FullAccessBackColor
            Get
                Return _fullAccessBackColor
            End Get
            Set(value As Color)
                _fullAccessBackColor = value
            End Set
        End Property

        Public Overridable Property FormatString As String
        Public Overridable Property IsRequired As Boolean

        Public MustOverride Shadows Property ForeColor As Color
        Public MustOverride Shadows Property BackColor As Color

        ''' <summary>
        ''' The painting styles are set before InitializeComponent, and UpdateStyles makes the
        ''' SetStyle flags take effect on the control.
        ''' </summary>
        Public Sub New()
            ' These calls are needed to avoid flickering
            Me.DoubleBuffered = True
            Me.SetStyle(ControlStyles.UserPaint, True)
            'turn off background erase
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            'turn on double buffering
            Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            'get rid of a weird white line on the bottom
            'of controls
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
            Me.UpdateStyles()

            InitializeComponent()
        End Sub


        Public Overridable Sub ApplyPermissionType() Implements IPermissionable.ApplyPermissionType
            ' Reapplies only when the permission type changed since the last call or the control's
            ' BackColor differs from ReadOnlyBackColor; for example, a full-access control showing
            ' White still differs from the grey read-only colour, so every call reapplies, while a
            ' read-only grey control with an unchanged type is skipped.
            If ControlPermissionHelper.LastPermissionType <> ControlPermissionHelper.CurrentPermissionType OrElse ReadOnlyBackColor <> CType(ControlPermissionHelper.control, BaseControl).BackColor Then
                ' Recorded before the dispatch so the next call can compare; a permission type
                ' outside the three cases is still recorded but changes nothing.
                ControlPermissionHelper.LastPermissionType = ControlPermissionHelper.CurrentPermissionType

                Select Case ControlPermissionHelper.CurrentPermissionType
                    Case Security.PermissionType.FullAccess
                        Me.ApplyFullAccess()

                    Case Security.PermissionType.ReadOnly
                        Me.ApplyReadOnly()

                    Case Security.PermissionType.AccessDenied
                        Me.ApplyAccessDenied()

                End Select

                ' Repaints once after whichever Apply method ran, so the new back colour shows.
                Me.Refresh()
            End If
        End Sub
        Public Overridable Sub ApplyFullAccess() Implements IPermissionable.ApplyFullAccess
            Me.IsReadOnly = False
            Me.TabStop = Me.DefaultTabStop
            ' The colour goes through the subclass's BackColor override; Button, for example,
            ' forwards it to its Telerik button.
            CType(ControlPermissionHelper.control, BaseControl).BackColor = Me.FullAccessBackColor

            ' The Telerik root element is made transparent only when the control is already
            ' visible; a hidden control is shown on the next line without this step.
            If Me.Visible = True Then
                If CType(ControlPermissionHelper.control, BaseControl).TelerikControl IsNot Nothing Then
                    If TypeOf (CType(ControlPermissionHelper.control, BaseControl).TelerikControl) Is Telerik.WinControls.RadControl Then
                        CType(ControlPermissionHelper.control, BaseControl).TelerikControl.RootElement.BackColor = Color.Transparent
                    End If
                End If
            End If

            Me.Visible = True

        End Sub

        Public Overridable Sub ApplyReadOnly() Implements IPermissionable.ApplyReadOnly
            Me.IsReadOnly = True
            Me.TabStop = False
            CType(ControlPermissionHelper.control, BaseControl).BackColor = Me.ReadOnlyBackColor

            If Me.Visible = True Then
                If CType(ControlPermissionHelper.control, BaseControl).TelerikControl IsNot Nothing Then
                    If TypeOf (CType(ControlPermissionHelper.control, BaseControl).TelerikControl) Is Telerik.WinControls.RadControl Then
                        CType(ControlPermissionHelper.control, BaseControl).TelerikControl.RootElement.BackColor = Color.Transparent
                    End If
                End If
            End If

            Me.Visible = True

        End Sub
        ''' <summary>
        ''' Filter controls stay visible as read-only; any other control is hidden and taken out of
        ''' the tab order.
        ''' </summary>
        Public Overridable Sub ApplyAccessDenied() Implements IPermissionable.ApplyAccessDenied
            If Me.IsFilter = True Then
                ApplyReadOnly()
            Else
                Me.IsReadOnly = True
                Me.TabStop = False
                Me.Visible = False
            End If
        End Sub

        Private Sub BaseControl_Click(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.Click
            Settings.WFSV.LogUserActivity($"{Me.Name} Clicked")
        End Sub

        ''' <summary>
        ''' Alt+S and Alt+C go to the open dialog, or to the main form when none is open, and
        ''' returning True marks the key as handled so no further dialog-key processing runs; all
        ''' other keys take the normal path.
        ''' </summary>
        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            If keyData = (Keys.Alt Or Keys.S) OrElse keyData = (Keys.Alt Or Keys.C) Then
                If App.MainForm.CurrentDialog IsNot Nothing Then
                    App.MainForm.CurrentDialog.PassThroughKeyDown(New KeyEventArgs(keyData))
                Else
                    App.MainForm.PassThroughKeyDown(New KeyEventArgs(keyData))
                End If

                Return True
            Else
                Return MyBase.ProcessDialogKey(keyData)
            End If
        End Function
    End Class
End Namespace
