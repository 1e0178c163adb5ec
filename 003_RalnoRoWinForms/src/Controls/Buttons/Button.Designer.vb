Namespace Controls.Buttons
    Partial Public Class Button

        Friend WithEvents TelerikButton As Telerik.WinControls.UI.RadButton

        'Required by the Windows Form Designer
        Private Sub InitializeComponent()
            Me.TelerikButton = New Telerik.WinControls.UI.RadButton()
            CType(Me.TelerikButton, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            '_button
            '
            Me.TelerikButton.Dock = System.Windows.Forms.DockStyle.Top
            Me.TelerikButton.Name = "_button"
            Me.TelerikButton.TabIndex = 0
            Me.TelerikButton.Text = "..."
            '
            'Button
            '
            Me.Margin = New System.Windows.Forms.Padding(0)
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.TelerikButton)
            Me.DoubleBuffered = True
            Me.Name = "Button"
            Me.Size = New System.Drawing.Size(29, 23)
            CType(Me.TelerikButton, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class
End Namespace
