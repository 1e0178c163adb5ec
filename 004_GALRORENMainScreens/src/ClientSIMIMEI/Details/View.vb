' Builds this screen as a layout tree. A fixed-height header holds titles and four action buttons.
' Below it, a content area holds a tab dock with a valid-import tab and an invalid-import tab,
' each wrapping one grid. Every control comes from the shared Configuration's Fields, and View
' only arranges them. CreateScreen registers the tabs under string keys and returns the root
' panel. Initialise selects the valid-import tab by the same key.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ClientSIMIMEI.Details

Public Class View
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        ' The key must match the one passed to AddTabToTabDock in CreateScreen.
        _cfg.Fields.Tabs.SelectTab("ClientSIMIMEI_ValidImport")
    End Sub

    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        ' The header section is a fixed 118 pixels tall. That fits its rows of 32, 32 and 29
        ' pixels (93) plus 10 pixels of top and bottom padding, 113 in all.
        Dim viewSections = New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118}
        }

        viewSections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        ' The title takes the width that remains after the user info label's fixed 300 pixels.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        ' The action row holds four fixed-width buttons of 160, 160, 165 and 220 pixels, 705
        ' pixels in total, each with 10 pixels of right padding.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportClientSIMIMEI_InvalidImportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' The content section keeps default sizing and has a single column that holds the tab
        ' dock.
        viewSections.Add(New ViewSection())
        viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Each tab is registered under a string key, and the valid-import key is the one
        ' Initialise selects.
        _cfg.Fields.Tabs.AddTabToTabDock("ClientSIMIMEI_ValidImport", GetClientSIMIMEI_ValidImportPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("ClientSIMIMEI_InvalidImport", GetClientSIMIMEI_InvalidImportPanel())

        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
            .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
    }})

        ' The root panel gets the screen id, while the header and content columns carry their own
        ' ids.
        Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Wraps the valid-import grid in one full-size padded cell. The invalid-import builder differs
    ''' only in the grid it places.
    ''' </summary>
    Private Function GetClientSIMIMEI_ValidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim viewSections = New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100}
        }

        viewSections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientSIMIMEI_ValidImportGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' With AutoScroll on, the panel scrolls instead of squeezing the grid below 1150 by 200
        ' pixels.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size With {.Width = 1150, .Height = 200}, .AutoScroll = True}

    End Function

    Private Function GetClientSIMIMEI_InvalidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim viewSections = New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100}
        }

        viewSections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        ' Six pixels of bottom padding leave a gap under the grid, the same as on the valid-import
        ' panel.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientSIMIMEI_InvalidImportGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With {
                              .AutoScrollMinSize = New Size With {
                                  .Width = 1150,
                                  .Height = 200
                              },
                              .AutoScroll = True
                          }
    End Function
End Class

End Namespace
