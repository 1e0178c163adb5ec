Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Menu
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

Namespace Base

    Partial Class MainForm
        Inherits BaseForm

#Region " UI Declarations "

        Protected WithEvents MainSplitContainer As RadSplitContainer
        Protected WithEvents LogoPanel As LayoutPanel
        Public WithEvents LeftPanel As SplitPanel
        Friend WithEvents RightPanel As SplitPanel
        Public WithEvents TopMenu As New TopMenu
        Public WithEvents LeftMenu As New LeftMenu
        Protected WithEvents LogoPictureBox As PictureBox
        Protected WithEvents MenuExpandButton As New Controls.Buttons.Button
        Protected MenuCollapsedLabel As New Controls.Labels.Label
        Protected MenuCollapsedPanel As New Layout.Panels.Panel
        Protected MenuExpandedPanel As New Layout.Panels.Panel
        Public WithEvents ScreenDock As ScreenDock
        Protected WithEvents MainStatusStrip As RadStatusStrip
        Protected WithEvents VersionToolStripLabel As RadLabelElement
        Protected WithEvents MainToolStripStatusLabel As RadLabelElement

#End Region

        Public Sub InitializeComponent()
            MainSplitContainer = New RadSplitContainer
            LeftPanel = New SplitPanel
            LogoPanel = New LayoutPanel
            LogoPictureBox = New PictureBox
            RightPanel = New SplitPanel
            ScreenDock = New ScreenDock
            MainStatusStrip = New Telerik.WinControls.UI.RadStatusStrip
            MainToolStripStatusLabel = New Telerik.WinControls.UI.RadLabelElement
            VersionToolStripLabel = New Telerik.WinControls.UI.RadLabelElement
            CType(MainSplitContainer, ComponentModel.ISupportInitialize).BeginInit()
            MainSplitContainer.SuspendLayout()
            CType(LeftPanel, ComponentModel.ISupportInitialize).BeginInit()
            LeftPanel.SuspendLayout()
            LogoPanel.SuspendLayout()
            CType(LogoPictureBox, ComponentModel.ISupportInitialize).BeginInit()
            CType(RightPanel, ComponentModel.ISupportInitialize).BeginInit()
            RightPanel.SuspendLayout()
            CType(ScreenDock, ComponentModel.ISupportInitialize).BeginInit()
            ScreenDock.SuspendLayout()
            CType(MainStatusStrip, ComponentModel.ISupportInitialize).BeginInit()
            SuspendLayout()
            '
            'MenuExpandButton
            '
            MenuExpandButton.Caption = ">>"
            MenuExpandButton.Name = "MenuExpandButton"
            MenuExpandButton.Height = 28
            '
            'MenuCollapsedLabel
            '
            MenuCollapsedLabel.Caption = "Menu"
            MenuCollapsedLabel.TextOrientation = Orientation.Vertical
            MenuCollapsedLabel.Font = StyleHelper.GetFont(12.0F, False, False)
            '
            'MenuCollapsedPanel
            '
            MenuCollapsedPanel.Visible = False
            MenuCollapsedPanel.Controls.Add(GetCollapsedMenuPanel)
            MenuCollapsedPanel.Size = New Size(COLLAPSED_MENU_PANEL_WIDTH, 786)
            LeftPanel.Controls.Add(MenuCollapsedPanel)
            LeftPanel.Controls.Add(MenuExpandedPanel)
            '
            'MainSplitContainer
            '
            MainSplitContainer.SplitPanels.Add(LeftPanel)
            MainSplitContainer.SplitPanels.Add(RightPanel)
            MainSplitContainer.Dock = DockStyle.Fill
            MainSplitContainer.Location = New Point(0, 20)
            MainSplitContainer.Name = "MainSplitContainer"
            MainSplitContainer.RootElement.MinSize = New Size(25, 25)
            MainSplitContainer.Size = New Size(1154, 786)
            MainSplitContainer.SplitterWidth = 0
            MainSplitContainer.TabIndex = 1
            MainSplitContainer.TabStop = False
            MainSplitContainer.Text = "RadSplitContainer1"
            '
            'MenuExpandedPanel
            '
            MenuExpandedPanel.Controls.Add(LeftMenu)
            MenuExpandedPanel.BackColor = ColorTranslator.FromHtml("#e1e4e8")
            MenuExpandedPanel.Controls.Add(LogoPanel)
            MenuExpandedPanel.Name = "LeftPanel"
            '
            'LeftPanel
            '
            LeftPanel.SizeInfo.AbsoluteSize = New Size(EXPANDED_MENU_PANEL_WIDTH, MIN_HEIGHT)
            LeftPanel.SizeInfo.AutoSizeScale = New SizeF(-0.09757176!, 0.0!)
            LeftPanel.SizeInfo.SizeMode = SplitPanelSizeMode.Absolute
            LeftPanel.TabIndex = 0
            LeftPanel.TabStop = False
            LeftPanel.Text = "SplitPanel1"
            '
            'LogoPanel
            '
            LogoPanel.BackColor = SystemColors.ControlText
            LogoPanel.Controls.Add(LogoPictureBox)
            LogoPanel.Dock = DockStyle.Top
            LogoPanel.ForeColor = SystemColors.ControlText
            LogoPanel.Margin = New Padding(0)
            LogoPanel.Name = "LogoPanel"
            LogoPanel.Size = New Size(EXPANDED_MENU_PANEL_WIDTH, 144)
            LogoPanel.TabIndex = 3
            LogoPanel.BorderStyle = BorderStyle.None
            '
            'LogoPictureBox
            '
            LogoPictureBox.Dock = DockStyle.Fill
            LogoPictureBox.Location = New Point(0, 0)
            LogoPictureBox.Name = "LogoPictureBox"
            LogoPictureBox.Size = New Size(EXPANDED_MENU_PANEL_WIDTH, 144)
            LogoPictureBox.Margin = New Padding(0)
            LogoPictureBox.SizeMode = PictureBoxSizeMode.Zoom
            LogoPictureBox.TabIndex = 1
            LogoPictureBox.TabStop = False
            '
            'RightPanel
            '
            RightPanel.Controls.Add(ScreenDock)
            RightPanel.Name = "RightPanel"
            RightPanel.Dock = DockStyle.Fill
            RightPanel.SizeInfo.AutoSizeScale = New SizeF(0.09845474!, 0.0!)
            RightPanel.SizeInfo.SizeMode = SplitPanelSizeMode.Fill
            RightPanel.TabIndex = 1
            RightPanel.TabStop = False
            RightPanel.Text = "SplitPanel2"
            '
            'MainStatusStrip
            '
            MainStatusStrip.EnableTheming = False
            MainStatusStrip.Items.AddRange(New RadItem() {MainToolStripStatusLabel, VersionToolStripLabel})
            MainStatusStrip.Location = New Point(0, 806)
            MainStatusStrip.Name = "MainStatusStrip"
            MainStatusStrip.Size = New Size(1154, 24)
            MainStatusStrip.TabIndex = 2
            MainStatusStrip.Text = "RadStatusStrip1"
            '
            'MainToolStripStatusLabel
            '
            MainToolStripStatusLabel.AutoSize = True
            MainToolStripStatusLabel.AutoSizeMode = RadAutoSizeMode.FitToAvailableSize
            MainToolStripStatusLabel.Margin = New Padding(1)
            MainToolStripStatusLabel.Name = "MainToolStripStatusLabel"
            MainStatusStrip.SetSpring(MainToolStripStatusLabel, True)
            MainToolStripStatusLabel.Text = ""
            MainToolStripStatusLabel.TextAlignment = ContentAlignment.MiddleLeft
            MainToolStripStatusLabel.TextWrap = True
            '
            'VersionToolStripLabel
            '
            VersionToolStripLabel.AutoSize = True
            VersionToolStripLabel.Name = "VersionToolStripLabel"
            MainStatusStrip.SetSpring(VersionToolStripLabel, False)
            VersionToolStripLabel.Text = ""
            VersionToolStripLabel.TextWrap = True
            '
            'TopMenu
            '
            TopMenu.Location = New Point(0, 0)
            TopMenu.Name = "TopMenu"
            TopMenu.Size = New Size(1154, 21)
            TopMenu.TabIndex = 3
            TopMenu.Dock = DockStyle.Top
            TopMenu.Text = "RadMenu1"
            '
            'MainForm
            '
            AutoScaleDimensions = New SizeF(6.0!, 13.0!)
            AutoScaleMode = AutoScaleMode.Font
            AutoScroll = True
            ClientSize = New Size(1154, 830)
            Controls.Add(MainSplitContainer)
            Controls.Add(MainStatusStrip)
            Controls.Add(TopMenu)
            Font = StyleHelper.GetFont(8.25F, True, False)
            Name = "MainForm"
            Text = "MainTemplate2"
            CType(MainSplitContainer, ComponentModel.ISupportInitialize).EndInit()
            MainSplitContainer.ResumeLayout(False)
            CType(LeftPanel, ComponentModel.ISupportInitialize).EndInit()
            LeftPanel.ResumeLayout(False)
            LogoPanel.ResumeLayout(False)
            CType(LogoPictureBox, ComponentModel.ISupportInitialize).EndInit()
            CType(RightPanel, ComponentModel.ISupportInitialize).EndInit()
            RightPanel.ResumeLayout(False)
            CType(ScreenDock, ComponentModel.ISupportInitialize).EndInit()
            ScreenDock.ResumeLayout(False)
            CType(MainStatusStrip, ComponentModel.ISupportInitialize).EndInit()
            ResumeLayout(False)
            PerformLayout()
        End Sub

    End Class

End Namespace
