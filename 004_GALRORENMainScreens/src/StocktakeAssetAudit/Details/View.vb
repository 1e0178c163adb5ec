' Lays out the stocktake asset audit import screen. A fixed-height header holds the title, user
' info, subtitle and a row of import action buttons. Below it, a content section holds a tab dock
' with one tab for the valid-import grid and one for the invalid-import grid. Every control comes
' from the configuration's Fields, so this class only arranges them. CreateScreen registers both
' tabs on the dock, and Initialise selects one of them by the same string key.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Namespace StocktakeAssetAudit.Details

  Public Class View
    ''' <summary>
    ''' Screen configuration whose Fields supply every control and the tab dock placed by this view.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' The key must match the one CreateScreen uses when it adds the valid-import tab.
    ''' </summary>
    Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab("StocktakeAssetAudit_ValidImport")
    End Sub

    Public Function CreateScreen() As LayoutPanel

      ' Header section: its three rows total 32 + 32 + 29 = 93 pixels, which with the column's
      ' 10-pixel top and bottom padding comes to 113, within the 118-pixel section.
      Dim sections As New List(Of ViewSection) From {
          New ViewSection With {
              .HeightSizeType = Windows.Forms.SizeType.Absolute,
              .Height = 118
                  }
            }

      sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      ' Button row: the four buttons take 160 + 160 + 165 + 220 = 705 pixels, each with 10 pixels
      ' of right padding separating it from the next.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportStocktakeAssetAudit_InvalidImportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 10, 0)})
      ' Empty trailing cell after the fixed-width buttons, given no sizing of its own.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
      ' Content section, added without the explicit sizing the header uses.
      sections.Add(New ViewSection())
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

      ' Both tabs are added to the dock before the dock itself is placed in the content row, and
      ' their string keys identify them for later selection.
      _cfg.Fields.Tabs.AddTabToTabDock("StocktakeAssetAudit_ValidImport", GetStocktakeAssetAudit_ValidImportPanel())
      _cfg.Fields.Tabs.AddTabToTabDock("StocktakeAssetAudit_InvalidImport", GetStocktakeAssetAudit_InvalidImportPanel())
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                    New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

      Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the valid-import tab page: one full-size section, column and row holding only the
    ''' grid, with 10 pixels of padding round the column and 6 below the grid.
    ''' </summary>
    Private Function GetStocktakeAssetAudit_ValidImportPanel() As Panel

      Dim sections As New List(Of ViewSection) From {
          New ViewSection With {
              .HeightSizeType = Windows.Forms.SizeType.Percent,
              .Height = 100
                  }
            }

      sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StocktakeAssetAudit_ValidImportGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' With AutoScroll on and a minimum of 1150 by 200 pixels, a smaller tab scrolls instead of
      ' shrinking the grid below that size.
      Dim resultPanel As New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

      Return resultPanel
    End Function

    ''' <summary>
    ''' Same layout as the valid-import page, differing only in which grid it places.
    ''' </summary>
    Private Function GetStocktakeAssetAudit_InvalidImportPanel() As Panel
      Dim sections As New List(Of ViewSection) From {
          New ViewSection With {
              .HeightSizeType = Windows.Forms.SizeType.Percent,
              .Height = 100
                  }
            }

      sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StocktakeAssetAudit_InvalidImportGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      Dim resultPanel As New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

      Return resultPanel
    End Function

  End Class
End Namespace
