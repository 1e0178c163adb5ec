' Builds the dispatch load details screen as a nested layout of sections, columns, rows and cells
' from the RalnoRo layout library, filling it with controls held in _cfg.Fields. CreateScreen
' assembles a fixed-height header with title, user info, subtitle and three action buttons, then a
' content area whose single cell holds the tab dock. While doing so it calls the four private
' builders, one per tab, and registers each resulting panel under a string key. Initialise later
' selects the "Main" tab by that key, so it relies on CreateScreen having registered it first. No
' data is read or written here; the class only arranges controls.
Namespace DispatchLoad.Details
    ''' <summary>
    ''' Holds no state of its own beyond the configuration reference; every control it lays out
    ''' comes from _cfg.Fields, except the separator on the main tab, which is created inline.
    ''' </summary>
    Public Class View

        'REFERENCES
        Private ReadOnly _cfg As Configuration

        'CONSTRUCTOR
        Public Sub New(config As Configuration)
            ' The configuration is kept for the object's whole lifetime and read by every builder
            ' through _cfg.Fields; nothing here checks it for Nothing, so a missing configuration
            ' only shows up as a NullReferenceException on first use.
            _cfg = config
        End Sub

        'METHODS
        Public Sub Initialise()

            ' Selects by the same "Main" key that CreateScreen passes to AddTabToTabDock; the two
            ' strings must stay identical, and CreateScreen has to have run so that the tab exists
            ' when this selection looks it up.
            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

        ''' <summary>
        ''' Returns the whole screen: section 0 is the 118-pixel header, section 1 the content area
        ''' holding the tab dock. Header rows are addressed by index straight after each AddViewRow,
        ''' so rows must be added in this order; inserting a new row earlier would shift ViewRows(1)
        ''' and ViewRows(2) onto the wrong controls.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Header height check: the three rows of 32, 32 and 29 total 93 pixels, and if the
            ' header column's 10-pixel top and bottom padding is counted that becomes 113, leaving
            ' 5 of the fixed 118 unused by rows.
            Dim _sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From
            {
                New RalnoRo.WinForms.Layout.Views.ViewSection With
                {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                }
            }

            ' The single header column takes its back and fore colours from MAINFORMSV and carries
            ' the library's HEADER_PANEL id; its 10-pixel padding on every side frames all three
            ' header rows.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' First header row: the title cell is given 100 percent width while the user info
            ' label is fixed at 300, so at a header width of W the title gets roughly W minus 300
            ' minus the 20 pixels of side padding.
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
            ' Title first, user info second, so the fixed 300-pixel user info block sits at the
            ' right-hand end of the row.
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
            ' Second header row holds only the subtitle, which spans the full width of the header
            ' column.
            _sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' Third header row, 29 pixels high, lines up three buttons in fixed 160-pixel cells,
            ' 480 pixels in total; the right padding of 10 on each cell keeps a gap between
            ' neighbours.
            _sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.EditStockLocation_AssignDispatchLoadButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            })
            _sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            })
            _sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.CancelLoadButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' Control-less cell after the three buttons; it only occupies the space to their right
            ' and holds nothing the user can interact with.
            _sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
            ' The content section is appended with no size settings, so its height is left to the
            ' library's defaults. It must be added before _sections(1) is indexed on the next
            ' statement, otherwise List indexing throws ArgumentOutOfRangeException.
            _sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
            ' The single content column carries the CONTENT_PANEL id; its only row, added further
            ' down, holds the tab dock.
            _sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Without AddressOf, Visual Basic calls each builder right here, so all four tab
            ' panels are built immediately during CreateScreen rather than when a tab is first
            ' shown, each from a fresh section list into a new Panel. These keys are the ones
            ' Initialise and any other tab selection must use.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("StockLocation_DispatchPallet", GetStockLocation_DispatchPalletPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine", GetSalesOrderLinePanel)
            _cfg.Fields.Tabs.AddTabToTabDock("DispatchLoadOrder", GetDispatchLoadOrderPanel)
            ' The tab dock becomes the only cell of the content column's only row; the cell and
            ' row give no sizes, so their sizing is left to library defaults.
            _sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                {
                    New RalnoRo.WinForms.Layout.Views.ViewCell With
                    {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            })

            ' The root panel is built from both sections with the second constructor argument
            ' passed as Nothing and is tagged with the SCREEN_PANEL id; unlike the tab panels, no
            ' AutoScroll values are set on it here.
            Dim _scrollablePanel As New RalnoRo.WinForms.Layout.Panels.LayoutPanel(_sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

            Return _scrollablePanel

        End Function

        ''' <summary>
        ''' Builds the "Main" tab: one 100 percent section with three columns, a fixed 600-pixel
        ''' column of twelve 29-pixel label and input rows, a notes column and an empty filler
        ''' column, followed by a 35-pixel footer with Cancel and Save. Each ViewRows(n) is filled
        ''' straight after its AddViewRow, so n must equal the number of rows added before it;
        ''' removing a field means renumbering every later index.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim _sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From
            {
                New RalnoRo.WinForms.Layout.Views.ViewSection With
                {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            ' The left column is fixed at 600 pixels; after 10 pixels of padding on each side
            ' about 580 remain for cells. Most rows pair a 140-pixel label with a 100 percent
            ' input, which leaves about 440 for the input.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' Every cell in this column has a bottom padding of 6, so within each 29-pixel row
            ' roughly 23 pixels remain for the control itself.
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' Row 0 is the only row with two pairs: the 140 and 60 pixel labels take 200 of the
            ' roughly 580 available, the status label's 15-pixel left padding separates the pairs,
            ' and the two 100 percent inputs share what is left.
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchLoadNoTextTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchLoadNoTextTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchLoadStatusNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 60,
                .Padding = New Padding(15, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchLoadStatusNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' Rows 1 to 7 each hold one label and input pair, added in display order from load
            ' type down to the chargeable check box; their indices run 1 to 7 in step with the
            ' AddViewRow calls.
            _sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.LoadTypeIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.LoadTypeIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchDateDatePicker_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchDateDatePicker,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.HaulierIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.HaulierIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.HaulierBookingRefTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.HaulierBookingRefTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DriverNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DriverNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.VehicleRegTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.VehicleRegTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.IsChargeableCheckBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.IsChargeableCheckBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' Row 8 carries a separator in place of a field; it is constructed here rather than
            ' taken from _cfg.Fields, so it cannot be reached through the configuration. Because
            ' it occupies index 8, the three text rows after it are 9, 10 and 11.
            _sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = New RalnoRo.WinForms.Controls.Separators.Separator,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.AddedTextTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.AddedTextTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchedTextTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchedTextTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.CancelledTextTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 140,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.CancelledTextTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The second column takes a percent width and holds the notes: one 290-pixel row with
            ' a 50-pixel label beside a 100 percent text box, so the notes box is bounded by that
            ' row height less the 6 pixels of bottom padding, about 284.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 290
            })
            _sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.NotesTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 50,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.NotesTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The third column holds a single control-less cell filling its whole percent row, so
            ' it only takes up width beside the notes column.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            _sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })
            ' Footer section is a fixed 35 pixels with one 30-pixel row. The empty first cell
            ' comes before the two 100-pixel buttons, so Cancel and then Save sit to its right in
            ' that order.
            _sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            _sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
            _sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
            _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Height arithmetic: twelve 29-pixel rows make 348, plus 20 of column padding gives
            ' 368, plus the 35-pixel footer gives 403, under the 447 minimum height set here. With
            ' AutoScroll on, the panel scrolls rather than shrinking once its area is smaller than
            ' 1150 by 447; at that minimum width the 600-pixel column leaves 550 for the notes and
            ' filler columns.
            Dim _mainPanel As New RalnoRo.WinForms.Layout.Panels.Panel(_sections, Nothing, Nothing) With {
                .AutoScrollMinSize = New Drawing.Size(1150, 447),
                .AutoScroll = True
            }

            Return _mainPanel

        End Function

        ''' <summary>
        ''' Builds the stock location dispatch pallet tab: a fixed top band with an export button, a
        ''' filler and a client filter, over a 100 percent section holding the grid. The 39-pixel
        ''' band equals its one 29-pixel row plus 10, the same allowance the sales order line tab
        ''' uses with 97 = 3 × 29 + 10.
        ''' </summary>
        Private Function GetStockLocation_DispatchPalletPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim _sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From
            {
                New RalnoRo.WinForms.Layout.Views.ViewSection With
                {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 39
                },
                New RalnoRo.WinForms.Layout.Views.ViewSection With
                {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            ' The 270-pixel column less 10 pixels of padding on each side leaves about 250, which
            ' is room for the 233-pixel export button cell.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Absolute,
                .Width = 270,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 233,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The middle column has a percent width and one control-less cell; it takes up the
            ' width between the button column and the filter column.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })
            ' The filter column is fixed at 500: after 20 pixels of side padding and the 150-pixel
            ' label, roughly 330 are left for the 100 percent combo box.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Absolute,
                .Width = 500,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The grid sits in the percent section below the band; its row and cell are both 100
            ' percent, so it takes the height and width left after the 39-pixel band.
            _sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.StockLocation_DispatchPalletGrid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            ' The minimum height of 229 is 58 less than the sales order line tab's 287, which is
            ' exactly two 29-pixel rows, matching the two extra filter rows that tab carries.
            Dim _stockLocation_DispatchPalletPanel As New RalnoRo.WinForms.Layout.Panels.Panel(_sections, Nothing, Nothing) With {
                .AutoScrollMinSize = New Drawing.Size(1150, 229),
                .AutoScroll = True
            }

            Return _stockLocation_DispatchPalletPanel

        End Function

        ''' <summary>
        ''' Builds the sales order line tab with the same band-over-grid shape as the stock location
        ''' tab, but its band holds three filter rows (asset type, asset model and dispatch-to
        ''' client), which is why the band is 97 pixels high.
        ''' </summary>
        Private Function GetSalesOrderLinePanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim _sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From
            {
                New RalnoRo.WinForms.Layout.Views.ViewSection With
                {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 97
                },
                New RalnoRo.WinForms.Layout.Views.ViewSection With
                {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            ' The 200-pixel button column less 20 pixels of padding leaves about 180 for the
            ' 165-pixel export button cell.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Absolute,
                .Width = 200,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.SalesOrderLine_ExportDispatchLoad_AssetButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 165,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The percent-width middle column again holds a single control-less cell that only
            ' takes up the width between the button and filter columns.
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })
            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Absolute,
                .Width = 500,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' Filter rows take indices 0, 1 and 2 in the order they are added; each pairs a
            ' 150-pixel label with a 100 percent combo box inside the fixed 500-pixel column.
            _sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.SalesOrderLine_AssetTypeIDFilterComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.SalesOrderLine_AssetTypeIDFilterComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.SalesOrderLine_AssetModelIDFilterComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.SalesOrderLine_AssetModelIDFilterComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            _sections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.SalesOrderLine_DispatchToClientIDFilterComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            _sections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.SalesOrderLine_DispatchToClientIDFilterComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The grid fills the percent section below the band, taking whatever height remains
            ' after the fixed 97 pixels.
            _sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.SalesOrderLineGrid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            ' Minimum size is 1150 by 287; with AutoScroll on, a smaller tab area scrolls instead
            ' of squeezing the three filter rows and the grid below that size.
            Dim _salesOrderLinePanel As New RalnoRo.WinForms.Layout.Panels.Panel(_sections, Nothing, Nothing) With {
                .AutoScrollMinSize = New Drawing.Size(1150, 287),
                .AutoScroll = True
            }

            Return _salesOrderLinePanel

        End Function

        ''' <summary>
        ''' Builds the dispatch load order tab: a percent section holding only the grid, then the
        ''' same 35-pixel footer pattern as the main tab with this tab's own Cancel and Save
        ''' buttons. The footer section is appended after section 0 has been filled, so it is
        ''' addressed as index 1.
        ''' </summary>
        Private Function GetDispatchLoadOrderPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim _sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From
            {
                New RalnoRo.WinForms.Layout.Views.ViewSection With
                {
                     .HeightSizeType = SizeType.Percent,
                     .Height = 100
                }
            }

            _sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            _sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With
            {
                .Control = _cfg.Fields.DispatchLoadOrderGrid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' Footer row: an empty leading cell, then Cancel and Save at 100 pixels each with 10
            ' pixels of right padding, the same arrangement as the main tab's footer.
            _sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            _sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
            _sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
            _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DispatchLoadOrderCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DispatchLoadOrderSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Minimum size is 1150 by 240 with AutoScroll on; at that height the fixed 35-pixel
            ' footer leaves about 205 for the grid section.
            Dim _dispatchLoadOrderPanel As New RalnoRo.WinForms.Layout.Panels.Panel(_sections, Nothing, Nothing) With {
                .AutoScrollMinSize = New Drawing.Size(1150, 240),
                .AutoScroll = True
            }

            Return _dispatchLoadOrderPanel

        End Function

    End Class
End Namespace
