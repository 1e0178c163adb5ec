' Builds the layout of a stock cage details screen as nested sections, columns, rows and cells,
' each cell holding a control taken from the configuration's Fields. CreateScreen makes a
' fixed-height header with titles, user info and two buttons, above a content area that holds a
' tab dock. It fills that dock with four tab panels, each built by one of the private Get…Panel
' functions. Every level is built the same way: add an element, then open it by index with With,
' so each index must equal the number of elements already added at that level. Initialise selects
' the "Main" tab, which exists only once CreateScreen has added it. The class only places
' controls; it reads no values and wires no events.
Imports System.Drawing
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports GALROREN.Main.Screens.StockLocation_StockCage.Details

Namespace StockLocation_StockCage.Details
''' <summary>
''' Holds no layout state of its own; every control and the tab dock come from the configuration
''' passed in, so two View instances over one configuration place the same control objects.
''' </summary>
Public Class View

    ''' <summary>
    ''' Shared by CreateScreen, Initialise and all four panel builders; being ReadOnly it is set
    ''' only in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The configuration is stored as given with no check, so a Nothing argument surfaces as a
    ''' NullReferenceException at the first _cfg use in Initialise or CreateScreen.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by the string key "Main", which must match the key passed to AddTabToTabDock
    ''' in CreateScreen character for character; call it after CreateScreen so the tab is already in
    ''' the dock.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    ''' <summary>
    ''' Each call builds fresh section objects and calls AddTabToTabDock four more times on the same
    ''' Tabs object held by the configuration.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim sections As New List(Of ViewSection)

        ' The header height of 118 covers its column's padding of 10 top and 10 bottom plus rows
        ' of 32, 32 and 29, which is 113, leaving 5 to spare; a taller row or extra row needs this
        ' value raised.
        sections.Add(
            New ViewSection With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 118
        })

        ' Index 0 is the header because it is the first section added; the content section becomes
        ' index 1 further down.
        With sections(0)

            ' Padding takes left, top, right, bottom, so the header content sits 10 in from every
            ' edge of the coloured column.
            .AddViewColumn(New ViewColumn With {
                            .Id = HEADER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .Padding = New Padding(10, 10, 10, 10)
            })

            With .ViewColumns(0)

                ' Row 0 carries the title and the user info side by side.
                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

                With .ViewRows(0)

                    ' Sized as percent, the title takes whatever width the fixed 300 of the user
                    ' info label leaves: a 1200 wide column minus 20 of padding is 1180, so the
                    ' title gets 880.
                    .ViewCells.Add(New ViewCell With {
                       .Control = _cfg.Fields.HeaderPanelTitleLabel,
                       .WidthSizeType = SizeType.Percent,
                       .Width = 100
                    })

                    .ViewCells.Add(New ViewCell With {
                       .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                       .WidthSizeType = SizeType.Absolute,
                       .Width = 300
                    })
                End With

                ' Row 1 holds only the subtitle, which spans the full inner width.
                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

                With .ViewRows(1)

                    .ViewCells.Add(New ViewCell With {
                       .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                       .WidthSizeType = SizeType.Percent,
                       .Width = 100
                    })
                End With

                ' Row 2, at 29 high, is the button row.
                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(2)

                    ' Both buttons are fixed at 160 with 10 of right padding, which keeps a gap
                    ' between them and after the second.
                    .ViewCells.Add(New ViewCell With {
                       .Control = _cfg.Fields.PrintLabelButton,
                       .WidthSizeType = SizeType.Absolute,
                       .Width = 160,
                       .Padding = New Padding(0, 0, 10, 0)
                })

                    .ViewCells.Add(New ViewCell With {
                       .Control = _cfg.Fields.CloseStockCageButton,
                       .WidthSizeType = SizeType.Absolute,
                       .Width = 160,
                       .Padding = New Padding(0, 0, 10, 0)
                })

                    ' Holds no control and sets no size, so it only fills the row after the two
                    ' buttons.
                    .ViewCells.Add(New ViewCell)

                End With
                '
                '   Row 2 ends

            End With

            '   Column ends

        End With

        '   Header section ends
        '   Content section starts

        sections.Add(New ViewSection)

        ' Index 1 is the content section added just above; unlike the header it sets no height
        ' type or height.
        With sections(1)

            ' Gets the CONTENT_PANEL id and, unlike the header column, no padding.
            .AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})

        End With

        '   Content section ends

        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
        ' Each tab is a key plus a panel built at this moment; the keys are plain strings, so
        ' renaming one here means updating any SelectTab call that uses it.
        _cfg.Fields.Tabs.AddTabToTabDock("Asset", GetAssetPanel())
        ' The movement grid panel for stock cage assets is built here with its own minimum scroll
        ' size.
        _cfg.Fields.Tabs.AddTabToTabDock("Movement_StockCageAsset", GetMovement_StockCageAssetPanel())
        ' The fourth tab is added last, after Main, Asset and the asset movement tab.
        _cfg.Fields.Tabs.AddTabToTabDock("StockLocationMovement_StockCage", GetStockLocationMovement_StockCagePanel())

        ' Placed only after all four tabs are added, the TabDock becomes the single cell of the
        ' single row in the content column.
        sections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}
            }
        )

        ' The sections list goes in with the header at index 0 and content at index 1, and the
        ' outer panel is tagged with SCREEN_PANEL.
        Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}

    End Function

#Region "Panels"

    ''' <summary>
    ''' Builds the Main tab as a percent-height area with a fixed-width field column on the left and
    ''' a grid column on the right, above a 35 high bar holding Cancel and Save.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        Dim sections As New List(Of ViewSection)

        ' At 100 percent this section takes whatever height the fixed 35 of the button bar below
        ' leaves.
        sections.Add(
            New ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        )

        With sections(0)

            ' The left column is fixed at 610, so after 10 of padding on each side its cells share
            ' 590.
            .AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 610, .Padding = New Padding(10, 10, 10, 10)})

            With .ViewColumns(0)

                ' Every left-column row is fixed at 29; thirteen rows make 377, or 397 with the
                ' column's top and bottom padding.
                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(0)

                    ' Each first label in the left column is fixed at 175 so the inputs after it
                    ' start at the same x in every row; the bottom padding of 6 leaves 23 of the
                    ' 29 row for the control.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    ' The two percent cells in this row split what the fixed 175 and 70 leave: 590
                    ' minus 245 is 345, about 172 each before cell padding.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    ' A left padding of 15 marks off the second label and value pair from the
                    ' first; the later rows use the same 15.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(15, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 0 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(1)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    ' This text box is fixed at 100 rather than percent, so the only percent cell
                    ' in the row, at the end, takes 590 minus 175, 100 and 105, which is 210.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 105, .Padding = New Padding(15, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 1 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(2)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    ' The handling unit name takes 590 minus 175 and the 70 of the Move button,
                    ' which is 345.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    ' A left padding of 6 spaces the Move button off the text box before it.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditStockLocation_MoveButton, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(6, 0, 0, 6)})

                End With
                '
                '   Row 2 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(3)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LayerCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LayerCountTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    ' This second label is 100 wide against 70 in row 0, so second-column inputs
                    ' do not start at one x across rows; both value cells here share 590 minus
                    ' 275, about 157 each.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(15, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetCountTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 3 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(4)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    ' The label at 115 and its check box at 20 are fixed, leaving 590 minus 175,
                    ' 115 and 20, which is 280, for the client name.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsInternalCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 115, .Padding = New Padding(15, 0, 0, 6)})
                    ' The check box cell is fixed at 20; the same 115 and 20 pair recurs in rows 5
                    ' and 8, so their check boxes line up.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsInternalCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 20, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 4 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(5)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageOwnerClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageOwnerClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsStockCageRepatriationCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 115, .Padding = New Padding(15, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsStockCageRepatriationCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 20, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 5 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(6)

                    ' Rows with just a label and a value give the value 590 minus 175, which is
                    ' 415.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageReturnReasonNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageReturnReasonNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 6 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(7)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageAssetTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageAssetTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 7 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(8)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageServiceContractNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageServiceContractNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    ' Same split as rows 4 and 5: 280 for the contract name, then a 115 label and
                    ' a 20 check box.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsStockCageForeignAssetCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 115, .Padding = New Padding(15, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsStockCageForeignAssetCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 20, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 8 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(9)

                    ' Same widths as row 3: a 175 label, a 100 label and two percent cells sharing
                    ' the rest.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageAssetModelNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageAssetModelNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageModelGroupNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(15, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageModelGroupNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 9 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(10)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageAssetStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageAssetStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 10 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(11)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageFailureCategoryNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageFailureCategoryNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 11 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(12)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                    ' Unlike the other check boxes, this one sits in a percent cell and so spans
                    ' the remaining 415.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 12 ends

            End With
            '
            '   Left column ends

            .AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            ' At 100 percent the right column takes the panel width past the fixed 610; at the
            ' minimum scroll width of 1150 that is 540.
            With .ViewColumns(1)

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(0)

                    ' The button keeps its fixed 145 because the empty percent cell after it
                    ' absorbs the rest of the row.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_StockLocation_CompleteStockCageButton, .WidthSizeType = SizeType.Absolute, .Width = 145, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

                End With
                '
                '   Row 0 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

                ' The only percent row in the column, so the grid gets the column height left
                ' after four fixed 29 rows and 20 of padding, that is 136 less than the column.
                With .ViewRows(1)

                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocation_StockLayerGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 1 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(2)

                    ' The Added, Completed and Closed labels are all fixed at 70 so their text
                    ' boxes start at one x.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 2 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(3)

                    ' Same shape as the row above, for the completed text.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletedTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 3 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(4)

                    ' Same shape again, for the closed text.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClosedTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClosedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 4 ends

            End With
            '
            '   Right column ends

        End With
        '
        '   Section 0 ends

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        ' Index 1 is the 35 high button bar added just above; its 30 high row leaves 5 of it
        ' unused.
        With sections(1)

            ' The column sets no width or padding.
            .AddViewColumn(New ViewColumn)

            With .ViewColumns(0)
                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})

                With .ViewRows(0)

                    ' This empty first cell comes before the buttons, so the buttons follow it in
                    ' the row.
                    .ViewCells.Add(New ViewCell)

                    ' Cancel comes before Save; each is fixed at 100 with 10 of right padding.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

                End With
                '
                '   Row 0 in column 0 ends

            End With
            '
            '   Button column ends

        End With
        '
        '   Section 1 ends

        Dim panel As New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        ' With AutoScroll on, scroll bars appear once the visible area is smaller than 1150 by
        ' 447; the left column needs 397 and the button bar 35, so 432 of the 447 height is used.
        Return panel

    End Function

    ''' <summary>
    ''' Builds the Asset tab: a fixed top band of three button rows, one with a filter, over a grid
    ''' that takes the remaining height.
    ''' </summary>
    Private Function GetAssetPanel() As Panel

        Dim sections As New List(Of ViewSection)

        ' The three 29 high rows of the top band take 87 of its 97.
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 97})

        '
        '   Top section ends

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ' Both sections are added before either is filled, so the order of the two Add calls alone
        ' decides that index 0 is the top band and index 1 the grid area.
        With sections(0)

            .AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            With .ViewColumns(0)

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(0)

                    ' The empty percent cell between them takes the slack, so the export button
                    ' stays at the left and the 120 label and 280 combo box end at the right edge.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_ExportAssetReportToExcelButton, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_StockLayerStockLocationIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_StockLayerStockLocationIDFilterComboBox, .WidthSizeType = SizeType.Absolute, .Width = 280, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 0 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(1)

                    ' The same width of 250 as the export button keeps the three buttons in one
                    ' even column.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_AssetStorage_AddButton, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

                End With
                '
                '   Row 1 ends

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                With .ViewRows(2)

                    ' The End button gets the same 250 width and its own filler cell, as in the
                    ' row above.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_AssetStorage_EndButton, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

                End With
                '
                '   Row 2 ends

            End With
            '
            '   Column ends

        End With
        '
        '   Section 0 ends

        With sections(1)

            ' The grid area column is full width with 10 of padding all round.
            .AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            With .ViewColumns(0)

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

                With .ViewRows(0)

                    ' The grid fills the only row of the grid section, which is 100 percent high.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_StockCageGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 0 ends

            End With
            '
            '   Column ends

        End With
        '
        '   Section 1 ends

        Dim panel As New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        ' Uses the same minimum scroll size as the Main tab, 1150 by 447.
        Return panel

    End Function

    ''' <summary>
    ''' Builds a tab whose only content is the stock cage asset movement grid, filling one full-size
    ''' section, column and row.
    ''' </summary>
    Private Function GetMovement_StockCageAssetPanel() As Panel

        Dim sections As New List(Of ViewSection)

        sections.Add(
            New ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        )

        With sections(0)

            .AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            With .ViewColumns(0)

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

                With .ViewRows(0)

                    ' Full width and height of the padded column, with 6 of padding below the
                    ' grid.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Movement_StockCageAssetGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 0 ends

            End With
            '
            '   Column ends

        End With
        '
        '   Section ends

        Dim panel As New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}
        ' Holding only a grid, this panel needs less height before scrolling, so its minimum is
        ' 1150 by 200.
        Return panel

    End Function

    ''' <summary>
    ''' Built exactly like the previous panel, but around the stock location movement grid.
    ''' </summary>
    Private Function GetStockLocationMovement_StockCagePanel() As Panel

        Dim sections As New List(Of ViewSection)

        sections.Add(
            New ViewSection With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
            }
        )

        With sections(0)

            .AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            With .ViewColumns(0)

                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

                With .ViewRows(0)

                    ' Fills the single cell, with the same padding as the other grid tabs.
                    .ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationMovementGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                End With
                '
                '   Row 0 ends

            End With
            '
            '   Column ends

        End With
        '
        '   Section ends

        Dim panel As New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}
        ' Same minimum scroll size as the other single-grid tab, 1150 by 200.
        Return panel

    End Function

#End Region

End Class
End Namespace
