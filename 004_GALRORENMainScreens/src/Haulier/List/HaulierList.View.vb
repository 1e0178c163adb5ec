' Builds the haulier list screen as a nested layout of sections, columns, rows and cells, placing
' controls that the configuration's Fields already hold rather than creating any. CreateScreen
' stacks a fixed-height header above a content section whose single cell is the tab dock. Before
' placing the dock it registers the grid page from GetGridPanel as the tab named "Grid", and
' Initialise later selects that tab by the same name, so the two strings must stay in step. The
' grid page puts the grid above a strip holding the cancel and save buttons.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Main
Imports System.Drawing
Imports Telerik.WinControls.UI

Namespace Haulier.List
Public Class View
    ''' <summary>
    ''' Supplies every control this view places; the view only arranges them.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    Public Function CreateScreen() As LayoutPanel
        ' Sections are reached later by index, s(0) then s(1), so the order of the Add calls
        ' decides which is the header and which the content.
        Dim s As New List(Of Views.ViewSection)
        s.Add(New Views.ViewSection() With { _
            .HeightSizeType = Windows.Forms.SizeType.Absolute, _
            .Height = 118 _
         })
        ' Header rows total 32 + 32 + 29 = 93 pixels, and with the column's 10-pixel top and
        ' bottom padding that is 113, which fits inside the 118-pixel section.
        With s(0)
            .AddViewColumn(New Views.ViewColumn() With { _
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, _
                .BackColor = MAINFORMSV.ApplicationColor, _
                .ForeColor = MAINFORMSV.ForeColor, _
                .Padding = New Padding(10, 10, 10, 10) _
            })
            With .ViewColumns(0)
                .AddViewRow(New Views.ViewRow() With { _
                    .HeightSizeType = Windows.Forms.SizeType.Absolute, _
                    .Height = 32 _
                })
                ' The title takes the percent share of the first row, while the user info label is
                ' held at a fixed 300 pixels beside it.
                .ViewRows(0).ViewCells.Add(New Views.ViewCell() With { _
                    .Control = _cfg.Fields.HeaderPanelTitleLabel, _
                    .WidthSizeType = Windows.Forms.SizeType.Percent, _
                    .Width = 100 _
                })
                .ViewRows(0).ViewCells.Add(New Views.ViewCell() With { _
                    .Control = _cfg.Fields.HeaderPanelUserInfoLabel, _
                    .WidthSizeType = Windows.Forms.SizeType.Absolute, _
                    .Width = 300 _
                })
                .AddViewRow(New Views.ViewRow() With { _
                    .HeightSizeType = Windows.Forms.SizeType.Absolute, _
                    .Height = 32 _
                })
                .ViewRows(1).ViewCells.Add(New Views.ViewCell() With { _
                    .Control = _cfg.Fields.HeaderPanelSubTitleLabel, _
                    .WidthSizeType = Windows.Forms.SizeType.Percent, _
                    .Width = 100 _
                })
                .AddViewRow(New Views.ViewRow() With { _
                    .HeightSizeType = Windows.Forms.SizeType.Absolute, _
                    .Height = 29 _
                })
                ' An empty cell keeps 29 pixels of header space below the subtitle.
                .ViewRows(2).ViewCells.Add(New Views.ViewCell())
            End With
        End With
        s.Add(New Views.ViewSection())
        With s(1)
            .AddViewColumn(New Views.ViewColumn() With { _
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL _
            })

            ' The name "Grid" given here is the key that Initialise selects.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            .ViewColumns(0).AddViewRow(New Views.ViewRow() With { _
                .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell() With { _
                    .Control = _cfg.Fields.Tabs.TabDock _
                }} _
            })
        End With

        Return New LayoutPanel(s) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the Grid tab's content: a 100 percent section holding the grid over a 35-pixel button
    ''' section. The grid's 6-pixel bottom padding keeps a gap above the buttons.
    ''' </summary>
    Private Function GetGridPanel() As Panels.Panel
        Dim contentSections As New List(Of Views.ViewSection)
        With contentSections
            .Add(New Views.ViewSection() With { _
                .HeightSizeType = Windows.Forms.SizeType.Percent, _
                .Height = 100 _
            })
            With .Item(0)
                .AddViewColumn(New Views.ViewColumn() With { _
                    .WidthSizeType = Windows.Forms.SizeType.Percent, _
                    .Width = 100, _
                    .Padding = New Padding(10, 10, 10, 10) _
                })
                With .ViewColumns(0)
                    .AddViewRow(New Views.ViewRow() With { _
                        .HeightSizeType = Windows.Forms.SizeType.Percent, _
                        .Height = 100 _
                    })
                    .ViewRows(0).ViewCells.Add(New Views.ViewCell() With { _
                        .Control = _cfg.Fields.Grid, _
                        .WidthSizeType = Windows.Forms.SizeType.Percent, _
                        .Width = 100, _
                        .Padding = New Padding(0, 0, 0, 6) _
                    })
                End With
            End With

            .Add(New Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
            With .Item(1)
                .AddViewColumn(New Views.ViewColumn)
                With .ViewColumns(0)
                    .AddViewRow(New Views.ViewRow() With { _
                        .HeightSizeType = Windows.Forms.SizeType.Absolute, _
                        .Height = 30 _
                    })
                    ' An empty, unsized cell comes first in the button row, ahead of the two
                    ' 100-pixel buttons, cancel then save.
                    .ViewRows(0).ViewCells.Add(New Views.ViewCell())
                    .ViewRows(0).ViewCells.Add(New Views.ViewCell() With { _
                        .Control = _cfg.Fields.GridCancelButton, _
                        .WidthSizeType = Windows.Forms.SizeType.Absolute, _
                        .Width = 100, _
                        .Padding = New Padding(0, 0, 10, 0) _
                    })
                    .ViewRows(0).ViewCells.Add(New Views.ViewCell() With { _
                        .Control = _cfg.Fields.GridSaveButton, _
                        .WidthSizeType = Windows.Forms.SizeType.Absolute, _
                        .Width = 100, _
                        .Padding = New Padding(0, 0, 10, 0) _
                    })
                End With
            End With
        End With

        ' With AutoScroll on and a minimum of 1150 by 240, a panel smaller than that shows scroll
        ' bars instead of squeezing the grid and buttons.
        Dim v As New Panels.Panel(contentSections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
        Return v
    End Function
End Class
End Namespace
