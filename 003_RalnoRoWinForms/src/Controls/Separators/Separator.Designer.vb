Namespace Controls.Separators
    Partial Class Separator

        Friend WithEvents TelerikSeparator As Telerik.WinControls.UI.RadSeparator

        'Required by the Windows Form Designer
        <DebuggerStepThrough>
        Private Sub InitializeComponent()
            Me.TelerikSeparator = New Telerik.WinControls.UI.RadSeparator
            CType(Me.TelerikSeparator, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            Me.TelerikSeparator.Location = New System.Drawing.Point(0, 0)
            Me.TelerikSeparator.Name = "TelerikSeparator"
            Me.TelerikSeparator.Dock = DockStyle.Fill
            Me.Padding = New Global.System.Windows.Forms.Padding(0, 0, 0, 0)
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.TelerikSeparator)
            Me.DoubleBuffered = True 'Try double buffering here
            Me.Margin = New System.Windows.Forms.Padding(0)
            Me.Name = "Label"
            Me.Size = New System.Drawing.Size(1, 1)
            CType(Me.TelerikSeparator, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

    End Class

End Namespace
