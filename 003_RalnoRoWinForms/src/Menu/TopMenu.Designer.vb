Imports System.ComponentModel
Imports Telerik.WinControls.UI

Namespace Menu

Partial Class TopMenu
    Inherits RalnoRo.WinForms.Controls.Base.BaseControl

    Private WithEvents _telerikMenu As RadMenu = New RadMenu()

    Private Sub InitializeComponent()
        _telerikMenu = New Telerik.WinControls.UI.RadMenu()
        CType(_telerikMenu, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' _telerikMenu
        ' 
        _telerikMenu.Dock = DockStyle.Fill
        _telerikMenu.Font = Helpers.StyleHelper.GetFont(8.25F, False, False)
        _telerikMenu.Padding = New Padding(0)
        _telerikMenu.Margin = New Padding(0)
        _telerikMenu.BackColor = ColorTranslator.FromHtml("#e1e4e8")
        ' 
        ' TopMenu
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(_telerikMenu)
        Margin = New Padding(0)
        Name = "ApplicationMainMenu"
        Size = New Size(191, 576)
        CType(_telerikMenu, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub
End Class

End Namespace
