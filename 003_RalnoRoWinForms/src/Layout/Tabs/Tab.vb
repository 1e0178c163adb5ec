Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Layout.Tabs

    ''' <summary>
    ''' One tab of a screen's TabStrip. Its permission decides whether its window is shown (Full
    ''' Access, ReadOnly) or taken out of the strip (AccessDenied).
    ''' </summary>
    Public Class Tab
        Implements IPermissionable

        Public Sub New()
            ControlPermissionHelper = New ControlPermissionHelper(Me)
        End Sub

        Public Property Name As String
        Public Property Caption As String
        ''' <summary>The key a TabStrip knows the tab by (SelectedTab returns it): its Name.</summary>
        Public ReadOnly Property Key As String
            Get
                Return Name
            End Get
        End Property
        ''' <summary>The kind of record the tab shows, as the security group its permission is read from.</summary>
        Public ReadOnly Property RecordType As String
            Get
                Return ControlPermissionHelper.SecurityGroup
            End Get
        End Property
        ''' <summary>The window that shows this tab, once added to the strip's dock.</summary>
        Public Property Window As TabWindow
        Friend Property Strip As TabStrip

        Public Property ControlPermissionHelper As ControlPermissionHelper Implements IPermissionable.ControlPermissionHelper

        Public ReadOnly Property ControlPermissions As ControlPermissionHelper
            Get
                Return ControlPermissionHelper
            End Get
        End Property

        Public Property IsFilter As Boolean Implements IPermissionable.IsFilter
        Public Property IsReadOnly As Boolean Implements IPermissionable.IsReadOnly
        Public Property ReadOnlyBackColor As Color = Color.FromArgb(236, 236, 236) Implements IPermissionable.ReadOnlyBackColor
        Public Property FullAccessBackColor As Color = Color.White Implements IPermissionable.FullAccessBackColor

        Public ReadOnly Property IsVisible As Boolean
            Get
                Return ControlPermissionHelper.CurrentPermissionType <> Security.PermissionType.AccessDenied
            End Get
        End Property

        Public Sub ApplyPermissionType() Implements IPermissionable.ApplyPermissionType
            Select Case ControlPermissionHelper.CurrentPermissionType
                Case Security.PermissionType.AccessDenied
                    ApplyAccessDenied()
                Case Security.PermissionType.ReadOnly
                    ApplyReadOnly()
                Case Else
                    ApplyFullAccess()
            End Select
        End Sub

        Public Sub ApplyFullAccess() Implements IPermissionable.ApplyFullAccess
            IsReadOnly = False
            Strip?.ShowTab(Me)
            If Window IsNot Nothing Then Window.TabStripItem.Enabled = True
        End Sub

        ''' <summary>A tab locked by its screen while another tab is dirty (the modal layer) cannot be
        ''' clicked, as MainForm.SetNonActiveWindows does for screen windows; read-only for any other
        ''' reason it can still be shown.</summary>
        Public Sub ApplyReadOnly() Implements IPermissionable.ApplyReadOnly
            IsReadOnly = True
            Strip?.ShowTab(Me)
            If Window IsNot Nothing Then Window.TabStripItem.Enabled = Not ControlPermissionHelper.IsModal
        End Sub

        Public Sub ApplyAccessDenied() Implements IPermissionable.ApplyAccessDenied
            IsReadOnly = True
            Strip?.HideTab(Me)
        End Sub

    End Class

End Namespace
