' Builds the layout tree for an editor screen out of ViewSection, ViewColumn, ViewRow and ViewCell
' objects. The screen has a fixed-height header with a title and a subtitle label above a content
' area that holds the main panel. Every input control comes from the Configuration passed to the
' constructor, and this class only decides where each control sits and how it is sized.
' CreateScreen builds the outer frame and calls GetMainPanel for the inner form. GetMainPanel lays
' out two side-by-side columns of label/field rows, then a footer with Cancel and Save buttons.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Namespace SalesOrderLine_DispatchOrderProcessing.Editor
  Public Class View
    ''' <summary>
    ''' The only state the class holds, set once in the constructor. All labels, text boxes and
    ''' buttons placed below are read from its Fields member.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration and builds nothing. A null config is accepted here and only
    ''' fails when CreateScreen first reads _cfg.Fields.
    ''' </summary>
    Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Each call builds a fresh two-section layout and a fresh main panel through GetMainPanel. The
    ''' controls placed in it are whatever _cfg.Fields returns at that moment.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
      ' Section 0 is the header. Its 88-pixel height fits two 32-pixel rows plus the column's
      ' 10-pixel top and bottom padding: 32 + 32 + 10 + 10 = 84, leaving 4 spare pixels.
      Dim _screen As New List(Of ViewSection) From {
          New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88}
      }

      ' Header colours come from MAINFORMSV rather than being fixed here. The column is tagged
      ' with the HEADER_PANEL constant from RalnoRo.WinForms.Constants.View.
      _screen(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      ' The later ViewRows(0) and ViewRows(1) lookups depend on the rows being added in this
      ' order, one AddViewRow before each indexed access.
      _screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
      ' The title label spans the full row width as a single Percent 100 cell.
      _screen(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
      _screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
      _screen(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})


      ' The content section has no height type or height set, so its sizing comes from
      ' ViewSection's defaults rather than a fixed pixel value.
      _screen.Add(New ViewSection())

      ' Tagged with the CONTENT_PANEL constant, as the header column is tagged with HEADER_PANEL.
      _screen(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      ' The row is created with its cell list already filled instead of adding cells afterwards.
      ' Its one cell is the whole main panel, with 5 pixels of horizontal padding on each side.
      _screen(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                                                 New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                                                }})


      ' The finished screen is tagged with SCREEN_PANEL, so all three Ids in this method come from
      ' the same constants class.
      Return New LayoutPanel(_screen) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    '===================='
    ' 328.10. MAIN PANEL '
    '===================='
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
      ' Section 0 holds the two form columns. Its 426-pixel height matches column 0 exactly: 14
      ' rows of 29 pixels is 406, plus 10 pixels of top and bottom padding, gives 426. Adding or
      ' removing a row in column 0 needs this height changed by 29 to keep the fit.
      Dim _panelSections As New List(Of ViewSection) From {
        New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 426}
        }

      ' The first column is 500 pixels wide with 10 pixels of padding on every side, leaving 480
      ' pixels for its cells.
      _panelSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

      ' Every row in this column follows one pattern. AddViewRow appends a 29-pixel row, and the
      ' next line reads that row back by index. Inserting a row in the middle means renumbering
      ' every ViewRows(n) below it, or cells will land in the wrong row.
      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      ' Labels get a fixed 185-pixel cell while the matching field takes the Percent 100 share of
      ' what remains. The 6-pixel bottom padding leaves 23 pixels of the 29-pixel row for the
      ' control itself.
      _panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkflowTypeNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkflowTypeNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' Rows 2 to 10 repeat the label-and-field pattern. Only the controls taken from _cfg.Fields
      ' differ from row to row.
      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OwnerClientNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OwnerClientNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetTypeNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetTypeNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetModelNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetModelNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ModelGroupNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ModelGroupNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


      ' Row 7 keeps the same 185-pixel label width as the rows above, so all field columns in this
      ' column start at the same x position.
      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceContractFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceContractFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


      ' Row 10 is the last of the read-out rows before the separator.
      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ReturnReasonNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ReturnReasonNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' Row 11 holds no field. It is a full-width separator created here rather than taken from
      ' the configuration, and it still uses up 29 pixels of the section height.
      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      ' Rows 12 and 13 come after the separator and so form a second group within the same column.
      _panelSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchOrderNoTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchOrderNoTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' Row 13 is the fourteenth and last row of column 0, which brings its total height to
      ' exactly the 426-pixel section height.
      _panelSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentStockCageStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentStockCageStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      '=============================================='
      ' 328.10.2 SECONDARY PANEL : StockLocationform '
      '=============================================='
      _panelSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

      ' ViewColumns(1) only exists because of the AddViewColumn call just above, which adds a
      ' second 500-pixel column beside the first. Its labels are 225 pixels wide, not 185, so its
      ' fields start further right than in column 0.
      _panelSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 225, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' Column 1 ends up with six 29-pixel rows, 174 pixels in all, well short of the 426-pixel
      ' section. The space below its last row stays empty.
      _panelSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentStockLocationFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 225, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentStockLocationFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 225, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      _panelSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 225, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' This row holds three cells. Assuming the Percent cell takes what the fixed cells leave,
      ' the text box gets about 480 − 225 − 180 = 75 pixels.
      _panelSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LayerCountTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 225, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LayerCountTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' The add button sits in the same row as the layer count. Its 6-pixel left padding keeps it
      ' apart from the text box before it.
      _panelSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_AddStockLocationButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Padding(6, 0, 0, 6)})

      ' This row holds four cells: a 225-pixel label, a Percent field, a 65-pixel label with 15
      ' pixels of left padding, and a 50-pixel text box. If the fixed cells are taken first, the
      ' Percent field gets about 480 − 225 − 65 − 50 = 140 pixels.
      _panelSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      _panelSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NewParentStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 225, .Padding = New Padding(0, 0, 0, 6)})
      _panelSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NewParentStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' The 15-pixel left padding on this short label separates the second label/field pair from
      ' the first within the same row.
      _panelSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NewLayerStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 65, .Padding = New Padding(15, 0, 0, 6)})
      _panelSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NewLayerStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})


      '================='
      ' 328.10.BUTTONS  '
      '================='
      _panelSections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})

      ' Section index 1 is the footer. Its 55-pixel height equals the 5-pixel separator row plus
      ' the 40-pixel button row plus this column's 10-pixel bottom padding.
      _panelSections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
      ' A thin 5-pixel row, so the separator draws as a line above the buttons and not as a full
      ' form row.
      _panelSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
      _panelSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

      _panelSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
      ' This empty cell has no control and no width settings. It comes before the buttons, so the
      ' two fixed 100-pixel buttons are placed after whatever space it takes.
      _panelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
      ' Cancel is added before Save, so it sits to the left. Its 10-pixel right padding is the gap
      ' between the two buttons, and both buttons get 10 pixels of top padding inside the 40-pixel
      ' row.
      _panelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      _panelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      ' Returns the two sections as one Panel, which CreateScreen places as the single cell of the
      ' content section.
      Return New RalnoRo.WinForms.Layout.Panels.Panel(_panelSections)
    End Function
  End Class

End Namespace
