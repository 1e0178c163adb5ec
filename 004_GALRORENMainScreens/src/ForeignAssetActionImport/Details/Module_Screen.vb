' Supports the foreign asset action import details screen with shared cache state and the screen's
' layout. Three modules each keep one application-wide CacheItem and an IsValid check that drops
' it once its data-layer cache entry is missing or its expiry time has passed. SpawnParameters
' carries an optional client ID into the screen. View builds the layout from controls held by a
' Configuration: CreateScreen stacks a header section above a tab dock holding two grid panels,
' and Initialise selects the valid-import tab by the key CreateScreen registers.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace ForeignAssetActionImport.Details
    Module SCREENDATA

#Region "Properties"

        ''' <summary>
        ''' Being in a Module, this one value is shared by every caller, and IsValid may reset it to
        ''' Nothing.
        ''' </summary>
        Property CacheItem As CacheItem
#End Region
        ''' <summary>
        ''' Returns True only when an item is held, its ID still exists in the Client_ImportCount
        ''' cache, and its expiry time is still in the future.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            ' Or evaluates both sides, so the cache lookup runs even for an item that has already
            ' expired. An expiry exactly equal to Date.Now counts as expired.
            If APSV.DataLayer.Client_ImportCount.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing the item makes later calls return False at the Nothing check without
                ' asking the data layer again.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module

#Region "ForeignAssetAction_ValidImportGrid_DATA"
    Module ForeignAssetAction_ValidImportGrid_DATA

#Region "Properties"

        Property CacheItem As CacheItem
#End Region
        ''' <summary>
        ''' Same rule as SCREENDATA.IsValid, checked against the ForeignAssetAction_ValidImport
        ''' cache store.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If APSV.DataLayer.ForeignAssetAction_ValidImport.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module
#End Region

#Region "ForeignAssetAction_InvalidImportGrid_DATA"
    Module ForeignAssetAction_InvalidImportGrid_DATA

#Region "Properties"

        Property CacheItem As CacheItem
#End Region
        ''' <summary>
        ''' Same rule again, checked against the ForeignAssetAction_InvalidImport cache store.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If APSV.DataLayer.ForeignAssetAction_InvalidImport.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module
#End Region

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Nothing in this class changes this flag, so it stays False unless set from outside.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer?

        Public Property ClientID() As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' The flag only ever turns on here. Setting ClientID back to Nothing leaves
                ' HasSpawnCallValue True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The key must match the one passed to AddTabToTabDock in CreateScreen.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("ForeignAssetAction_ValidImport")
        End Sub

        ''' <summary>
        ''' Builds two sections: a coloured header with three rows (titles, subtitle, action
        ''' buttons), then a content section whose single cell holds the tab dock. Rows and cells
        ''' are reached by position, so inserting or reordering an AddViewRow call shifts every
        ''' later ViewRows(n) index.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Dim SectionList = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            SectionList.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 118})

            SectionList(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            SectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 32})

            ' The title takes the remaining width as a percentage, and the user info label sizes
            ' itself from a 300 starting width.
            SectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            SectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 300})

            SectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 32})

            SectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            SectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 29})

            ' The four action buttons sit left to right in the third row, each with 10 pixels of
            ' right padding as a gap.
            SectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            SectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            SectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
            SectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ExportForeignAssetActionImportButton, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 220, .Padding = New Padding(0, 0, 10, 0)})

            ' An empty cell with default settings ends the button row.
            SectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            'Section for the tabs
            SectionList.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
            SectionList(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Both tabs are registered before the tab dock is placed into the content row below.
            ' Their keys are the strings Initialise and any later tab selection use.
            _cfg.Fields.Tabs.AddTabToTabDock("ForeignAssetAction_ValidImport", GetForeignAssetAction_ValidImportPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ForeignAssetAction_InvalidImport", GetForeignAssetAction_InvalidImportPanel())

            SectionList(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The returned panel carries the SCREEN_PANEL ID, and the two sections carry
            ' HEADER_PANEL and CONTENT_PANEL.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(SectionList) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function
        ''' <summary>
        ''' Wraps the valid-import grid in a single full-size cell, with 10 pixels of padding around
        ''' the column and 6 below the grid.
        ''' </summary>
        Private Function GetForeignAssetAction_ValidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim SectionList As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            SectionList.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            SectionList(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            SectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            SectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ForeignAssetAction_ValidImportGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Dim Panel As New RalnoRo.WinForms.Layout.Panels.Panel(SectionList)
            ' With AutoScroll on, scrollbars appear once the tab is narrower than 1150 or shorter
            ' than 200 pixels, rather than the grid shrinking further.
            Panel.AutoScrollMinSize = New Size(1150, 200)
            Panel.AutoScroll = True
            Return Panel

        End Function
        ''' <summary>
        ''' Mirrors the valid-import panel exactly, holding the invalid-import grid instead, so
        ''' layout changes usually need making in both.
        ''' </summary>
        Private Function GetForeignAssetAction_InvalidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim SectionList As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            SectionList.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            SectionList(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            SectionList(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            SectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ForeignAssetAction_InvalidImportGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Dim Panel As New RalnoRo.WinForms.Layout.Panels.Panel(SectionList)
            Panel.AutoScrollMinSize = New Size(1150, 200)
            Panel.AutoScroll = True
            Return Panel

        End Function

    End Class

End Namespace
