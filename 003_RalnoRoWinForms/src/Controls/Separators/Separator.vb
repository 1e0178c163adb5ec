' Wraps a Telerik separator as a BaseControl and hands it to the base class through
' TelerikControl. BackColor maps to the separator control itself, while ForeColor maps to its
' inner separator element, which draws the line. The constructor removes padding, sets the line to
' yellow and keeps the control out of the tab order. Access levels only change visibility, hiding
' the separator for AccessDenied.
Imports Telerik.WinControls
Imports System.Drawing
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Base

Namespace Controls.Separators
    Public Class Separator
        Inherits BaseControl

#Region "Properties"

        Friend Overrides ReadOnly Property TelerikControl As RadControl
            Get
                Return Me.TelerikSeparator
            End Get
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return Me.TelerikSeparator.BackColor
            End Get
            Set(ByVal value As Color)
                Me.TelerikSeparator.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return Me.TelerikSeparator.SeparatorElement.ForeColor
            End Get
            Set(ByVal value As Color)
                Me.TelerikSeparator.SeparatorElement.ForeColor = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        Sub New()
            MyBase.New
            ' This call is required by the Windows Forms Designer.
            Me.InitializeComponent()
            Me.TabStop = False

            Me.TelerikSeparator.Padding = New Padding(0)
            ' Default line colour; callers can replace it through ForeColor.
            Me.TelerikSeparator.SeparatorElement.ForeColor = Color.Yellow
            Me.TelerikSeparator.Show()

        End Sub

        Public Overrides Sub ApplyFullAccess()
            Me.TelerikSeparator.Visible = True
        End Sub

        ''' <summary>
        ''' Read-only shows the separator just as full access does, since a separator has no input
        ''' to lock.
        ''' </summary>
        Public Overrides Sub ApplyReadOnly()
            Me.TelerikSeparator.Visible = True
        End Sub

        Public Overrides Sub ApplyAccessDenied()
            Me.TelerikSeparator.Visible = False
        End Sub

#End Region

    End Class

End Namespace
