' Keeps the pending-summary grid's cache reference in a module, so the whole application shares
' one copy, and checks whether that reference still points at live, unexpired data. View builds
' the screen: a fixed-height header with the title, user info, subtitle and the all-clients
' emailer button, then a content area whose tab dock holds one "Grid" tab. Initialise selects the
' tab that CreateScreen registers under that name. SpawnParameters carries no launch values, so
' both of its flags stay False.
Imports GALROREN.Common.DAL.Framework

Namespace SalesOrderLine_ForeignAssetPendingSummary.List

    Module Grid_DATA

        ''' <summary>
        ''' Assigned by DataBinder.Refresh_Grid from the data layer's Get; Nothing means nothing has
        ''' been loaded yet or IsValid has discarded the item.
        ''' </summary>
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' The item is stale if the data layer no longer holds its CacheItemID, or if its
            ' expiry is at or before now; Date.Compare returns 0 for equal times, so an expiry of
            ' exactly 10:00:00 checked at 10:00:00 already counts as expired.
            If Not Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the reference makes the next call return False at the Nothing check
                ' without asking the data layer again.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module

    ''' <summary>
    ''' Reports no spawn values; the constructor sets both interface flags to False and nothing here
    ''' sets them again.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub

        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            ' The header section has a fixed height of 118, and its single column carries the
            ' application colours.
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118})

            sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' Row one: the title cell takes the full percent width, and the user info label keeps
            ' a fixed 300-pixel cell beside it.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row three holds the emailer button in a fixed 226-pixel cell with 10 pixels of right
            ' padding, followed by an empty cell.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ForeignAssetConsignmentClientEmailer_AllClientsButton, .WidthSizeType = SizeType.Absolute, .Width = 226, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
            ' The CONTENT_PANEL and SCREEN_PANEL ids are how panels are looked up later by id, as
            ' the quarantine list's Configuration does with CONTENT_PANEL.
            sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The tab name "Grid" must match the name Initialise passes to SelectTab.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)({New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}})})
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Dim p As New RalnoRo.WinForms.Layout.Panels.Panel(sections)
            ' With AutoScroll on, a panel smaller than 1150 by 200 pixels scrolls instead of
            ' shrinking the grid below that size.
            p.AutoScrollMinSize = New System.Drawing.Size(1150, 200)
            p.AutoScroll = True

            Return p

        End Function

    End Class

End Namespace
