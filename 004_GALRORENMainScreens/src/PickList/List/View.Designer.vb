Namespace PickList.List

Public Class View

#Region " Private Members"

  Private ReadOnly _cfg As Screens.PickList.List.Configuration

#End Region

#Region " Constructor "

  Public Sub New(ByVal config As Screens.PickList.List.Configuration)
    _cfg = config
  End Sub

#End Region

#Region " Public Methods"

  Public Sub Initialise()

    _cfg.Fields.Tabs.SelectTab("Grid")

  End Sub

#End Region

#Region " Form Components "

  Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 118
    })

    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .Padding = New Padding(10, 10, 10, 10)
    })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32
      })
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.HeaderPanelTitleLabel,
      .WidthSizeType = Windows.Forms.SizeType.Percent,
      .Width = 100
    })
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
      .WidthSizeType = Windows.Forms.SizeType.Absolute,
      .Width = 300
    })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 32
     })
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
      .WidthSizeType = Windows.Forms.SizeType.Percent,
      .Width = 100
    })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
          .HeightSizeType = Windows.Forms.SizeType.Absolute,
          .Height = 29
        })
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.AddPickListButton,
      .WidthSizeType = Windows.Forms.SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 10, 0)
    })
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.ExportPickListListButton,
      .WidthSizeType = Windows.Forms.SizeType.Absolute,
      .Width = 160,
      .Padding = New Padding(0, 0, 10, 0)
    })
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

    sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
       .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
       .BackColor = MAINFORMSV.ApplicationColor,
       .ForeColor = MAINFORMSV.ForeColor,
       .WidthSizeType = Windows.Forms.SizeType.Absolute,
       .Width = 215,
       .Padding = New Padding(5, 0, 0, 10)
     })
    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
         .Padding = New Padding(0, 0, 2, 0),
         .HeightSizeType = Windows.Forms.SizeType.Absolute,
         .Height = 41,
         .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
           New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
           New RalnoRo.WinForms.Layout.Views.ViewCell With {
             .Control = _cfg.Fields.FilterPanelCollapseButton,
             .WidthSizeType = Windows.Forms.SizeType.Absolute,
             .Width = 30
           }
         }
       })
    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
         .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
         .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
           New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel()}
         }
       })
    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute,
         .Height = 22,
         .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
           New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
         }
       })
    sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
         .Padding = New Padding(5, 0, 10, 0),
         .HeightSizeType = Windows.Forms.SizeType.Absolute,
         .Height = 39,
         .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
           New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
           New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10},
           New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
         }
       })

    sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
       .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
       .BackColor = MAINFORMSV.ApplicationColor,
       .ForeColor = MAINFORMSV.ForeColor,
       .Padding = New Padding(5, 0, 2, 10),
       .WidthSizeType = Windows.Forms.SizeType.Absolute,
       .Width = 0
     })
    sections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute,
         .Height = 41,
         .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
           New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30},
           New RalnoRo.WinForms.Layout.Views.ViewCell
         }
       })
    sections(1).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute,
         .Height = 100,
         .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
           New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}
         }
       })

    sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
      .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
    })
    _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

    sections(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
      }
    })

    Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

  End Function

  Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
      .HeightSizeType = Windows.Forms.SizeType.Percent,
      .Height = 100
    })
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
      .WidthSizeType = Windows.Forms.SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
    })
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
      .HeightSizeType = Windows.Forms.SizeType.Percent,
      .Height = 100
    })
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
      .Control = _cfg.Fields.Grid,
      .WidthSizeType = Windows.Forms.SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
    })

    Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {
      .AutoScrollMinSize = New Size(935, 200),
      .AutoScroll = True
    }

  End Function

  Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
    sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPickListStatusIDFilterComboBox_Label}
      }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPickListStatusIDFilterComboBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PickListRefFilterTextBox_Label}
      }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PickListRefFilterTextBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FromLocationIDFilterComboBox_Label}
      }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FromLocationIDFilterComboBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FromStockLocationIDFilterComboBox_Label}
      }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FromStockLocationIDFilterComboBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToLocationIDFilterComboBox_Label}
      }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToLocationIDFilterComboBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
      .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToStockLocationIDFilterComboBox_Label}
      }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToStockLocationIDFilterComboBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterHandlingUnitStockLocationNameFilterTextBox_Label}
       }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterHandlingUnitStockLocationNameFilterTextBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterStockCageStockLocationNameFilterTextBox_Label}
       }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterStockCageStockLocationNameFilterTextBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterDispatchPalletStockLocationNameFilterTextBox_Label}
       }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterDispatchPalletStockLocationNameFilterTextBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterDeliveryPalletStockLocationNameFilterTextBox_Label}
       }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterDeliveryPalletStockLocationNameFilterTextBox}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}
       }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}
       }})
    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
       .HeightSizeType = Windows.Forms.SizeType.Absolute,
       .Height = 29,
       .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
         New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker}
       }
     })

    sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

    sections(0).ViewColumns(0).AddRow()

    Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 773)

  End Function

#End Region

End Class

End Namespace
