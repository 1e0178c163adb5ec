Imports RalnoRo.WinForms.Helpers

Namespace Menu
    Partial Class LeftMenu

        Private Sub InitializeComponent()
            Me.TelerikPageView = New Telerik.WinControls.UI.RadPageView()
            CType(Me.TelerikPageView, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'TelerikPageView
            '
            Me.TelerikPageView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TelerikPageView.Font = StyleHelper.GetFont(8.25F, True, False)
            Me.TelerikPageView.Location = New System.Drawing.Point(0, 0)
            Me.TelerikPageView.Padding = New System.Windows.Forms.Padding(0)
            Me.TelerikPageView.Margin = New System.Windows.Forms.Padding(0)
            Me.TelerikPageView.Focusable = False
            Me.TelerikPageView.Name = "rpvMenu"
            Me.TelerikPageView.Size = New System.Drawing.Size(191, 576)
            Me.TelerikPageView.TabIndex = 0
            Me.TelerikPageView.Text = "RadPageView1"
            Me.TelerikPageView.ViewMode = Telerik.WinControls.UI.PageViewMode.Stack
            Me.TelerikPageView.ViewElement.BorderBoxStyle = Telerik.WinControls.BorderBoxStyle.SingleBorder
            Me.TelerikPageView.ViewElement.ContentArea.Padding = New System.Windows.Forms.Padding(0)
            Me.TelerikPageView.ViewElement.ContentArea.Margin = New System.Windows.Forms.Padding(-1)
            '
            'LeftMenu
            '
            Me.Dock = System.Windows.Forms.DockStyle.Fill
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.TelerikPageView)
            Me.Margin = New System.Windows.Forms.Padding(0)
            Me.Name = "ApplicationMenu"
            Me.Size = New System.Drawing.Size(191, 576)
            CType(Me.TelerikPageView, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents TelerikPageView As Telerik.WinControls.UI.RadPageView

    End Class
End Namespace
