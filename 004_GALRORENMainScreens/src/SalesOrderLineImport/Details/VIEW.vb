' Builds the layout for the sales order line import details screen. A coloured header holds
' titles, user info and a row of action buttons, and a content area below it holds a tab dock. The
' tab dock gets two tabs: one wraps the valid-import grid and the other wraps the invalid-import
' grid, each in its own auto-scrolling panel. Initialise selects a tab by the key string that
' CreateScreen registers it under, so the two strings must stay identical.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Containers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Support
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms
Namespace SalesOrderLineImport.Details
Public Class View

  ''' <summary>
  ''' Supplies every control placed here and the tab dock that both public methods act on.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#Region "Events"

#End Region

#Region "Properties"

#End Region

#Region "Methods"
  Public Sub Initialise()
    ' Opens the screen on the valid-import grid rather than the invalid one.
    _cfg.Fields.Tabs.SelectTab("SalesOrderLine_ValidImport")
  End Sub

  Public Function CreateScreen() As LayoutPanel

    Dim Sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 118}}
    ' The single header column uses the application colours and 10-pixel padding on each side.
    ' Later rows and cells are reached by index, so rows must be added in this order.
    Sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
    ' Row 0 places the auto-sized title label beside the user info label, which takes a percent
    ' width.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 32})
    Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100})
    Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 300})

    ' Row 1 holds only the subtitle label, with a percent height of 32 like row 0; row 2 gets 29.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 32})
    Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100})

    ' Row 2 lays out five action buttons from left to right, each with 10 pixels of right padding;
    ' the export button has the largest width value (220).
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 29})
    Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
    Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
    Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
    Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportSalesOrderLineImportButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 220, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
    Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EditSalesOrderButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
    ' A final cell with no control follows the buttons.
    Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

    ' The second section keeps default sizing and takes the content panel ID; its only content is
    ' the tab dock.
    Sections.Add(New ViewSection)
    Sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

    ' Each tab's panel is built anew on every CreateScreen call and registered under the key that
    ' Initialise later selects.
    _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_ValidImport", GetSalesOrderLine_ValidImportPanel)
    _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_InvalidImport", GetSalesOrderLine_InvalidImportPanel)
    ' The whole tab dock fills one cell of the content row.
    Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})


    ' The root panel takes both sections and carries the screen panel ID.
    Dim CustomPanel As New LayoutPanel(Sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    Return CustomPanel

  End Function

  Private Function GetSalesOrderLine_ValidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
    ' Wraps the valid-import grid in a one-cell, auto-sized layout with 10-pixel outer padding and
    ' 6 pixels below the grid.
    Dim Sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 100}}
    Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 100})
    Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesOrderLine_ValidImportGrid, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    ' With AutoScroll on, a minimum size of 1150 by 200 shows scroll bars when the tab is smaller
    ' than that, instead of shrinking the grid below it.
    Dim MyPanel = New RalnoRo.WinForms.Layout.Panels.Panel(Sections, Nothing, Nothing) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 200), .AutoScroll = True}
    Return (MyPanel)
  End Function

  ''' <summary>
  ''' Same layout and scroll minimum as the valid-import panel, but built around the invalid-import
  ''' grid.
  ''' </summary>
  Private Function GetSalesOrderLine_InvalidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
    Dim Sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 100}}
    Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 100})
    Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesOrderLine_InvalidImportGrid, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    Return New RalnoRo.WinForms.Layout.Panels.Panel(Sections, Nothing, Nothing) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 200), .AutoScroll = True}
  End Function
#End Region

End Class
End Namespace
