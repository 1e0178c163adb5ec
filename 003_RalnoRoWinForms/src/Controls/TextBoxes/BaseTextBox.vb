' Abstract base for text boxes: each subclass supplies an untyped Value, the control fills its
' parent by default, and the prior text is kept in _prevText and exposed read-only as PrevText.
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Controls.TextBoxes
    Public MustInherit Class BaseTextBox
        Inherits BaseControl

#Region "Variables"
        Protected _prevText As String
#End Region

#Region "Properties"

        Public MustOverride Property Value As Object

        Public ReadOnly Property PrevText As String
            Get
                Return _prevText
            End Get
        End Property
#End Region

#Region "Public Methods"
        Sub New()
            MyBase.New
            Dock = DockStyle.Fill
        End Sub
#End Region

#Region "Protected/Friend Methods"

        Protected Overridable Sub EditBox_GenericKeyDown(sender As Object, e As KeyEventArgs)
            ' Alt alone, or any key pressed with Alt, is left unhandled so it passes on to other
            ' handlers.
            If {Keys.Alt}.Contains(e.KeyCode) OrElse e.Alt Then
                e.Handled = False
                Return
            End If
        End Sub

#End Region

    End Class

End Namespace
