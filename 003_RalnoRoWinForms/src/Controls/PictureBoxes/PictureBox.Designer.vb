Namespace Controls.PictureBoxes
    Partial Class PictureBox

        Friend WithEvents WindowsPictureBox As System.Windows.Forms.PictureBox

        'Required by the Windows Form Designer
        Private Sub InitializeComponent(Optional ByVal isMasked As Boolean = True)
            Me.WindowsPictureBox = New System.Windows.Forms.PictureBox
            CType(Me.WindowsPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            Me.WindowsPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
            Me.WindowsPictureBox.Location = New System.Drawing.Point(0, 3)
            Me.WindowsPictureBox.Name = "PictureBox"
            Me.WindowsPictureBox.TabIndex = 0
            Me.WindowsPictureBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle

            Me.WindowsPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom

            Me.WindowsPictureBox.BackColor = Drawing.ColorTranslator.FromHtml("#ecececec")

            'PICTUREBOXES TAKE LONGER TO RENDER THAN ANY OTHER CONTROLS; PREVENT THE USER FROM SEEING THE REDRAW OF PICTUREBOX
            'BY USING A DOUBLE BUFFERED CONTROL.

            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.WindowsPictureBox)
            Me.DoubleBuffered = True 'Try double buffering here

            Me.Margin = New System.Windows.Forms.Padding(0)
            Me.Name = "PictureBox"
            Me.Size = New System.Drawing.Size(295, 75)
            CType(Me.WindowsPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

    End Class

End Namespace
