' Lays out the check-in editor screen for a sales order line. It does this by placing controls
' that the supplied configuration already holds into the RalnoRo layout model of sections,
' columns, rows and cells. The constructor keeps the configuration, and CreateScreen, the only
' public entry, builds a fixed-height header section and a content section. The content section's
' single cell holds the panel returned by GetMainPanel. GetMainPanel arranges the field controls
' in two fixed-width columns of 29-pixel rows, above a footer with Cancel and Save buttons. Every
' section, column and row is reached by position right after it is added, so the order of the Add
' calls defines each index used.
Namespace SalesOrderLine_CheckIn.Editor
    ''' <summary>
    ''' Creates no field controls of its own, only Separator instances. Every label, box and button
    ''' comes from _cfg.Fields, so renaming or removing a member there has to be matched here.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Set once in the constructor and read by both layout methods. ReadOnly prevents it from
        ''' being replaced after construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' A Nothing config is not rejected here. It fails later, with a NullReferenceException at
        ''' the first _cfg.Fields read inside CreateScreen.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Builds a fresh list of sections and calls GetMainPanel again on each call. Repeated
        ''' calls therefore yield separate layout objects, each of which reads its controls from
        ''' _cfg.Fields anew.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Index 0 is the header and index 1 the content. The With block and the later
            ' screenSection(1) lookups depend on this add order.
            Dim screenSection As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

	        ' The header height is fixed at 88. Its two 32-pixel rows plus the column's 10 pixels
	        ' of top and bottom padding come to 84, leaving 4 pixels to spare.
	        screenSection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})
            With screenSection(0)
                ' The header column carries the HEADER_PANEL id and takes its colours from
                ' ApplicationColor and MAINFORMSV.ForeColor. Padding arguments follow the Windows
                ' Forms order of left, top, right, bottom.
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
                ' Each AddViewRow is followed at once by a ViewRows lookup with the next index, so
                ' the title lands in row 0 and the subtitle in row 1.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
                ' Width 100 with SizeType.Percent is a 100 percent share, not 100 pixels; the
                ' title is the only cell in its row.
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            End With

            ' Unlike the header, this section is given no height size type or height. Its sizing
            ' is left to whatever a new ViewSection starts with.
            screenSection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection) '********************* Main Panel
	        ' The content column is tagged CONTENT_PANEL, parallel to HEADER_PANEL on the header
	        ' column and SCREEN_PANEL on the returned panel.
	        screenSection(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The entire main panel sits in one cell of one row. The padding insets it 5 pixels on
            ' the left and right and leaves the top and bottom at 0.
            screenSection(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            ' The outer panel is built from both sections in list order and tagged with
            ' SCREEN_PANEL.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(screenSection) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function
        ''' <summary>
        ''' Returns a Panel rather than the LayoutPanel that CreateScreen returns. It is made of two
        ''' sections, the field grid at index 0 and the footer at index 1.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel '**********************Main Panel

            Dim Panel1Section As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            ' 426 equals the left column's 14 rows of 29 (406) plus its 10-pixel top and bottom
            ' padding. The right column's 13 rows come to 377 + 20 = 397, so the left column is
            ' the one that fills this height. Adding a left-column row would call for 29 more
            ' here.
            Panel1Section.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 426})

            ' Inside this With, the unqualified .AddViewColumn and .ViewColumns calls act on
            ' Panel1Section(0), the field grid.
            With Panel1Section(0)
                ' The left column is 600 pixels wide, leaving 580 inside its 10-pixel side
                ' padding. Most rows pair a 180-pixel label with a percent-width field, each with
                ' 6 pixels of bottom padding inside a 29-pixel row.
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
                ' The row must be added before ViewRows(0) is read; swapping the two would index a
                ' row that does not exist yet.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                ' The asset serial box is fixed at 150 pixels instead of taking the percent share,
                ' so it can be followed by a second field on the same row.
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
                ' This spacer cell has no control and only a 5-pixel width, which keeps the serial
                ' box and the match type box apart.
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 5})
                ' The match type box is the only percent cell in row 0. The fixed cells before it
                ' sum to 180 + 150 + 5 = 335 of the 580 available.
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetMatchTypeNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                ' Rows 1 through 13 are numbered in the order they are added. Inserting a row in
                ' between means renumbering every later ViewRows(n) in this column.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                ' From here on, each field row has one fixed 180-pixel label and one percent cell.
                ' Combo boxes and text boxes are sized the same way.
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetModelIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetModelIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ModelGroupNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ModelGroupNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufacturerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufacturerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufactureYearComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufactureYearComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ServiceContractFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ServiceContractFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' Row 7 is the widest row in the left column, with five cells.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                ' The photo check box label keeps the usual 180-pixel width so its row lines up
                ' with the rows above and below.
                .ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HasCheckInPhotoCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                ' The photo check box is the percent cell here. It shares the row with three
                ' buttons whose fixed widths, 90 + 60 + 60 plus the label's 180, total 390 of 580.
                .ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HasCheckInPhotoCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                ' Each photo button has 6 pixels of left padding, which spaces it from the cell
                ' before it. The Add button is 90 wide against 60 for Clear and View.
                .ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_AddPhotoButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 90, .Padding = New Padding(6, 0, 0, 6)})
                .ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_ClearPhotoButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Padding(6, 0, 0, 6)})
                .ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_ViewPhotoButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Padding(6, 0, 0, 6)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ModuleSerialNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ModuleSerialNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufacturerSerialNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufacturerSerialNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' Rows 11 and 12 place two client combo boxes one after the other, each with its
                ' own label.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BadgeClientIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BadgeClientIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LabelClientIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LabelClientIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' Row 13 is the fourteenth and last row of the left column, the one that fixes the
                ' 426-pixel section height.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReturnReasonNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReturnReasonNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' The right column is 500 wide, leaving 480 inside its padding. ViewColumns(1)
                ' exists only after this call, and its rows are numbered again from 0.
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NoOfCapsTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NoOfCapsTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' Rows 1 to 4 hold the combo boxes whose names end in YNAnswerIDComboBox, laid out
                ' exactly like the left column's field rows.
                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReverseRepairYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReverseRepairYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.RepairAtCheckInYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.RepairAtCheckInYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CleanAtCheckInYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CleanAtCheckInYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SIMRecoveredYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SIMRecoveredYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' Row 5 is the last plain label-and-field row before the separator block.
                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SIMIMEINoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SIMIMEINoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                ' Rows 6 and 8 hold only a new Separator at full width. They still count as rows,
                ' so they shift the index of every row after them.
                .ViewColumns(1).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                ' Row 7 sits between the two separators. It places the DuplicateText label first,
                ' then the IsDuplicateCheckIn check box at a fixed 30 pixels.
                .ViewColumns(1).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DuplicateTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsDuplicateCheckInCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30, .Padding = New Padding(0, 0, 0, 6)})
                ' The DuplicateText box comes after the check box and is the row's only percent
                ' cell. The fixed cells before it use 180 + 30 = 210 of 480.
                .ViewColumns(1).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DuplicateTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' Rows 9 and 10 show the two suggested stock location names, each on its own line.
                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SuggestedStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SuggestedStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                ' Row 11 starts a stock cage block that runs across two rows.
                .ViewColumns(1).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LayerCountTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns(1).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LayerCountTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                ' The AddStockCage button is fixed at 160 pixels beside the percent-width layer
                ' count box. Together with the 180 label, the fixed cells take 340 of 480.
                .ViewColumns(1).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_AddStockCageButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(6, 0, 0, 6)})

                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewColumns(1).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.StockCageStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                ' Row 12 holds two name boxes side by side, and the cage name box is the percent
                ' cell.
                .ViewColumns(1).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.StockCageStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                ' The layer label is only 65 pixels wide, with 15 pixels of left padding to
                ' separate it from the cage name box. The fixed widths in this row come to 180 +
                ' 65 + 50 = 295 of 480.
                .ViewColumns(1).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.StockLayerStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 65, .Padding = New Padding(15, 0, 0, 6)})
                ' The layer name box is fixed at 50 pixels, so it does not compete with the cage
                ' name box for the percent share.
                .ViewColumns(1).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.StockLayerStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})

            End With

            ' The footer height of 55 equals its 5-pixel separator row plus its 40-pixel button
            ' row, plus the column's 10-pixel bottom padding.
            Panel1Section.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55}) '***PANEL 2 TOP (FOOTER)
            ' Padding(5, 0, 5, 10) gives 5 pixels on each side, none on top and 10 at the bottom.
            Panel1Section(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
	        Panel1Section(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
            ' The separator cell is given no width or size type, unlike the separators in the
            ' right column.
            Panel1Section(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
            Panel1Section(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40}) '40
            ' This cell has no control and no size and sits ahead of the buttons. Cancel and Save
            ' follow it in that order.
            Panel1Section(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
            ' Cancel's 10-pixel right padding keeps it apart from Save. Both buttons get 10 pixels
            ' of top padding inside the 40-pixel row.
            Panel1Section(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})

            ' Save is the last cell of the footer row and has no right padding.
            Panel1Section(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' The two sections become the panel that CreateScreen places in the single content
            ' cell.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(Panel1Section)
        End Function
    End Class
End Namespace
