' Builds the Windows Forms layout for the service contract assignment details screen from the
' controls held in the shared Configuration's Fields. CreateScreen assembles a fixed header band
' above a body made of an expanded filter column, a collapsed filter column and a content column.
' It calls GetFilterPanel for the stack of filter combo boxes and GetMainPanel for the grid with
' its Cancel and Save buttons. The main panel is registered as the "Main" tab of the tab dock, and
' Initialise selects that tab. Because CreateScreen is the only place in this class that adds the
' tab, it is expected to run before Initialise.
Namespace ServiceContractAssignment.Details

Public Class View
    ''' <summary>
    ''' Shared configuration whose Fields supplies every control placed here, including the tab
    ''' dock; this class only arranges those controls and never creates them.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Stores the configuration as given; nothing is built until CreateScreen is called.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        ' Selects by name the tab that CreateScreen registers with AddTabToTabDock, so the two
        ' strings must match exactly.
        _cfg.Fields.Tabs.SelectTab("Main")

    End Sub


    ''' <summary>
    ''' Returns the root layout panel tagged with the screen panel Id. Each call builds new
    ''' sections, but it places the same Fields control instances each time. A WinForms control has
    ''' only one parent, so a second layout built from the same configuration would take those
    ''' controls over.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' The header section has a fixed height of 118. Its column padding is 10 at top and bottom
        ' and its rows are 32 + 32 + 29 = 93, so 113 of the 118 are used.
        Dim sections As New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }
        ' Tagged with the header panel Id so the layout library can find this column; it uses the
        ' application's colours like the filter columns below.
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With
            {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' First header row: the title takes the percent width while the user info label is held at
        ' a fixed 300.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32}) '1:row
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        ' Second row carries only the subtitle, at full percent width.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32}) '2:row
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29}) '3:row
        ' Action buttons get fixed widths of 172 and 267. Each has 10 of right padding to space it
        ' from the next cell.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AddServiceContractAssignmentButton, .WidthSizeType = SizeType.Absolute, .Width = 172, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CalcSuggestedServiceContractButton, .WidthSizeType = SizeType.Absolute, .Width = 267, .Padding = New Padding(0, 0, 10, 0)})
        ' Unsized trailing cell, so the two buttons sit at a fixed width at the start of the row
        ' rather than being stretched.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())


        ' Body section with no height set, unlike the fixed 118 header above it.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
        ' Expanded filter column, fixed at 215 wide. It is found by its Id, as is the collapsed
        ' column added after it.
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With
            {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
        ' Title row of the expanded filter: the label shares the row with a 30-wide collapse
        ' button.
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, .Padding = New Padding(0, 0, 2, 0),
                                                                                                    .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

        ' GetFilterPanel is called here, so a fresh filter panel is built on each CreateScreen
        ' call. Its row has no height of its own.
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetFilterPanel}}})


        ' Fixed 22-high row for the filter validation label, between the filter controls and the
        ' action buttons.
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

        ' Clear and Filter buttons, separated by an empty cell fixed at 10 wide.
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 39, .Padding = New Padding(5, 0, 10, 0),
                                                                                                    .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' Collapsed filter column, starting at width 0 so only the expanded column shows at first.
        ' The two columns are told apart by their Ids.
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
        ' The collapsed column shows a 30-wide expand button in a 41-high row, the same height as
        ' the expanded column's title row, so the two rows line up.
        sections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41,
                                                                                                     .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                                                        New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                                                        New RalnoRo.WinForms.Layout.Views.ViewCell()}})


        ' Collapsed label, held at 36 wide inside a 100-high row.
        sections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100,
                                                                                                     .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                                                        New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})



        ' Content column, the third column of the body, reached below as ViewColumns(2).
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' GetMainPanel is evaluated here and its panel is registered under "Main". This happens
        ' before the tab dock control is placed in the row below, and Initialise later selects the
        ' tab by this name.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
        ' The content column holds only the tab dock, so the main panel reaches the screen through
        ' the tab rather than through a ViewCell of its own.
        sections(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                        New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
        ' The sections list is handed to the LayoutPanel only now, after every column, row and
        ' cell has been added.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the content of the "Main" tab in three stacked sections: a fixed 39-high strip, the
    ''' grid filling the percent height, and a fixed 35-high button bar.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' Only two sections are listed here; the button bar is appended later as sections(2), so
        ' index order decides the stacking.
        Dim sections As New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39},
            New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29}) '1:row
        ' The top strip holds a single empty full-width cell, which keeps the 39 of space above
        ' the grid.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The grid fills the whole percent cell, with 6 of bottom padding separating it from the
        ' button bar.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        sections(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn()) 'Empty Column to expand between buttons
        sections(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30}) '1:row
        ' Leading empty cell in front of the buttons, so Cancel and Save fall at the end of the
        ' row.
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
        ' Cancel and Save are each fixed at 100 wide with 10 of right padding, placed Cancel first
        ' and then Save.
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})


        ' With AutoScroll on, shrinking the tab below 935 by 447 brings up scroll bars instead of
        ' squeezing the grid and buttons further.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(935, 447), .AutoScroll = True}


    End Function

    ''' <summary>
    ''' Builds the vertical list of six filters: client, asset type, service contract, asset model,
    ''' model group and manufacturer. Each is a 23-high label row over a 29-high combo box row,
    ''' followed by a 12-high spacer row.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        ' One section with 20 of top padding, so the first label starts below the filter title row
        ' of the expanded column.
        Dim sections As New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}
        }
        ' Right padding of 5 keeps the combo boxes off the column's right edge.
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

        '1:row
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}}})
        '2:row 
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox}}})

        ' Spacer between filter groups. Each group takes 23 + 29 + 12 = 64, so the six groups come
        ' to 384 before the top padding.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Label and combo box pair for the asset type filter, with the same heights as the client
        ' pair above.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Service contract pair, third in the stack, following the same three-row pattern.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label}}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}}})


        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Asset model pair, with the same 23 and 29 heights.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Model group pair, placed between the asset model and manufacturer filters.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox_Label}}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Manufacturer pair, the last filter in the stack.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label}}})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' Unsized closing row after the last spacer. Every row above has a fixed height, so the
        ' leftover space in the column goes here.
        sections(0).ViewColumns(0).AddRow() 'Empty row

        ' The sections are passed to the Panel along with 389, which this overload takes next to
        ' them.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 389)
    End Function


End Class

End Namespace
