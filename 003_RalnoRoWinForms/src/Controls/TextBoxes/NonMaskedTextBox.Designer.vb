Imports Telerik.WinControls.UI
Imports System.Windows.Forms

Namespace Controls.TextBoxes

    Partial Class NonMaskedTextBox

        Friend WithEvents TelerikEditBox As RadTextBox

        Private Sub InitializeComponent(Optional isMasked As Boolean = True)
            Me.TelerikEditBox = New Telerik.WinControls.UI.RadTextBox()
            CType(Me.TelerikEditBox, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'TelerikEditBox
            '
            Me.TelerikEditBox.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TelerikEditBox.Location = New System.Drawing.Point(0, 0)
            Me.TelerikEditBox.Multiline = False
            Me.TelerikEditBox.Name = "_maskedEditBox"
            Me.TelerikEditBox.Padding = New Padding(3)
            Me.TelerikEditBox.RootElement.Padding = New Padding(3)
            Me.TelerikEditBox.ScrollBars = ScrollBars.Vertical
            Me.TelerikEditBox.MinimumSize = New Drawing.Size(10, 23)
            Me.TelerikEditBox.Size = New System.Drawing.Size(185, 23)
            Me.TelerikEditBox.TextAlign = HorizontalAlignment.Left
            '
            'NonMaskedTextBox
            '
            Me.MinimumSize = New System.Drawing.Size(10, 23)
            Me.SuspendLayout()
            Me.Controls.Add(TelerikEditBox)
            CType(Me.TelerikEditBox, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

    End Class

End Namespace
