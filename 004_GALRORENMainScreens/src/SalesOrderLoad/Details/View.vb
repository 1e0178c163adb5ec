' Builds the layout of a sales order load details screen out of controls that already exist in the
' configuration's Fields, arranging them into the layout library's sections, columns, rows and
' cells. CreateScreen produces the outer layout: a fixed-height header band with titles, user info
' and a cancel-load button, above a content area that holds the tab dock. Before placing the tab
' dock it registers two tabs, "Main" and "SalesOrder", whose panels come from the two private
' builder methods. Initialise selects the "Main" tab, and CreateScreen is the only code here that
' adds that tab, so Initialise is meant to run after it. The class creates no controls of its own;
' it only places the ones _cfg supplies.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms

Namespace SalesOrderLoad.Details

    Public Class View
        ''' <summary>
        ''' Source of every control placed by this class and of the tab container; set once in the
        ''' constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' No check is made on config, so a Nothing value only surfaces later, when a method reads
        ''' _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The tab is found by name, so "Main" must match the name passed to AddTabToTabDock in
        ''' CreateScreen exactly; renaming one means renaming the other.
        ''' </summary>
        Public Sub Initialise()
            Me._cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Each call builds both tab panels afresh and registers them again on the same Tabs object
        ''' held by the configuration, so the screen is expected to be created once per View.
        ''' </summary>
        Public Function CreateScreen() As Layout.Panels.LayoutPanel
            ' The header is fixed at 118 pixels: its three rows take 32 + 32 + 29 = 93, and the
            ' column's 10-pixel top and bottom padding add 20, giving 113 and leaving 5 pixels
            ' spare.
            Dim sections As New List(Of Layout.Views.ViewSection) From {
                    New Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
                }

            ' The header column carries the HEADER_PANEL id and takes its colours from MAINFORMSV,
            ' so the band follows the application colour rather than the form default.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title cell is percent-sized, so it takes whatever width the fixed 300-pixel user
            ' info cell next to it leaves.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The cancel-load button is the only control on the third header row; the empty cell
            ' added after it holds no control.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.CancelSalesOrderLoadButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell)

            ' The second section is given no height here, unlike the header, so its size is left
            ' to the layout library's defaults.
            sections.Add(New Layout.Views.ViewSection)
            sections(1).AddViewColumn(New Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Both tab panels are built at this point, so GetMainPanel and GetSalesOrderPanel run
            ' once for every CreateScreen call.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrder", GetSalesOrderPanel())

            ' The row is built with its single cell inline, rather than by AddViewRow followed by
            ' ViewCells.Add, and that cell hosts the whole tab dock.
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The returned panel carries the SCREEN_PANEL id; the header and content columns
            ' inside it keep their own ids.
            Return New Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function
        ''' <summary>
        ''' One full-height section holds three columns: a 600-pixel column of label/field pairs, a
        ''' 550-pixel notes column and a percent-sized filler column. A 35-pixel footer section
        ''' below holds the cancel and save buttons.
        ''' </summary>
        Private Function GetMainPanel() As Layout.Panels.Panel
            Dim sections As New List(Of Layout.Views.ViewSection) From {
                New Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' Each of the eleven rows in this column is 29 pixels, so the field list is 11 × 29 =
            ' 319 pixels tall, the same height given to the notes row.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 0 holds two label/field pairs. Inside the 600-pixel column less 20 pixels of
            ' padding, the fixed 150 and 80 pixel labels leave 580 − 230 = 350 pixels, which the
            ' two percent-sized boxes share. The 6-pixel bottom padding spaces every row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.LoadNoTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.LoadNoTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The 15-pixel left padding keeps the status label clear of the load number box before
            ' it.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.SalesOrderLoadStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(15, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.SalesOrderLoadStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' ViewRows(n) indexes rows in the order AddViewRow added them, so inserting a row here
            ' means renumbering every ViewRows index that follows.
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' From here on each row is one 150-pixel label and one percent-sized field filling the
            ' rest of the column.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.LoadTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.LoadTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.ScheduledCollectionDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.ScheduledCollectionDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.ScheduledDeliveryDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.ScheduledDeliveryDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.OriginatorClientNameTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.OriginatorClientNameTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.HaulierIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.HaulierIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.HaulierBookingRefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.HaulierBookingRefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.VehicleRegTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.VehicleRegTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.DriverNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.DriverNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.AddedTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.AddedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.CancelledTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.CancelledTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The notes column sits to the right of the field column at a fixed 550 pixels.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New Padding(10, 10, 10, 10)})

            ' 319 pixels equals the eleven 29-pixel field rows, so the notes box lines up with the
            ' bottom of the field list. Its label is only 50 pixels wide.
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 319})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The percent-sized third column holds a single empty cell and takes up any width
            ' beyond the two fixed columns.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(2).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The footer is fixed at 35 pixels and its one row at 30.
            sections.Add(New Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

            sections(1).AddViewColumn(New Layout.Views.ViewColumn())
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' An empty first cell comes before the cancel and save buttons, which are fixed at 100
            ' pixels each with 10 pixels of right padding.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell())
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            ' The minimum scroll width, 1150, is the 600 + 550 of the two fixed columns, so
            ' scrollbars appear once the tab is narrower than those columns.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        End Function
        ''' <summary>
        ''' A 39-pixel top section holds the add-sales-order button in a 200-pixel column next to an
        ''' empty percent-sized column. A percent-sized section below gives the sales order grid the
        ''' rest of the height.
        ''' </summary>
        Private Function GetSalesOrderPanel() As Layout.Panels.Panel
            Dim sections As New List(Of Layout.Views.ViewSection) From {
                New Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39},
                New Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.SalesOrder_AddSalesOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The empty cell in the second top column only fills the width to the right of the
            ' button.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
            sections(1).AddViewColumn(New Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid is the only control in the lower section and fills it, less the column's
            ' 10-pixel padding.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = Me._cfg.Fields.SalesOrderGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The minimum scroll width matches the Main panel's 1150, so both tabs start scrolling
            ' at the same width.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}
        End Function

    End Class

End Namespace
