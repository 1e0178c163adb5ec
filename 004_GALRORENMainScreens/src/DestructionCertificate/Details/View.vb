' Builds the layout for a destruction certificate details screen from controls supplied by a
' Configuration object. CreateScreen assembles a fixed-height header holding title labels and a
' row of command buttons, then a content section whose only cell is the tab dock. Before placing
' that dock, it calls GetMainPanel, which lays out the labelled detail fields and the Cancel and
' Save buttons, and registers that panel as the "Main" tab. Initialise then selects that same
' "Main" tab. Every layout step reaches rows, columns and cells by index, so each index depends on
' the order of the Add calls before it.
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace DestructionCertificate.Details
    ''' <summary>
    ''' Only arranges controls into sections, columns, rows and cells; every control it places is
    ''' taken from _cfg.Fields, so this class decides position and size but creates none of them.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Read by all three methods: every placed control and the tab set that receives the main
        ''' panel are reached through its Fields property. Assigned once in the constructor and
        ''' read-only afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without checking it; a Nothing value would only show up later,
        ''' as a NullReferenceException when Initialise or CreateScreen go through _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab by the literal name "Main", the same string CreateScreen passes to
        ''' AddTabToTabDock, so the two strings must stay equal. That tab is registered by
        ''' CreateScreen, so calling this first relies on how SelectTab treats a name not yet added.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Returns a new LayoutPanel with two sections: a fixed header and a main section holding
        ''' the tab dock. Because it also calls GetMainPanel and AddTabToTabDock on the same tab
        ''' set, a second call would register another "Main" tab on that dock; the result of that
        ''' depends on the tab set.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' Sections are read back by position: index 0 is the header added next, and index 1 is
            ' the content section added after the command row.
            Dim sections As List(Of ViewSection) = New List(Of ViewSection)

            ' ***** SECTIONS *****
            ' Section 1
            '   * * PAGE HEADER * *
            sections.Add(New ViewSection With {
                         .HeightSizeType = Windows.Forms.SizeType.Absolute,
                         .Height = 118
                         })

            ' Section 1 - Column 1
            '   - Page Header
            sections(0).AddViewColumn(New ViewColumn With {
                                      .Id = HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' Section 1 - Column 1 - Row 1
            '   - Page Header Title
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 32
                                                  })
            ' The header's three rows total 32 + 32 + 29 = 93 pixels; with the column's 10-pixel
            ' top and bottom padding that makes 113, inside the section's absolute 118. A taller
            ' or extra row needs the section height raised with it. The title takes the percent
            ' width left beside the 300-pixel cell that follows.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100
                                                                 })
            ' Fixed at 300 pixels and added after the title, so the user information sits second
            ' in the row at a constant width while the title absorbs any change in width.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 300
                                                                 })

            ' Section 1 - Column 1 - Row 2
            '   - Page Sub Header Title
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 32
                                                  })
            ' Row index 1 exists because this is the second AddViewRow on the header column; the
            ' subtitle is that row's only cell and takes its full width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100
                                                                 })

            ' Section 1 - Column 1 - Row 3
            '   - Commands
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })

            ' Row index 2 is the 29-pixel command row, and buttons appear in the order they are
            ' added. Each has a fixed width and Padding(0, 0, 10, 0), which in left, top, right,
            ' bottom order leaves a 10-pixel gap on its right. The five widths add up to 160 + 226
            ' + 160 + 240 + 220 = 1006 pixels.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.DestructionCertificate_SignButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 160,
                                                                 .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' Every button cell must be added through ViewRows(2); any other index would put it in
            ' one of the title rows instead.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ViewCertificateFileRefButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 226,
                                                                 .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' Third cell in the row; its 160-pixel width matches the sign button's.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ViewAssetFileRefButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 160,
                                                                 .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' The two export buttons are the widest cells in the row, at 240 and 220 pixels.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ExportDestructionCertificateButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 240,
                                                                 .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' Last button; its 10-pixel right padding also keeps a gap before the empty cell that
            ' follows.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ExportAssetsDestroyedButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 220,
                                                                 .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' A cell with no control and no size settings ends the row after the five buttons; its
            ' width comes from ViewCell's defaults, not from this code.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
            ' Section 2
            '   * * PAGE MAIN * *
            sections.Add(New ViewSection)


            ' Unlike the header's absolute 118, the content section sets no height, so its size
            ' comes from ViewSection's defaults. Its single column is tagged CONTENT_PANEL.
            sections(1).AddViewColumn(New ViewColumn With {
                                      .Id = CONTENT_PANEL
                                      })

            ' Builds the main panel and registers it under "Main" before the tab dock is placed
            ' below, so the dock already holds that tab when it is put into the layout.
            ' GetMainPanel runs once per CreateScreen call.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())

            ' The row is added with its cell list already filled through the ViewCells
            ' initializer, instead of a later ViewCells.Add as elsewhere. Neither the row nor the
            ' cell sets a size, so the dock is sized by defaults.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .ViewCells = New List(Of ViewCell) From
                                                                      {
                                                                      New ViewCell With
                                                                          {
                                                                          .Control = _cfg.Fields.Tabs.TabDock
                                                                          }
                                                                      }
                                                  })

            ' Wraps both sections in the screen-level panel. HEADER_PANEL, CONTENT_PANEL and
            ' SCREEN_PANEL come from the imported Constants.View namespace.
            Return New LayoutPanel(sections) With {
                .Id = SCREEN_PANEL
                }
        End Function
        ''' <summary>
        ''' Builds the panel shown on the "Main" tab. It has one section holding a 500-pixel column
        ''' of eleven label and text box pairs plus a right column with one empty cell, and a
        ''' 35-pixel section with Cancel and Save. Private, and called only from CreateScreen, which
        ''' registers the result as a tab.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' Creates and returns the Main Panel

            Dim sections As List(Of ViewSection) = New List(Of ViewSection)

            ' Section 1
            '   * * BASIC DETAILS * * 
            sections.Add(New ViewSection With {
                         .HeightSizeType = Windows.Forms.SizeType.Percent,
                         .Height = 100
                         })

            ' Section 1 - Column 1
            '   - Basic Details Panel
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                      .Width = 500,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' Section 1 - Column 1 - Row 1
            '   - Certificate No
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' Every field row follows this pattern: a label at a fixed 150 pixels, then its text
            ' box at 100 percent, filling what the 500-pixel column has left. Both cells use
            ' Padding(0, 0, 0, 6), a 6-pixel bottom gap inside the 29-pixel row, which leaves 23
            ' pixels of height for the control.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.CertificateNoTextTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The text box must use the same ViewRows index as its label. Indexes 0 to 10 follow
            ' the order of the eleven AddViewRow calls, so inserting a row shifts every index
            ' after it.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.CertificateNoTextTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 2
            '   - Client
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' Second row, index 1; rows stack in insertion order, so the client name appears
            ' directly under the certificate number.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ConsignmentClientNameTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ConsignmentClientNameTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 3
            '   - Asset Type
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.AssetTypeNameTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.AssetTypeNameTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 4
            '   - EWC Code
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' Fourth row, index 3; the three 29-pixel rows before it take 87 pixels in all.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.EWCCodeTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.EWCCodeTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 5
            '   - Destroyed Date
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' Fifth row, index 4. The destroyed date uses the same text box cell as the other
            ' fields, so the layout gives it no extra width or height.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.DestroyedDateTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.DestroyedDateTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 6
            '   - WEEE Contact Name
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.WEEEContactNameTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.WEEEContactNameTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 7
            '   - WEEE Contact Position
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.WEEEContactPositionTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.WEEEContactPositionTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 8
            '   - Asset Qty
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' Eighth row, index 7; the quantity field keeps the shared 150-pixel label and
            ' percent-width text box pattern.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.AssetQtyTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.AssetQtyTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 9
            '   - Weight
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.WeightTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.WeightTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 10
            '   - Signed Text
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' Tenth row, index 9. The signed text gets the same 29-pixel row as every other field,
            ' so a longer value gets no extra room from this layout.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SignedTextTextBox_Label,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 150,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SignedTextTextBox,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Section 1 - Column 1 - Row 11
            '   - Status
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' Last field row, index 10. The eleven rows add up to 11 × 29 = 319 pixels, plus 20
            ' for the column's top and bottom padding, 339 in all. The enclosing section is sized
            ' at 100 percent rather than fixed, so that total is not enforced here.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
                                                                  .Control = _cfg.Fields.DestructionCertificateStatusNameTextBox_Label,
                                                                  .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                  .Width = 150,
                                                                  .Padding = New Padding(0, 0, 0, 6)
                                                                  })
            ' A percent width of 100 here, as on every text box cell, means the box fills whatever
            ' the label's fixed 150 pixels leave in its row.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
                                                                  .Control = _cfg.Fields.DestructionCertificateStatusNameTextBox,
                                                                  .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)
                                                                  })

            ' Section 1 - Column 2
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = Windows.Forms.SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' Section 1 - Column 2 - Row 1
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Percent,
                                                  .Height = 100
                                                  })

            ' Column index 1 takes 100 percent of the width beside the 500-pixel column. It holds
            ' one cell with no control, so that space stays empty; its single row is also 100
            ' percent high.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With
            {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
                })

            ' Section 2
            '  - Buttons
            sections.Add(New ViewSection With {
                         .HeightSizeType = Windows.Forms.SizeType.Absolute,
                         .Height = 35
                         })


            ' Section 2 - Column 1
            sections(1).AddViewColumn(New ViewColumn())

            ' Section 2 - Column 1 - Row 1
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' A cell with no control or size settings is added first, so the Cancel and Save cells
            ' after it land second and third in the row, as the comments below note.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

            ' Section 2 - Column 1 - Row 1 - Cells 2 (Added in position 1)
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With
            {
                .Control = _cfg.Fields.MainCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
                })

            ' Section 2 - Column 1 - Row 1 - Cells 3 (Added in position 2)
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With
            {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
                })

            ' The panel scrolls, with a minimum scroll area of 1150 by 447. For comparison, the
            ' fixed content measured in this method is the 500-pixel details column with 20 pixels
            ' of side padding, plus a height of 339 pixels for the field column and 35 for the
            ' button section, 374 in all.
            Return New Panel(sections) With
            {
                .AutoScrollMinSize = New Drawing.Size(1150, 447),
                .AutoScroll = True
            }
        End Function
    End Class
End Namespace
