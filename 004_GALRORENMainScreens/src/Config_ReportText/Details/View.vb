' Builds the layout for a screen that edits report and email text settings: a coloured header band
' above a tab dock that holds eight panels. CreateScreen assembles the header section, calls each
' private builder to get a finished panel, registers each panel under a string key with the
' configuration's tab helper, and wraps both sections in a LayoutPanel. Every builder nests
' sections, columns, rows and cells the same way, pairs a label with a field taken from the shared
' configuration fields, and ends with a section holding a Cancel and a Save button. Initialise
' selects the tab registered under "Main", and that key is only added when CreateScreen runs.
Imports RalnoRo.Reporting.Models
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Main.Screens.Config_ReportText.Details

Namespace Config_ReportText.Details
    ''' <summary>
    ''' Keeps no layout state of its own between calls. Each call to CreateScreen builds new section
    ''' lists and new panels, but every control placed in them is read from the configuration passed
    ''' to the constructor, so the view only arranges controls it does not create.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' The single source of every control and of the tab helper used below. It is set once in
        ''' the constructor and read by CreateScreen, Initialise and all eight panel builders.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without checking it. A Nothing value is not caught here and
        ''' only fails later, when a method reads _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Brings the Main tab to the front. The string must match the key that CreateScreen passes
        ''' to AddTabToTabDock for the Main panel, and that tab is only registered once CreateScreen
        ''' has run, so call this after it.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Returns the whole screen as two sections: index 0 is the coloured header band and index
        ''' 1 holds the tab dock. The eight panel builders are all called from inside this method,
        ''' one for each tab, in the same order the tabs are registered.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header section is created inside the list initialiser, so it sits at index 0.
            ' The content section is appended further down and becomes index 1, which is why the
            ' later lines use screenViewSections(1).
            Dim screenViewSections = New List(Of ViewSection) From
            {
                    New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 118}
            }

            ' The header column takes its identifier from the shared view constants and its
            ' colours from MAINFORMSV, with 10 pixels of padding on all four sides. Later lines
            ' reach it as ViewColumns(0), the only column in this section.
            screenViewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' The first header row puts the title label in a cell set to 100 percent of the width,
            ' and the user info label in a second cell beside it with AutoSize and a width value
            ' of 300.
            screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            screenViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            screenViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.AutoSize, .Width = 300})

            ' The second header row holds only the subtitle label, which again spans 100 percent
            ' of the width. Its index is 1 because it is the second AddViewRow call on this
            ' column.
            screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            screenViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The third header row, AutoSize with height 29, holds a cell with no control, so it
            ' leaves a blank band under the subtitle. The three header rows have heights of 32, 32
            ' and 29.
            screenViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            screenViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The content section keeps default settings. Its single column carries the content
            ' panel identifier, and it holds nothing but the tab dock.
            screenViewSections.Add(New ViewSection())
            screenViewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' With no AddressOf, VB calls GetMainPanel here, so each tab panel is built
            ' immediately while CreateScreen runs, and the finished Panel is passed in. These
            ' string keys are the names other code uses to find a tab, as Initialise does with
            ' "Main", so renaming a key means changing every lookup that uses it.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("Disposal", GetDisposalPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("Triage", GetTriagePanel)
            _cfg.Fields.Tabs.AddTabToTabDock("ForeignAsset", GetForeignAssetPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("Repatriation", GetRepatriationPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("DestructionCertificate", GetDestructionCertificatePanel)
            _cfg.Fields.Tabs.AddTabToTabDock("InvoiceAndStatement", GetInvoiceAndStatementPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("ByBoxErrorEmailAddresses", GetByBoxErrorEmailAddressesPanel)

            ' The tab dock is placed only after all eight tabs have been added to it. It becomes
            ' the only cell in the only row of the content column.
            screenViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With
            {
                .ViewCells = New List(Of ViewCell) From
                {
                    New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
                }
            })

            ' The outer LayoutPanel receives both sections and the screen panel identifier, and
            ' the caller decides where to host it.
            Return New LayoutPanel(screenViewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the Main tab. The address, contact, CC address and non-conformance text fields
        ''' are stacked in one column, each beside its label, and a button bar sits below them. The
        ''' returned panel is registered under the key "Main".
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' Section 0 takes 100 percent of the height and holds the fields. Section 1, added
            ' after section 0 is filled, is the AutoSize button bar, so it ends up at index 1.
            Dim Sections As New List(Of ViewSection)
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' This column spans the full width with 10 pixels of padding. Every label cell in it
            ' uses AutoSize with width 200, and every field cell uses 100 percent, so all four
            ' labels share one width value; change them together if a label needs more room.
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' The ViewRows indices 0 to 3 used below follow the order of the AddViewRow calls on
            ' this column, so inserting a row means renumbering every later index. Rows 0 and 1
            ' are AutoSize with height 55, while the CC address row below uses 29.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 55})
            ' Each row adds the label cell first and the field cell second. Padding is left, top,
            ' right, bottom, so both cells get 6 pixels of bottom padding, which spaces them from
            ' the next row.
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReportAddressTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReportAddressTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 55})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReportContactTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReportContactTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientReportCCEmailAddressTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientReportCCEmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The non-conformance row is the only row in this column set to a percentage, 100. The
            ' three rows above it use AutoSize heights of 55, 55 and 29.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReportNonConformanceTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReportNonConformanceTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The button bar section is AutoSize with height 35. It holds one row of height 30 in
            ' a column with default settings.
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})

            Sections(1).AddViewColumn(New ViewColumn())
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            ' A cell with no control comes first in the row, ahead of the buttons. Cancel is added
            ' before Save, and each button has AutoSize width 100 with 10 pixels of right padding.
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            Dim p As Panel = New Panel(Sections)

            ' Sets a minimum scroll area of 1150 by 447 and turns scrolling on. All eight builders
            ' use these same values, so every tab shares one minimum scroll area.
            p.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            p.AutoScroll = True

            Return p
        End Function

        ''' <summary>
        ''' Builds the Disposal tab. The summary email text and the summary intro text each sit in
        ''' their own row, both rows at 100 percent height, with labels at AutoSize width 120. A
        ''' button bar follows below.
        ''' </summary>
        Private Function GetDisposalPanel() As Panel
            Dim Sections As New List(Of ViewSection)
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Disposal_SummaryEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Disposal_SummaryEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Disposal_SummaryIntroTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Disposal_SummaryIntroTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The button bar is added only after section 0 has been filled, so it lands at index
            ' 1, and the lines below reach it as Sections(1).
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})

            Sections(1).AddViewColumn(New ViewColumn())
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DisposalCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DisposalSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})


            Dim p As Panel = New Panel(Sections)

            p.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            p.AutoScroll = True

            Return p
        End Function
        ''' <summary>
        ''' Builds the Triage tab with two columns side by side in one section. The consignment
        ''' client email and intro text are on the left and the originator client email and intro
        ''' text are on the right, each column with two rows at 100 percent height.
        ''' </summary>
        Private Function GetTriagePanel() As Panel
            Dim Sections As New List(Of ViewSection)
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' In the left column, labels use AutoSize width 185. The right column uses 150, so the
            ' two columns keep separate label widths, and each must be changed on its own.
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Triage_ConsignmentClientEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Triage_ConsignmentClientEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Triage_ConsignmentClientIntroTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Triage_ConsignmentClientIntroTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' A second column is added to the same section and is reached below as ViewColumns(1).
            ' Both columns carry the same value of 100 percent width and the same 10 pixel
            ' padding.
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Triage_OriginatorClientEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Triage_OriginatorClientEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Triage_OriginatorClientIntroTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Triage_OriginatorClientIntroTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The button bar is at index 1 and has the same shape as on the other tabs, but it
            ' holds the Triage Cancel and Save buttons.
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})

            Sections(1).AddViewColumn(New ViewColumn())
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TriageCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TriageSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            Dim p As Panel = New Panel(Sections)

            p.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            p.AutoScroll = True

            Return p
        End Function
        ''' <summary>
        ''' Builds the Foreign asset tab. Both content sections are created before any column is
        ''' added, so the button bar appended later is Sections(2), not Sections(1).
        ''' </summary>
        Private Function GetForeignAssetPanel() As Panel
            Dim Sections As New List(Of ViewSection)
            ' The top section is AutoSize with height 39 and holds the CC address row. The second
            ' section is set to 100 percent and holds the two email text fields.
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 39})
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignAssetCCEmailAddressTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignAssetCCEmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The right column of the top section holds a single cell with no control, set to 100
            ' percent width. It shares the section with the CC address column, which has the same
            ' percent value.
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' Section 1 has two columns. The consignment client email text is on the left, with
            ' label width 170 to match the CC label above it, and the originator client email text
            ' is on the right, with label width 120.
            Sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignAsset_ConsignmentClientEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignAsset_ConsignmentClientEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(1).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignAsset_OriginatorClientEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignAsset_OriginatorClientEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' This is the third section, so the lines that fill the button bar index it as
            ' Sections(2).
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})

            Sections(2).AddViewColumn(New ViewColumn())
            Sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignAssetCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignAssetSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            Dim p As Panel = New Panel(Sections)

            p.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            p.AutoScroll = True

            Return p
        End Function
        ''' <summary>
        ''' Builds the Repatriation tab, which has the same three-section shape as the Foreign asset
        ''' tab. A CC address row sits beside an empty companion cell, two columns of text fields
        ''' follow, and the button bar comes last at index 2. Every label cell in this panel uses
        ''' AutoSize width 185.
        ''' </summary>
        Private Function GetRepatriationPanel() As Panel
            Dim Sections As New List(Of ViewSection)
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 39})
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' The top section's left column holds the CC address label and text box in one
            ' AutoSize row of height 29, the same pattern as on the Foreign asset tab.
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RepatAssetCCEmailAddressTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RepatAssetCCEmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The left column of section 1 holds the owner notification email text and the unknown
            ' owner notification email text, in two rows that are both set to 100 percent height.
            Sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Repatriation_OwnerNotificationEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Repatriation_OwnerNotificationEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Repatriation_UnknownOwnerNotificationEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Repatriation_UnknownOwnerNotificationEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The right column holds the consignment client email text and intro text, also in two
            ' rows at 100 percent. Both columns in this section therefore have two rows with
            ' matching settings.
            Sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(1).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Repatriation_ConsignmentClientEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Repatriation_ConsignmentClientEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(1).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Repatriation_ConsignmentClientIntroTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            Sections(1).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Repatriation_ConsignmentClientIntroTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The button bar is appended third and is reached as Sections(2) below.
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})

            Sections(2).AddViewColumn(New ViewColumn())
            Sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RepatriationCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RepatriationSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            Dim p As Panel = New Panel(Sections)

            p.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            p.AutoScroll = True

            Return p
        End Function
        ''' <summary>
        ''' Builds the Destruction certificate tab. The document control text and the address text
        ''' are stacked in one column with labels at AutoSize width 160, and the button bar follows
        ''' below.
        ''' </summary>
        Private Function GetDestructionCertificatePanel() As Panel
            Dim Sections As New List(Of ViewSection)
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' Both rows in this column are AutoSize, with heights 55 and 84, and neither is set to
            ' a percentage, although the section around them is 100 percent.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 55})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DestructionCertificateDocumentControlTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DestructionCertificateDocumentControlTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 84})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DestructionCertificateAddressTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DestructionCertificateAddressTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The button bar is added after the content section, so it sits at index 1.
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})

            Sections(1).AddViewColumn(New ViewColumn())
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DestructionCertificateCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DestructionCertificateSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            Dim p As Panel = New Panel(Sections)

            p.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            p.AutoScroll = True

            Return p
        End Function

        ''' <summary>
        ''' Builds the Invoice and statement tab as one section with two columns of four rows each.
        ''' The left column, with label width 180, holds the invoice CC address, the statement
        ''' footer, and the approval warning and approval exceeded email text. The right column,
        ''' with label width 140, holds the default credit days, the invoice email text, the invoice
        ''' footer and the statement email text.
        ''' </summary>
        Private Function GetInvoiceAndStatementPanel() As Panel
            Dim Sections As New List(Of ViewSection)
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' In each column the first row is AutoSize with height 29, and rows 1 to 3 are each
            ' set to 100 percent. This gives the two columns matching row settings, row by row.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceCCEmailAddressTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceCCEmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StatementFooterTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StatementFooterTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceApprovalWarningEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceApprovalWarningEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceApprovalExceededEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceApprovalExceededEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The right column is reached as ViewColumns(1). Its rows are indexed 0 to 3 in the
            ' order they are added, matching the layout of the left column.
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            Sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceDefaultCreditDaysTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceDefaultCreditDaysTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.InvoiceFooterTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.InvoiceFooterTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientStatementEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientStatementEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' The button bar is added once both columns are complete and sits at index 1.
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})

            Sections(1).AddViewColumn(New ViewColumn())
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.InvoiceAndStatementCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.InvoiceAndStatementSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})


            Dim p As Panel = New Panel(Sections)

            p.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            p.AutoScroll = True

            Return p
        End Function

        ''' <summary>
        ''' Builds the error email address tab. The left column is AutoSize with width 650 and holds
        ''' two address rows and an error email text row. The right column holds only an empty cell
        ''' at 100 percent.
        ''' </summary>
        Private Function GetByBoxErrorEmailAddressesPanel() As Panel
            Dim Sections As New List(Of ViewSection)
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' This is the only content column in the class sized by AutoSize rather than by
            ' percent. Every label cell in it uses AutoSize width 300.
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 650, .Padding = New Padding(10, 10, 10, 10)})
            ' The asset event and in-stock asset error address rows are both AutoSize with height
            ' 29, and each keeps the label-then-field pair order.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetEventReportErrorEmailAddressTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 300, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetEventReportErrorEmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.InStockAssetReportErrorEmailAddressTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 300, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.InStockAssetReportErrorEmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The error email text row is AutoSize with height 116, taller than the two address
            ' rows above it at 29.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 116})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReportErrorEmailTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 300, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReportErrorEmailTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The right column holds a single cell with no control at 100 percent width. It sits
            ' in the same section as the AutoSize left column.
            Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The button bar is at index 1 and holds this tab's Cancel and Save buttons, in the
            ' same order as on the other tabs.
            Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})

            Sections(1).AddViewColumn(New ViewColumn())
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ByBoxErrorEmailAddressesCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ByBoxErrorEmailAddressesSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            Dim p As Panel = New Panel(Sections)

            ' This tab uses the same 1150 by 447 minimum scroll area as the other seven panels.
            p.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            p.AutoScroll = True

            Return p
        End Function
    End Class
End Namespace
