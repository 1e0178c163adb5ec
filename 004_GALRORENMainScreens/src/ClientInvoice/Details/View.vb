' Builds the client invoice details screen as nested layout objects. Sections hold columns,
' columns hold rows, and rows hold cells, where each cell carries at most one control plus a size
' type, a size and padding. CreateScreen makes a header section of labels and action buttons, then
' a content section whose only cell is the tab dock. It fills that dock with ten panels, each
' built by one private Get...Panel method from the controls exposed by the Configuration's Fields.
' This class sets no values or handlers on those controls; it only arranges them, and Initialise
' picks the starting tab once CreateScreen has added it.
Imports RalnoRo.WinForms.Layout

Namespace ClientInvoice.Details
    ''' <summary>
    ''' Keeps no state except the Configuration, so every layout method reaches its controls through
    ''' _cfg.Fields and the object must be built with the Configuration that owns those controls.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once in the constructor and read by every method; ReadOnly stops a later call from
        ''' swapping the Configuration between building the screen and selecting a tab.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the reference as given, with no null check, so passing Nothing only fails later,
        ''' when Initialise or CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Picks the starting tab; the tab keyed "Main" is added to the dock only inside
        ''' CreateScreen, so this relies on CreateScreen having run on the same Tabs object first.
        ''' </summary>
        Public Sub Initialise()
            ' The key must match the string passed to AddTabToTabDock in CreateScreen exactly;
            ' renaming one without the other leaves this selecting a tab key this class never
            ' added.
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel of two sections, header then content. Each
        ''' call builds new section, column, row and cell objects and new tab panels. It places the
        ''' same controls from _cfg.Fields and adds all ten tabs to _cfg.Fields.Tabs again.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' The header section is AutoSize with a Height of 118. Its single column is reached
            ' later as ViewColumns(0), so it must be added before any of the row calls below.
            Dim screenSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 118}
            }
            ' The header column takes the HEADER_PANEL id and the colours from MAINFORMSV, so the
            ' header follows the application colour rather than a fixed one; its padding is 10 on
            ' all four sides (left, top, right, bottom).
            screenSections(0).AddViewColumn(New Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Rows are reached by position: this first AddViewRow becomes ViewRows(0), the next
            ' becomes ViewRows(1) and so on. Each row must be added before its cells, or the index
            ' calls below point at the wrong row or past the end.
            screenSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            ' The title cell is sized by Percent with 100, while the user info cell beside it is
            ' AutoSize with 300, so the title is the only percent-sized cell in this row.
            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.AutoSize, .Width = 300})
            ' Second header row, ViewRows(1), holds only the sub-title label, again sized by
            ' Percent with 100.
            screenSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Third header row, ViewRows(2), is 29 high against 32 for the two label rows above it
            ' and holds the header action buttons in the order they are added.
            screenSections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Each header button cell is AutoSize with its own width (160 here, 165 for the
            ' confirm button) and Padding(0, 0, 10, 0), which puts 10 only on the right to space
            ' the buttons apart.
            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.RefreshClientInvoiceLineButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoice_ConfirmedButton, .WidthSizeType = SizeType.AutoSize, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.EditClientInvoice_StatementApprovedButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoice_CancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' A final cell with no control and no size settings ends the button row. It uses
            ' ViewCell's defaults, which this code leaves unset, so any change to how those
            ' defaults size an empty cell changes how this row lays out.
            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell)

            ' Content section added with default settings; since the list already holds the header
            ' section, it becomes screenSections(1), which is what the following indexes rely on.
            screenSections.Add(New Views.ViewSection())

            ' The content column gets the CONTENT_PANEL id from the library's shared constants,
            ' like the HEADER_PANEL and SCREEN_PANEL ids, rather than a literal string.
            screenSections(1).AddViewColumn(New Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Tabs are added in this order, starting with "Main", and each key string is the name
            ' Initialise and any other SelectTab caller must use. Each Get...Panel call builds its
            ' panel at this point, so all ten panels exist as soon as CreateScreen returns.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceSummaryLine", GetClientInvoiceSummaryLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceQuery", GetClientInvoiceQueryPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceDebitLine", GetClientInvoiceDebitLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceCreditLine", GetClientInvoiceCreditLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceFile", GetClientInvoiceFilePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceEmail", GetClientInvoiceEmailPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceNominalBreakdown", GetClientInvoiceNominalBreakdownPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceJournal", GetClientInvoiceJournalPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("AuditTrail", GetAuditTrailPanel())

            ' The tab dock is placed last, as the only cell of the content column's single row,
            ' with no size type or padding set, so its sizing comes from the ViewRow and ViewCell
            ' defaults.
            screenSections(1).ViewColumns(0).AddViewRow(New Views.ViewRow() With {
                .ViewCells = New List(Of Views.ViewCell) From {
                    New Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                }
            })

            ' Wraps both sections in the outer LayoutPanel tagged SCREEN_PANEL; the caller
            ' receives this panel and nothing is kept on the View itself.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(screenSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the Main tab: one Percent 100 section with three columns side by side and a
        ''' footer section with Cancel and Save. The first column is a 15-row label and field form,
        ''' the second a shorter form of address and price fields, and the third an empty filler.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' First column of the form, AutoSize with a width of 450 and 10 padding on every side.
            ' Its 15 rows are numbered ViewRows(0) to ViewRows(14), one per label and field pair.
            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Each row pairs a label cell (AutoSize, 170) with its field (Percent, 100), both with
            ' Padding(0, 0, 0, 6), which leaves 6 below every row. Keeping the label width equal
            ' across rows lines the fields up vertically.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceRefTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceRefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Rows follow one pattern: AddViewRow, then two ViewCells.Add calls on ViewRows(n)
            ' with n one higher each time. Inserting a field means adding a row and renumbering
            ' every later index by hand.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementVersionNoTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementVersionNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementDateTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceDateTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceDueDateTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceDueDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceStatusNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceTypeNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceFrequencyNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceFrequencyNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.FromDateTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.FromDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ToDateTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ToDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupTypeNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Row 12 is one of the two rows with three cells: after the label and Percent field
            ' comes a view button. Its AutoSize width is 37 and its Padding(6, 0, 0, 6) adds 6 on
            ' the left to separate it from the text box.
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.Main_ViewSalesOrderButton, .WidthSizeType = SizeType.AutoSize, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Row 13 repeats the three-cell shape of row 12, with an edit button beside the sales
            ' order number instead of a view button.
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.SalesOrderNoTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.SalesOrderNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.Main_EditSalesOrderButton, .WidthSizeType = SizeType.AutoSize, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Last row of the first column, ViewRows(14); the label and check box pair keeps the
            ' same 170 and Percent 100 sizing as the text box rows above.
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.IsAccrueToActivityDatesCheckBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.IsAccrueToActivityDatesCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Second column, also AutoSize 450 with 10 padding, but its labels use 110 instead of
            ' 170. Its row indexes restart at 0 because they belong to ViewColumns(1).
            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientPORefTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientPORefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.SageInvoiceNoTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.SageInvoiceNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The address row is declared with Height 146 against 29 for the other rows, so the
            ' full address field gets a much taller row than the single-line fields.
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 146})
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.FullAddressTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.FullAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' The only control not taken from _cfg.Fields: a new Separator is created on every
            ' call, so repeated calls place a fresh separator each time. It fills the row's width
            ' at Percent 100 with no label cell.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' The three price rows after the VAT rate row follow the same 110 label and Percent
            ' 100 field pattern, ending at ViewRows(7).
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.VATRateTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.VATRateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.TotalPriceExcVATTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.TotalPriceExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.TotalPriceVATTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.TotalPriceVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.TotalPriceIncVATTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.TotalPriceIncVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Third column, sized by Percent with 100 and holding one empty cell. It gives the
            ' layout a column that takes no fixed width beside the two 450 columns; it has no
            ' control in it.
            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(2).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' Footer section, AutoSize with Height 35. The list holds only the form section, so
            ' this one becomes sections(1).
            sections.Add(New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})
            sections(1).AddViewColumn(New Views.ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            ' The footer row starts with an empty default cell, then Cancel and Save. Each button
            ' is AutoSize 100 with 10 padding on the right, so they sit in that order after the
            ' empty cell.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell)
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Sets the panel's AutoScrollMinSize to 1150 by 447 and turns AutoScroll on. The 1150
            ' width is used by every tab panel in this class, while the height differs by tab.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the summary line tab: a 39-high AutoSize toolbar section over a Percent 100 grid
        ''' section. It has no footer, unlike the query, debit and credit tabs, so it has no Cancel
        ''' or Save buttons.
        ''' </summary>
        Private Function GetClientInvoiceSummaryLinePanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 39},
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' Toolbar column of width 200 holding the export button; the button cell itself is
            ' AutoSize 160 with 6 padding below it.
            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            ' A second toolbar column, Percent 100, holds one empty Percent 100 cell beside the
            ' button column. It is layout filler only; no control is placed in it.
            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The grid takes a Percent 100 row inside a Percent 100 column inside a Percent 100
            ' section, so all three levels are set to Percent 100.
            sections(1).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceSummaryLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Minimum scroll size 1150 by 229, smaller in height than the Main and File tabs.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the query tab with the same toolbar and grid sections as the summary line tab. It
        ''' adds an add button in place of export and a third section holding Cancel and Save.
        ''' </summary>
        Private Function GetClientInvoiceQueryPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 39},
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' Toolbar column: width 200, add button cell AutoSize 160, matching the button column
            ' of the other grid tabs.
            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceQuery_AddClientInvoiceQueryButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Empty Percent 100 filler cell in the second toolbar column, as on the summary line,
            ' debit and credit tabs.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            sections(1).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceQueryGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The footer is appended after the two sections created with the list, so it is
            ' sections(2). Indexing it as 1 here would instead add cells to the grid section.
            sections.Add(New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})
            sections(2).AddViewColumn(New Views.ViewColumn)
            sections(2).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            ' Empty leading cell, then Cancel and Save, in the same order and sizes as the Main
            ' tab footer.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell)
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceQueryCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceQuerySaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Minimum scroll size 1150 by 269; the debit and credit line tabs use the same 269, 40
            ' more than the summary line tab's 229.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 269), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the debit line tab with the same three sections, toolbar, grid and Cancel/Save
        ''' footer, as the query tab; only the controls taken from _cfg.Fields differ.
        ''' </summary>
        Private Function GetClientInvoiceDebitLinePanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 39},
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Add button for debit lines, AutoSize 160 with 6 padding below, in the toolbar's
            ' first column.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            sections(1).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The debit line grid fills the Percent 100 row of the second section.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceDebitLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Footer becomes sections(2) because the list started with two sections, the same
            ' indexing as the query tab.
            sections.Add(New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})
            sections(2).AddViewColumn(New Views.ViewColumn)
            sections(2).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell)
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceDebitLineCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceDebitLineSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Same 1150 by 269 minimum scroll size as the query tab.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 269), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the credit line tab, built the same way as the debit line tab but with the credit
        ''' line grid, add button and Cancel/Save buttons.
        ''' </summary>
        Private Function GetClientInvoiceCreditLinePanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 39},
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Add button for credit lines in the 200-wide toolbar column.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            sections(1).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' Credit line grid in the Percent 100 row of the second section.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceCreditLineGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Footer appended as sections(2), after the toolbar and grid sections created with the
            ' list.
            sections.Add(New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})
            sections(2).AddViewColumn(New Views.ViewColumn)
            sections(2).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell)
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceCreditLineCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceCreditLineSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Same 1150 by 269 minimum as the debit line tab.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 269), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the file tab: one section whose single column stacks four rows, the grid, an
        ''' empty spacer, a label and a list box, followed by a Cancel and Save footer.
        ''' </summary>
        Private Function GetClientInvoiceFilePanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' The grid row is Percent 100 while the three rows after it are AutoSize. The grid row
            ' is the only percent-sized row in this column.
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceFileGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Row 1 holds only an empty Percent 100 cell, declared with Height 29, which separates
            ' the grid from the list box label.
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' The label cell is AutoSize with width 205 and sits alone in its row, above the list
            ' box rather than beside it.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.FileListBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 205, .Padding = New Padding(0, 0, 0, 6)})
            ' The list box row is declared with Height 221, far taller than the 29 label rows,
            ' giving the list box a fixed-size block under its label.
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 221})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.FileListBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This list started with one section, so the footer becomes sections(1) here, not
            ' sections(2) as on the grid tabs with toolbars.
            sections.Add(New Views.ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 35})
            sections(1).AddViewColumn(New Views.ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell)
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceFileCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceFileSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Minimum scroll size 1150 by 447, the same as the Main and audit trail tabs.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the email tab as a single grid filling one Percent 100 section, column and row,
        ''' with no toolbar or footer.
        ''' </summary>
        Private Function GetClientInvoiceEmailPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceEmailGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Minimum scroll size 1150 by 200, the smallest height used; the nominal breakdown and
            ' journal tabs share it.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the nominal breakdown tab with the same grid-only layout as the email tab.
        ''' </summary>
        Private Function GetClientInvoiceNominalBreakdownPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' Only the grid control differs from the email and journal panels; sizes and padding
            ' are identical.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceNominalBreakdownGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the journal tab, the third grid-only panel, laid out the same as the email and
        ''' nominal breakdown tabs.
        ''' </summary>
        Private Function GetClientInvoiceJournalPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceJournalGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Same 1150 by 200 minimum as the other grid-only tabs.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the audit trail tab: a form column of eight label and text box rows, plus an
        ''' empty Percent 100 filler column beside it, with no footer buttons.
        ''' </summary>
        Private Function GetAuditTrailPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' The form column is AutoSize with width 460 and its labels use width 210, wider than
            ' the 170 and 110 used on the Main tab.
            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 460, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Label and field pairs follow the Main tab pattern, with a 210 label, a Percent 100
            ' field and 6 padding below, numbered ViewRows(0) to ViewRows(7).
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementConfirmedTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementConfirmedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementCancelledTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementCancelledTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementApprovedTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementApprovedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementApprovedContactNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.StatementApprovedContactNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ApprovalMethodNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ApprovalMethodNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The approval notes row is declared with Height 144 against 29 for the others, giving
            ' the notes field a taller block.
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 144})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ApprovalNotesTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ApprovalNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' After the tall notes row the pattern resumes at ViewRows(6) and ends at ViewRows(7);
            ' a new row must continue from 8.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceSentTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.InvoiceSentTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.LastUpdatedTextTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.LastUpdatedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Filler column sized by Percent with 100, holding one empty cell, like the Main tab's
            ' third column.
            sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' Minimum scroll size 1150 by 447, matching the Main and file tabs.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        End Function

    End Class
End Namespace
