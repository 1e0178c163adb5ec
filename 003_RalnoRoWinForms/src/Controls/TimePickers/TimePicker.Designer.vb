Imports RalnoRo.WinForms.Controls.Base
Imports Telerik.WinControls.UI

Namespace Controls.TimePickers
Partial Class TimePicker
  Inherits BaseControl

  Friend WithEvents TelerikTimePicker As CoreTimePicker

  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.TelerikTimePicker = New CoreTimePicker()
    CType(Me.TelerikTimePicker, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'TelerikTimePicker
    '
    Me.TelerikTimePicker.ButtonPanelHeight = 23
    Me.TelerikTimePicker.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TelerikTimePicker.HeadersHeight = 19
    Me.TelerikTimePicker.Location = New System.Drawing.Point(3, 3)
    Me.TelerikTimePicker.Margin = New System.Windows.Forms.Padding(0)
    Me.TelerikTimePicker.MinimumSize = New System.Drawing.Size(0, 23)
    Me.TelerikTimePicker.Name = "_timePicker"
    Me.TelerikTimePicker.RootElement.MinSize = New System.Drawing.Size(0, 23)
    Me.TelerikTimePicker.RootElement.Padding = New System.Windows.Forms.Padding(0)
    Me.TelerikTimePicker.Size = New System.Drawing.Size(136, 23)
    Me.TelerikTimePicker.TabIndex = 0
    Me.TelerikTimePicker.TabStop = False
    Me.TelerikTimePicker.Text = "RadTimePicker1"
    Me.TelerikTimePicker.Value = Nothing
    Me.TelerikTimePicker.TimePickerElement.HeadersHeight = 29
    Me.TelerikTimePicker.TimePickerElement.ButtonPanelHeight = 29
    Me.TelerikTimePicker.ButtonPanelHeight = 29
    Me.TelerikTimePicker.HeadersHeight = 29
    Me.TelerikTimePicker.RowHeight = 20
    Me.TelerikTimePicker.TimePickerElement.PopupMinSize = New System.Drawing.Size(300, 250)
    Me.TelerikTimePicker.TimePickerElement.PopupForm.Size = New System.Drawing.Size(300, 250)
    Me.TelerikTimePicker.TimePickerElement.ClockPosition = CType(2, Telerik.WinControls.UI.ClockPosition)
    '
    'TimePicker
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.TelerikTimePicker)
    Me.DoubleBuffered = True
    Me.Margin = New System.Windows.Forms.Padding(0)
    Me.Name = "TimePicker"
    Me.Size = New System.Drawing.Size(420, 181)
    CType(Me.TelerikTimePicker, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
End Namespace
