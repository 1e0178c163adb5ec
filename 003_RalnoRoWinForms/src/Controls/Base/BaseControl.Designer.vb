Namespace Controls.Base
    Partial Public MustInherit Class BaseControl

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'BaseControl
            '
            Me.Margin = New System.Windows.Forms.Padding(0)
            Me.Name = "BaseControl"
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
