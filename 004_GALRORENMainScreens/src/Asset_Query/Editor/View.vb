' Builds a screen as a tree of layout sections, columns, rows and cells, placing controls taken
' from the configuration's Fields. CreateScreen is the entry point. It makes a fixed-height header
' section holding a title and subtitle label, then a content section whose single cell holds the
' panel returned by GetMainPanel. GetMainPanel lays out the form body as label and text box pairs
' in fixed-height rows, followed by a footer with a separator and a Cancel button. The only state
' is the configuration passed to the constructor, which both methods read; no control is created
' here except the separator.
Imports RalnoRo

Namespace Asset_Query.Editor

    Public Class View

#Region " Fields "

        ''' <summary>
        ''' Source of every control placed in the layout except the separator; it is set once in the
        ''' constructor and read by both builder methods.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Stores the configuration without checking it, so a Nothing value only fails later, when
        ''' CreateScreen reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Methods "
        ''' <summary>
        ''' Returns the whole screen as a LayoutPanel made of two sections: a header 88 high and a
        ''' content section with no size set here. Each call builds a new layout tree, including a
        ''' fresh main panel from GetMainPanel, but places the same control instances from
        ''' _cfg.Fields.
        ''' </summary>
        Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel

            Dim sections As New List(Of WinForms.Layout.Views.ViewSection)
            With sections
                ' The header's contents fit inside its 88: two rows of 32 make 64, and the
                ' column's 10 top and 10 bottom padding bring that to 84, leaving 4 spare.
                .Add(New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            End With

            ' The header is addressed as sections(0), so it must stay the first item added to the
            ' list.
            With sections(0)
                .AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                               .Id = WinForms.Constants.View.HEADER_PANEL,
                               .BackColor = MAINFORMSV.ApplicationColor,
                               .ForeColor = MAINFORMSV.ForeColor,
                               .Padding = New Padding(10, 10, 10, 10)
                               })
            End With

            ' Rows are read back by index right after each AddViewRow, so ViewRows(0) and
            ' ViewRows(1) depend on this exact add order.
            With sections(0).ViewColumns(0)

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                .ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.AutoSize, .Width = 100})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                .ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.AutoSize, .Width = 100})

            End With

            ' The content section is added second and is reached as sections(1), which holds only
            ' while the header stays at index 0.
            sections.Add(New WinForms.Layout.Views.ViewSection)
            sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.Id = WinForms.Constants.View.CONTENT_PANEL})
            With sections(1).ViewColumns(0)
                ' This row receives its cell list directly in the initializer instead of through
                ' ViewRows(n).ViewCells.Add. GetMainPanel runs while the initializer is evaluated,
                ' so the body panel is built before the outer screen panel exists.
                .AddViewRow(New WinForms.Layout.Views.ViewRow With {
                            .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                 New WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                }
                           })
            End With

            ' SCREEN_PANEL names the outer panel, alongside HEADER_PANEL and CONTENT_PANEL on the
            ' two columns; these are the only Ids set in this layout.
            Dim mainScreen As New WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = WinForms.Constants.View.SCREEN_PANEL}

            Return mainScreen

        End Function

        ''' <summary>
        ''' Builds the body panel from a 426-high form section and a 55-high footer section. Nearly
        ''' every form row has the same shape: a label cell 255 wide, then an auto-sized text box
        ''' cell, both with 6 bottom padding. This keeps the text boxes lined up in one column.
        ''' </summary>
        Private Function GetMainPanel() As WinForms.Layout.Panels.Panel
            Dim sections As New List(Of WinForms.Layout.Views.ViewSection)
            With sections
                ' The height 426 matches the form exactly: 14 rows of 29 make 406, and the
                ' column's 10 top and 10 bottom padding bring it to 426. Adding a row means
                ' raising this value by 29 to keep the sum equal.
                .Add(New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 426})
            End With


            With sections(0)
                ' The fixed width of 550 bounds the column. Taking 20 for left and right padding
                ' and 255 for the label leaves 275 for the auto-sized text box in a two-cell row.
                .AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New Padding(10, 10, 10, 10)})
            End With

            With sections(0).ViewColumns(0)
                ' Each AddViewRow must come before the ViewRows(n) lines that use it, since n is
                ' the position the new row just took. Inserting a row anywhere here shifts every
                ' later index by one.
                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SearchTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SearchTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(2).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(2).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(3).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(3).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderNoTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(4).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(4).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(5).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ServiceContractFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(5).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ServiceContractFullNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(6).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ModelGroupNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(6).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ModelGroupNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(7).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetMatchTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(7).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetMatchTypeNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(8).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(8).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetStatusNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(9).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DispatchOrderNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(9).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DispatchOrderNoTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(10).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReturnReasonNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(10).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReturnReasonNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                ' Row 11 is the only row holding two label and text box pairs. The second label is
                ' 110 wide, with 15 left padding that separates it from the first text box.
                .ViewRows(11).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(11).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(11).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)})
                .ViewRows(11).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationStockLocationNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(12).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockHandlingUnitStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(12).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockHandlingUnitStockLocationNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                ' Row 13 ends with a 70-wide button placed after its text box, with 6 left padding
                ' between them.
                .ViewRows(13).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 255, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(13).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationFullNameTextBox, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(13).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_EditSalesOrderLine_StockLayerStockLocationIDButton, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(6, 0, 0, 6)})

            End With

            ' The footer height adds up the same way: a 5 row and a 40 row make 45, and the
            ' column's 10 bottom padding brings that to 55.
            sections.Add(New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            sections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' A new separator is created here and fills the 5-high row between the form and the
            ' button row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = New WinForms.Controls.Separators.Separator})

            sections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell takes the first position in the row, so the Cancel button added next
            ' becomes the second cell.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell)
            With sections(1).ViewColumns(0).ViewRows(1).ViewCells
                ' The button's 10 top padding sits inside the 40-high row.
                .Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            End With

            ' The two sections go into a plain Panel rather than a LayoutPanel, and CreateScreen
            ' places it as the only cell of the content section.
            Return New WinForms.Layout.Panels.Panel(sections)
        End Function

#End Region

    End Class

End Namespace
