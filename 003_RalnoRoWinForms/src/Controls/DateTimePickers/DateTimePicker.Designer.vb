Namespace Controls.DateTimePickers
Partial Class DateTimePicker

    Friend WithEvents TelerikDateTimePicker As CoreDateTimePicker

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TelerikDateTimePicker = New CoreDateTimePicker()

        CType(Me.TelerikDateTimePicker, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TelerikDateTimePicker
        '
        Me.TelerikDateTimePicker.AutoSize = False
        Me.TelerikDateTimePicker.Dock = System.Windows.Forms.DockStyle.Top
        Me.TelerikDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Long
        Me.TelerikDateTimePicker.Location = New System.Drawing.Point(3, 3)
        Me.TelerikDateTimePicker.MinimumSize = New System.Drawing.Size(0, 23)
        Me.TelerikDateTimePicker.Name = "_dateTimePicker"
        Me.TelerikDateTimePicker.NullableValue = Nothing
        Me.TelerikDateTimePicker.RootElement.MinSize = New System.Drawing.Size(0, 23)
        Me.TelerikDateTimePicker.Size = New System.Drawing.Size(135, 23)
        Me.TelerikDateTimePicker.TabIndex = 0
        Me.TelerikDateTimePicker.TabStop = False
        '
        'DateTimePicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TelerikDateTimePicker)
        Me.DoubleBuffered = True
        Me.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Me.Name = "DateTimePicker"
        Me.Size = New System.Drawing.Size(420, 181)
        Me.HasTime = True

        CType(Me.TelerikDateTimePicker, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
