' Builds the Role Permissions screen layout: a fixed-height header section above a content section
' whose tab dock holds the "Grid" tab with the grid. The panel ids let Configuration find the
' content panel again. Initialise selects the Grid tab, which is the only tab
' Configuration.Refresh loads data for.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace DBUserRoleSecurity.List
''' <summary>
''' Lays out the Role Permissions screen: a header (title, subtitle, user info) above the
''' "Grid" tab, which holds the grid. Written after RemoteServer.List's view.
''' </summary>
Public Class View

  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)

    _cfg = config

  End Sub

  Public Sub Initialise()

    Me._cfg.Fields.Tabs.SelectTab("Grid")

  End Sub

  Public Function CreateScreen() As LayoutPanel

    ' Header height is fixed at 118; its three rows take 32, 32 and 29, plus 10 padding at top and
    ' bottom, which is 113 in all.
    Dim sections = New List(Of ViewSection) From {
      New ViewSection With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 118
      }
    }

    sections(0).AddViewColumn(New ViewColumn With {
      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
      .BackColor = MainFormSV.ApplicationColor,
      .ForeColor = MainFormSV.ForeColor,
      .Padding = New Padding(10, 10, 10, 10)
    })
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 32
    })
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelTitleLabel,
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })
    ' The user info label keeps a fixed width of 300, and the title takes the rest of the first
    ' row.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
      .WidthSizeType = SizeType.Absolute,
      .Width = 300
    })
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 32
    })
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
      .WidthSizeType = SizeType.Percent,
      .Width = 100
    })
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 29
    })
    ' An empty cell keeps the third header row as spacing.
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

    sections.Add(New ViewSection)
    ' Configuration.Screen searches for this id, so focus moves and IsCancelButtonActive depend on
    ' it.
    sections(1).AddViewColumn(New ViewColumn With {
      .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
    })


    ' The Grid tab is registered before the tab dock is placed in the layout; each CreateScreen
    ' call registers it again.
    _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
      .ViewCells = New List(Of ViewCell) From {
        New ViewCell With {
          .Control = _cfg.Fields.Tabs.TabDock
        }
      }
    })

    Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

  End Function

  Private Function GetGridPanel() As Panel

    Dim sections = New List(Of ViewSection) From {
      New ViewSection With {
        .HeightSizeType = SizeType.Percent,
        .Height = 100
      }
    }

    sections(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
      .HeightSizeType = SizeType.Percent,
      .Height = 100
    })
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.Grid,
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    ' Below 935 by 240, the grid panel scrolls instead of shrinking further.
    Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}

  End Function

End Class
End Namespace
