' Builds the layout tree for an editor screen out of nested sections, columns, rows and cells,
' then wraps it in panels from the RalnoRo layout library. CreateScreen makes the outer screen: a
' fixed-height coloured header holding a title and a subtitle, followed by a content section. That
' content section holds the panel returned by GetMainPanel, which lays out ten label and input
' pairs and then a footer with a separator and a cancel button. Every control placed, apart from
' the separator and one empty cell, is read from the Fields of the configuration passed to the
' constructor. That configuration is the only state the class keeps.
Imports GALROREN.Main.Constants.View
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace InvoiceLineType.Editor


    Public Class View


#Region "Construstor"
        ''' <summary>
        ''' Source of every field control and label placed on the screen. It is read only when
        ''' CreateScreen runs, so the Fields it exposes must be ready before that call.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stores the configuration without checking it. A Nothing config is not rejected here; the
        ''' failure only shows up later, when CreateScreen reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region


#Region "Public Methods"
        ''' <summary>
        ''' Assembles the whole screen and returns it as a LayoutPanel whose Id is SCREEN_PANEL.
        ''' GetMainPanel is called once per call, so each returned screen gets a newly built main
        ''' panel, but the field controls inside it are the same instances held by _cfg.Fields.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Sections, columns and rows are all reached below by position, such as vsections(0)
            ' or ViewRows(1). Each Add must therefore happen before the index that refers to it,
            ' and inserting an element earlier shifts every later index.
            Dim vsections As New List(Of ViewSection)

            ' The header is 88 pixels high. Its column padding takes 10 at the top and 10 at the
            ' bottom, leaving 68, and the two 32-pixel rows below use 64 of those 68.
            vsections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            ' The header column takes its colours from MAINFORMSV, so the title and subtitle sit
            ' on the application colour. Its Id is the library's HEADER_PANEL constant.
            vsections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                            .BackColor = MAINFORMSV.ApplicationColor,
                                                            .ForeColor = MAINFORMSV.ForeColor,
                                                            .Padding = New Padding(10, 10, 10, 10)
                                                            })

            ' First header row: the title label fills the full width of the row, set as 100
            ' percent.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            vsections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100
                                                                                     })

            ' Second header row, reached as ViewRows(1) because it is the second row added to this
            ' column.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            vsections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                                      .WidthSizeType = SizeType.Percent,
                                                                                      .Width = 100
                                                                                      })

            ' The content section is given no height settings, unlike the header, so its size is
            ' left to whatever ViewSection uses by default.
            vsections.Add(New ViewSection)
            ' Identified by the library's CONTENT_PANEL constant, in the same way the header
            ' column uses HEADER_PANEL.
            vsections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The row and its cell list are built inline in one step rather than through
            ' AddViewRow. The single cell holds the panel from GetMainPanel with 5 pixels of
            ' padding on the left and right.
            vsections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})


            ' Section 0, the header, and section 1, the content, are handed to LayoutPanel in that
            ' order. Nothing is passed as the second constructor argument.
            Return New LayoutPanel(vsections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function
#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Builds the form body as a plain Panel made of two sections: the field grid and a footer.
        ''' Like CreateScreen, it keeps nothing between calls.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' A local list separate from the one in CreateScreen, so the indices 0 and 1 below
            ' refer only to this panel's sections.
            Dim vsections As New List(Of ViewSection)

            ' The 426-pixel height is the sum of its rows plus padding. Nine rows of 29 make 261,
            ' the description row adds 145 for 406, and the column's 10-pixel top and bottom
            ' padding bring it to 426. Changing any row height without changing this value breaks
            ' the sum.
            vsections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 426})

            ' A fixed 650-pixel column with 10 pixels of padding on each side, which leaves 630
            ' pixels of inner width for each label and input pair.
            vsections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute,
                                                            .Width = 650,
                                                            .Padding = New Padding(10, 10, 10, 10)
                                                            })

            ' Each field row from here on follows the same pattern. It is 29 pixels high and holds
            ' a label cell fixed at 190 pixels and an input cell sized at 100 percent. Both cells
            ' have 6 pixels of bottom padding, which leaves 23 pixels for the control.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The label is added before its input, so it sits first in the row's cell list.
            vsections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceTypeNameTextBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceTypeNameTextBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })

            ' Second field row, ViewRows(1). Each new row's index must equal the number of rows
            ' already added to this column.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vsections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeNameTextBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeNameTextBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })

            ' Third field row, ViewRows(2), with the same label and input sizing as the rows
            ' above.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vsections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceLineFormatNameTextBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceLineFormatNameTextBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })

            ' Fourth field row, ViewRows(3).
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vsections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoicePriceBasisNameTextBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoicePriceBasisNameTextBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })


            ' Fifth field row, ViewRows(4), pairing PriceDescTextBox with its label.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vsections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PriceDescTextBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PriceDescTextBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })


            ' Check box rows use the same fixed-label and percent-input sizing as the text box
            ' rows. The check box's cell therefore also spans the rest of the row width.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vsections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsInvoiceToManufacturerClientCheckBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsInvoiceToManufacturerClientCheckBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })


            ' Seventh row, ViewRows(6), another check box pair.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vsections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsPriceByAssetTypeCheckBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsPriceByAssetTypeCheckBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })


            ' Eighth row, ViewRows(7), the last check box pair.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vsections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAllowNegativePriceCheckBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAllowNegativePriceCheckBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })


            ' The only row taller than 29 pixels. At 145 pixels, less the 6-pixel bottom padding,
            ' it leaves 139 for InternalDescTextBox, and its label cell gets the same height.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})
            vsections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InternalDescTextBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InternalDescTextBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })


            ' Tenth and last field row, ViewRows(9). Adding an eleventh row would also need the
            ' section height of 426 raised to match.
            vsections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            vsections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NominalCodeTextBox_Label,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 190,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                     })
            vsections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NominalCodeTextBox,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                                    })

            ' The footer is 55 pixels high. Its column padding takes 0 at the top and 10 at the
            ' bottom, leaving 45, which exactly fits the 5-pixel separator row plus the 40-pixel
            ' button row.
            vsections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            vsections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            ' A thin 5-pixel row whose only cell holds a Separator created here rather than taken
            ' from the configuration.
            vsections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            vsections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})

            ' The button row is 40 pixels high. The cancel button's 10-pixel top padding leaves 30
            ' pixels for the button.
            vsections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no control and no size settings comes first in the row, so the
            ' cancel button is the row's second cell. The empty cell's width is left to ViewCell
            ' defaults.
            vsections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' The cancel button has a fixed width of 100 pixels.
            vsections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 10, 0, 0)
                                                                                    })
            ' The field grid section and the footer section are passed in that order. Nothing is
            ' given for both remaining constructor arguments.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(vsections, Nothing, Nothing)

        End Function
#End Region

    End Class

End Namespace
