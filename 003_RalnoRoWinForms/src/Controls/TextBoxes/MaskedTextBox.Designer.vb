Namespace Controls.TextBoxes
Partial Class MaskedTextBox(Of T)

    Friend WithEvents TelerikMaskedEditBox As Telerik.WinControls.UI.RadMaskedEditBox

    Private Sub InitializeComponent()
        TelerikMaskedEditBox = New Telerik.WinControls.UI.RadMaskedEditBox()
        CType(TelerikMaskedEditBox, ComponentModel.ISupportInitialize).BeginInit()
        '
        '_TelerikMaskedEditBox
        '
        TelerikMaskedEditBox.Dock = DockStyle.Fill
        TelerikMaskedEditBox.Location = New Point(0, 0)
        TelerikMaskedEditBox.Multiline = False
        TelerikMaskedEditBox.Name = "_TelerikMaskedEditBox"
        TelerikMaskedEditBox.Padding = New Padding(3)
        TelerikMaskedEditBox.RootElement.Padding = New Padding(3)
        TelerikMaskedEditBox.ScrollBars = ScrollBars.Vertical
        TelerikMaskedEditBox.MinimumSize = New Size(10, 23)
        TelerikMaskedEditBox.Size = New Size(185, 23)
        TelerikMaskedEditBox.TextAlign = HorizontalAlignment.Left
        '
        'MaskedTextBox
        '
        AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(TelerikMaskedEditBox)
        SuspendLayout()
        CType(TelerikMaskedEditBox, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub
End Class
End Namespace
