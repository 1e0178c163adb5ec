' Builds the import screen: a coloured header holding titles, user info and the action buttons,
' above a tab dock with one tab per import grid. The two private builders each wrap one grid from
' the shared configuration fields in a scrolling panel. CreateScreen registers those panels under
' fixed tab keys, and Initialise selects one of them by the same key. So CreateScreen has to run
' first, and the key strings must match.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants


Namespace DispatchOrderImport.Details
Public Class View

  ''' <summary>
  ''' Shared configuration whose Fields own every control placed on the screen.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub


''' <summary>
''' Opens the screen on the valid-import tab. The key is the one CreateScreen uses in
''' AddTabToTabDock.
''' </summary>
Public Sub Initialise()

    _cfg.Fields.Tabs.SelectTab("DispatchOrder_ValidImport")

End Sub


#Region "Screen Layout"


  ''' <summary>
  ''' Lays the screen out as two sections. Section 0 is the auto-sized header panel with three rows,
  ''' and section 1 is the content panel that holds the tab dock.
  ''' </summary>
  Public Function CreateScreen() As LayoutPanel
    Dim viewSections = New List(Of ViewSection) From {
        New ViewSection With {
            .HeightSizeType = SizeType.AutoSize,
            .Height = 118
        }
    }

    ' The header column takes the application colours and has 10-pixel padding on every side,
    ' which sits around all three rows.
    viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

    viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
    ' The title takes the remaining width and the user info cell keeps its own auto size, so the
    ' user info sits at the right edge.
    viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
    viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.AutoSize, .Width = 300})

    viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
    viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

    viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
    ' Each of the five buttons has 10 pixels of right padding. Their widths (160 + 160 + 165 + 220
    ' + 160 = 865) plus 50 of padding need about 915 pixels side by side.
    viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
    viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
    viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = SizeType.AutoSize, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
    viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportDispatchOrderImportButton, .WidthSizeType = SizeType.AutoSize, .Width = 220, .Padding = New Padding(0, 0, 10, 0)})
    viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditDispatchOrderButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
    ' This trailing cell holds no control and ends the button row.
    viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell) 

    ' The content section gets no size settings here, so it uses the ViewSection defaults.
    viewSections.Add(New ViewSection())
      
    viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
    
    ' Each tab panel is built and registered before the TabDock control is placed, so the dock
    ' already holds both tabs when it enters the layout.
    _cfg.Fields.Tabs.AddTabToTabDock("DispatchOrder_ValidImport", GetDispatchOrder_ValidImportPanel())
    _cfg.Fields.Tabs.AddTabToTabDock("DispatchOrder_InvalidImport", GetDispatchOrder_InvalidImportPanel())
    viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})
    
    
    ' The outer panel is tagged as the screen panel.
    Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
End Function 


#Region "DispatchOrder_ValidImport"
''' <summary>
''' Builds the valid-import tab: one full-size column and row holding only the grid, with 6 pixels
''' of space under it.
''' </summary>
Private Function GetDispatchOrder_ValidImportPanel() As Panel
  Dim viewSections = New List(Of ViewSection) From {
      New ViewSection With {
          .HeightSizeType = SizeType.Percent,
          .Height = 100
      }
  }

  viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

  viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
  viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchOrder_ValidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}) 
  
  Dim screen = New Panel(viewSections)
  ' With AutoScroll on, the panel scrolls and does not squeeze the grid below 1150 by 200 pixels.
  screen.AutoScrollMinSize = New Size(1150, 200)
  screen.AutoScroll = True

  Return screen
End Function
#End Region

#Region "DispatchOrder_InvalidImport"
''' <summary>
''' Builds the invalid-import tab with the same layout and scroll limits as the valid tab, but
''' around the invalid-import grid.
''' </summary>
Private Function GetDispatchOrder_InvalidImportPanel() As Panel
  Dim viewSections = New List(Of ViewSection) From {
      New ViewSection With {
          .HeightSizeType = SizeType.Percent,
          .Height = 100
      }
  }

  viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

  viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
  viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchOrder_InvalidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}) 
  
  Dim screen = New Panel(viewSections)
  screen.AutoScrollMinSize = New Size(1150, 200)
  screen.AutoScroll = True

  Return screen
End Function
#End Region
#End Region
End Class
End Namespace
