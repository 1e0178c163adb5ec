Namespace StockLocation_HandlingUnit.Details
    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                }
            }

            '| Header panel |   
            viewSections(0).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
            )

            viewSections(0).ViewColumns(0).AddViewRow(
                    New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelTitleLabel,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                        })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 300
                        })

            viewSections(0).ViewColumns(0).AddViewRow(
                    New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                })

            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                        })

            viewSections(0).ViewColumns(0).AddViewRow(
                    New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                })

            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.PrintLabelButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 160,
                            .Padding = New Padding(0, 0, 10, 0)
                        })
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                        New RalnoRo.WinForms.Layout.Views.ViewCell
                        )

            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

            '| Content Panel |
            viewSections(1).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                    .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                }
            )

            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("StockLocation_StockCageByHandlingUnit", GetStockLocation_StockCageByHandlingUnitPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("StockLocationMovement_HandlingUnitStockCage", GetStockLocationMovement_HandlingUnitStockCagePanel)
            _cfg.Fields.Tabs.AddTabToTabDock("StockLocationMovement_HandlingUnit", GetStockLocationMovement_HandlingUnitPanel)

            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                            New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                            .Control = _cfg.Fields.Tabs.TabDock
                                                        }}})

            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

#Region " Screen Templates  "

        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                 New RalnoRo.WinForms.Layout.Views.ViewSection With {
                     .HeightSizeType = SizeType.Percent,
                     .Height = 100
                 }
             }

            viewSections(0).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 600,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
            )

            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                    })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.LocationNameTextBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.LocationNameTextBox,
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })
            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                    })

            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.ParentStockLocationNameTextBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.ParentStockLocationNameTextBox,
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.Main_EditStockLocation_MoveButton,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 70,
                                    .Padding = New Padding(6, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                    })

            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.StockLocationNameTextBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                                 New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                      .Control = _cfg.Fields.StockLocationNameTextBox,
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(0, 0, 0, 6)
                                  })

            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                    })


            viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.ConsignmentClientNameTextBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.ConsignmentClientNameTextBox,
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                    })

            viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.StockCageCountTextBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
                                 New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                      .Control = _cfg.Fields.StockCageCountTextBox,
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(0, 0, 0, 6)
                                  })

            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                    })

            viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.AssetCountTextBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })


            viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
                                 New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                      .Control = _cfg.Fields.AssetCountTextBox,
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(0, 0, 0, 6)
                                  })

            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                    })


            viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.IsInternalCheckBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(
                                 New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                      .Control = _cfg.Fields.IsInternalCheckBox,
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(0, 0, 0, 6)
                                  })

            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Absolute,
                                        .Height = 29
                                    })


            viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.IsActiveCheckBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(
                                 New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                      .Control = _cfg.Fields.IsActiveCheckBox,
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(0, 0, 0, 6)
                                  })

            viewSections(0).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
            )

            viewSections(0).ViewColumns(1).AddViewRow(
                       New RalnoRo.WinForms.Layout.Views.ViewRow With {
                       .HeightSizeType = SizeType.Percent,
                       .Height = 100
                   })
            viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
                          New RalnoRo.WinForms.Layout.Views.ViewCell With {
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100
                          })


            viewSections.Add(
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 35
                }
             )

            viewSections(1).AddViewColumn(
                            New RalnoRo.WinForms.Layout.Views.ViewColumn
                            )

            viewSections(1).ViewColumns(0).AddViewRow(
                    New RalnoRo.WinForms.Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 30
                    })

            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.MainCancelButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 100,
                        .Padding = New Padding(0, 0, 10, 0)
                    })

            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.MainSaveButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 100,
                        .Padding = New Padding(0, 0, 10, 0)
                    })

            GetMainPanel = New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, padding:=New Padding(0, 0, 0, 0)) With {
                .AutoScrollMinSize = New Size(1150, 447),
                .AutoScroll = True
            }
        End Function

        Private Function GetStockLocation_StockCageByHandlingUnitPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                 New RalnoRo.WinForms.Layout.Views.ViewSection With {
                     .HeightSizeType = SizeType.Percent,
                     .Height = 100
                 }
             }

            viewSections(0).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
            )


            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Percent,
                                        .Height = 100
                                    })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.StockLocation_StockCageByHandlingUnitGrid,
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            GetStockLocation_StockCageByHandlingUnitPanel = New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, padding:=New Padding(0, 0, 0, 0)) With {
                .AutoScrollMinSize = New Size(1150, 200),
                .AutoScroll = True
            }
        End Function

        Private Function GetStockLocationMovement_HandlingUnitStockCagePanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39
                },
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            viewSections(0).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
            )


            viewSections(0).ViewColumns(0).AddViewRow(
                 New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                 .Height = 29
                    })
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                 New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                            })

            viewSections(0).AddViewColumn(
                 New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 500,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
            )

            viewSections(0).ViewColumns(1).AddViewRow(
                    New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })


            viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
                                     New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                         .Control = _cfg.Fields.StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox_Label,
                                         .WidthSizeType = SizeType.Absolute,
                                         .Width = 150,
                                         .Padding = New Padding(0, 0, 0, 6)
                                     })
            viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
                                 New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                     .Control = _cfg.Fields.StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox,
                                     .WidthSizeType = SizeType.Percent,
                                     .Width = 100,
                                     .Padding = New Padding(0, 0, 0, 6)
                                 })

            viewSections(1).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
            )

            viewSections(1).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Percent,
                                        .Height = 100
                                    })

            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.StockLocationMovement_HandlingUnitStockCageGrid,
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            GetStockLocationMovement_HandlingUnitStockCagePanel = New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, padding:=New Padding(0, 0, 0, 0)) With {
                .AutoScrollMinSize = New Size(1150, 229),
                .AutoScroll = True
            }
        End Function

        Private Function GetStockLocationMovement_HandlingUnitPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                 New RalnoRo.WinForms.Layout.Views.ViewSection With {
                     .HeightSizeType = SizeType.Percent,
                     .Height = 100
                 }
             }

            viewSections(0).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
            )


            viewSections(0).ViewColumns(0).AddViewRow(
                                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                                        .HeightSizeType = SizeType.Percent,
                                        .Height = 100
                                    })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.StockLocationMovementGrid,
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                })

            GetStockLocationMovement_HandlingUnitPanel = New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, padding:=New Padding(0, 0, 0, 0)) With {
                .AutoScrollMinSize = New Size(1150, 200),
                .AutoScroll = True
            }
        End Function

#End Region

    End Class

End Namespace
