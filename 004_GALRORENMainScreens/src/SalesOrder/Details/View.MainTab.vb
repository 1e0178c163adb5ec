' Lays out the main tab of the sales order details view as a tree of sections, columns, rows and
' cells from the RalnoRo layout library, then wraps that tree in a scrolling panel. Every control
' placed here comes ready-made from _cfg.Fields; this code only decides where each one sits and
' how much room it gets. The upper section holds two fixed 500-pixel field columns and a
' stretching filler column. A fixed 35-pixel strip below it holds the cancel and save buttons.
' Rows and columns are reached by position, so each one must be added before its cells are
' addressed by index.
Namespace SalesOrder.Details
Partial Public Class View

  ''' <summary>
  ''' Reads every control from _cfg.Fields at call time, so those controls must already exist before
  ''' this runs. Each call builds a fresh layout tree and panel around those same control objects.
  ''' </summary>
  Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    ' The first section is sized at 100 percent of the height, so it takes whatever the fixed
    ' 35-pixel button section added later leaves over.
    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
        New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100}
      }

    ' Left field column, fixed at 500 pixels with 10 pixels of padding on every side, so resizing
    ' the window never changes its width; the filler column added last takes up the slack instead.
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
                              {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)}
                             )

    ' Each field row is a fixed 29 pixels high. Cell padding of (0, 0, 0, 6) is left, top, right,
    ' bottom, so every cell keeps 6 pixels clear at its foot and its control gets 23 of the 29
    ' pixels.
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    ' The label sits in a fixed 160-pixel cell so all labels in this column line up, and the
    ' percent-sized control cell beside it takes the rest of the row's width.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderStatusNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderStatusNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    ' ViewRows(1) below is valid only because this AddViewRow comes first. Row indexes in this
    ' column run 0 to 14 in the order rows are added, so inserting a row in the middle means
    ' renumbering every later index by hand.
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderTypeNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderTypeNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderNoTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderNoTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OriginatorClientNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OriginatorClientNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.RepatriatedFromClientNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.RepatriatedFromClientNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OrderDateTimeTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OrderDateTimeTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    ' ViewRows(8) holds two label and control pairs side by side instead of one, giving four
    ' cells.
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsChargeableCheckBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsChargeableCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    ' The second label is narrower than the usual 160, at 110 pixels, and its 15 pixels of left
    ' padding set it apart from the checkbox before it.
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TransportCostTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New System.Windows.Forms.Padding(15, 0, 0, 6)})
    ' Both the checkbox cell and this cell are percent-sized at 100, so neither has a fixed width;
    ' only the two label cells in this row are fixed.
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TransportCostTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderLoadIDSelector_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderLoadIDSelector, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    ' ViewRows(9) packs the selector between the fixed label and two fixed button cells of 37 and
    ' 120 pixels, each with 6 pixels of left padding, so the selector is the only cell here that
    ' grows or shrinks.
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderLoadIDSelector_Button, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New System.Windows.Forms.Padding(6, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_EditSalesOrderLoadButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New System.Windows.Forms.Padding(6, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ScheduledCollectionDateTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ScheduledCollectionDateTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ExpectedPalletCountTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ExpectedPalletCountTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CollectionAddressIDComboBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CollectionAddressIDComboBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    ' Same pattern as ViewRows(9) but with a single 37-pixel button, so the combo box keeps the
    ' leftover width of the row.
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New System.Windows.Forms.Padding(6, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ScheduledDeliveryDateTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ScheduledDeliveryDateTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    ' ViewRows(14) is the fifteenth and last row of this column. Fifteen rows of 29 make 435
    ' pixels, more than the second column's total, so this column decides how tall the field
    ' section needs to be.
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ActualDeliveryDateTimeTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ActualDeliveryDateTimeTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    ' Right field column, also fixed at 500 pixels with the same 10-pixel padding, so its width
    ' stays the same when the window is resized.
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
                              {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)}
                             )

    ' This column reaches its rows through ViewColumns(1) and counts them again from 0,
    ' independent of the first column's indexes.
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.WeighbridgeTicketNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.WeighbridgeTicketNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UnloadedWeightTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UnloadedWeightTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DeliveryPalletCountTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DeliveryPalletCountTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsNonConformingCheckBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsNonConformingCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    ' ViewRows(3) adds an 80-pixel button after the checkbox, with the same 6-pixel left gap used
    ' by the buttons in the first column.
    sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_AddFileRefButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 80, .Padding = New System.Windows.Forms.Padding(6, 0, 0, 6)})

    ' The two notes rows are 145 pixels high instead of 29, which leaves 139 pixels above the
    ' bottom padding for a taller text box; the label cell shares that row height. With rows of
    ' 29, 29, 29, 29, 145 and 145, this column totals 406 pixels.
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 145})
    sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NonConformanceNotesTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NonConformanceNotesTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    ' Second 145-pixel notes row. Making either notes row taller could push this column past the
    ' first one's 435 pixels, and it would then set the needed height.
    sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 145})
    sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OrderNotesTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.OrderNotesTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

    ' Filler column at 100 percent width, which takes all the width left after the two fixed
    ' 500-pixel columns; its padding matches theirs.
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With
                              {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)}
                             )

    ' One row filling the whole height, holding one cell with no control. The column exists only
    ' to absorb extra width so that the two field columns keep their fixed 500 pixels.
    sections(0).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
    sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})



    ' Second section, a fixed 35-pixel strip for the buttons, so it keeps its height while the
    ' percent-sized first section takes the rest.
    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 35})

    ' The strip's single column is created with no size or padding settings, leaving the library's
    ' defaults.
    sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)

    ' The 30-pixel row leaves 5 of the section's 35 pixels unused.
    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 30})
    ' A leading cell with no control and no size settings, placed ahead of the two buttons in cell
    ' order.
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
    ' Cancel comes before save in cell order. Each button cell is 100 pixels wide with 10 pixels
    ' of right padding, which separates the two buttons and keeps save clear of the row's right
    ' edge.
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)})
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)})

    ' The panel is built only after every section, column, row and cell has been added to the
    ' list.
    Dim mainPanel As New RalnoRo.WinForms.Layout.Panels.Panel(sections)

    ' Below 1150 by 490 the panel scrolls instead of squeezing its contents. The width covers the
    ' two 500-wide columns plus 150 for the stretching column. The height covers fifteen 29-pixel
    ' rows plus 20 of padding and the 35-pixel button strip. If a column is widened or rows are
    ' added, this size has to grow with them, or the extra content will be squeezed instead of
    ' scrolled to.
    mainPanel.AutoScrollMinSize = New System.Drawing.Size(1150, 490)
    ' Turns on scrolling, so the minimum size set above produces scroll bars whenever the panel is
    ' smaller than 1150 by 490.
    mainPanel.AutoScroll = True

    ' The caller receives the finished panel and decides where it goes; nothing here attaches it
    ' to a form or tab.
    Return mainPanel

  End Function

End Class
End Namespace
