' Builds the WinForms layout for a details screen by describing nested sections, columns, rows and
' cells and passing them to the RalnoRo layout panels. CreateScreen puts together a fixed-height
' header and, below it, a three-column body: an expanded filter column, a collapsed filter column
' and a content column. It calls GetFilterPanel for the filter fields and registers the result of
' GetMainPanel as the "Main" tab before placing the tab dock in the content column. Every control
' comes from the Configuration given to the constructor, so this class arranges controls it does
' not create. Initialise selects the "Main" tab by name, and only CreateScreen adds that tab here,
' so CreateScreen should run first.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Forms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports GALROREN.Common
Namespace SalesOrderLine_BatchDestructionApproval.Details
Public Class View

	''' <summary>
	''' Shared by Initialise and all three builder methods. Its Fields object supplies the tab dock,
	''' grid, buttons, labels and filter inputs that the layouts position.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub
	''' <summary>
	''' Switches the tab dock to the page registered as "Main" in CreateScreen. The name must match
	''' the one passed to AddTabToTabDock there.
	''' </summary>
	Public Sub Initialise()

		_cfg.Fields.Tabs.SelectTab("Main")
	End Sub

	''' <summary>
	''' Define the user interface using the layout management system.
	''' </summary>
	Public Function CreateScreen() As LayoutPanel
		' The header section is 118 pixels tall. Its single column has 10 pixels of padding top
		' and bottom, and its three rows take 32 + 32 + 29 = 93, so the content needs 113 pixels
		' and 5 remain spare. Changing a row height or the padding means rechecking this sum.
		Dim vsList As New List(Of ViewSection) From {
			New ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 118
			}
		}
		' The header column uses the application colours from MAINFORMSV, with 10 pixels of
		' padding on every side.
		vsList(0).AddViewColumn(New ViewColumn With {
		.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
								.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)
			})

		vsList(0).ViewColumns(0).AddViewRow(New ViewRow With {
		.HeightSizeType = SizeType.Absolute, .Height = 32})
		' The title cell is sized at 100 percent while the user-info label beside it is fixed at
		' 300 pixels, so the title gets the width the fixed cell leaves on that row.
		vsList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.HeaderPanelTitleLabel,
			.WidthSizeType = SizeType.Percent, .Width = 100})
		vsList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
			.WidthSizeType = SizeType.Absolute, .Width = 300})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow With {
		.HeightSizeType = SizeType.Absolute, .Height = 32})
		vsList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
			.WidthSizeType = SizeType.Percent, .Width = 100})

		vsList(0).ViewColumns(0).AddViewRow(New ViewRow With {
		.HeightSizeType = SizeType.Absolute, .Height = 29})
		' The three action buttons have fixed widths of 192, 233 and 254 pixels, each with 10
		' pixels of right padding, so together they claim 679 pixels of the row.
		vsList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.ViewSalesOrderLine_BatchDestructionButton,
			.WidthSizeType = SizeType.Absolute, .Width = 192, .Padding = New Padding(0, 0, 10, 0)})
		vsList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.EditExcelImport_DestructionApprovalButton,
			.WidthSizeType = SizeType.Absolute, .Width = 233, .Padding = New Padding(0, 0, 10, 0)})
		vsList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.EditDestructionApprovalImportButton,
			.WidthSizeType = SizeType.Absolute, .Width = 254, .Padding = New Padding(0, 0, 10, 0)})
		' An empty cell with no control closes the row after the fixed-width buttons.
		vsList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

		' The body section is added with no height settings, unlike the 118-pixel header. It holds
		' three side-by-side columns: expanded filters, collapsed filters and content.
		vsList.Add(New ViewSection)
		' The expanded filter column is 215 pixels wide and is identified by the library's
		' EXPANDED_FILTER_PANEL constant.
		vsList(1).AddViewColumn(New ViewColumn With {
				.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)
			})
		' The first row is 41 pixels tall and holds the filter title next to a 30-pixel collapse
		' button.
		vsList(1).ViewColumns(0).AddViewRow(New ViewRow With {
		.Padding = New Padding(0, 0, 2, 0),
					.HeightSizeType = SizeType.Absolute, .Height = 41,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
						New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton,
											.WidthSizeType = SizeType.Absolute, .Width = 30}
					}})
		' This row sets no height and carries the FILTER_PANEL Id. It holds the field list from
		' GetFilterPanel and sits between the 41-pixel title row and the 22- and 39-pixel rows
		' below, which together fix 102 pixels of the column.
		vsList(1).ViewColumns(0).AddViewRow(New ViewRow With {
								.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = GetFilterPanel}
					}})
		vsList(1).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute, .Height = 22,
						.ViewCells = New List(Of ViewCell) From {
							New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
						}})
		' The Clear and Filter buttons are separated by a 10-pixel empty cell; neither button cell
		' sets a width of its own.
		vsList(1).ViewColumns(0).AddViewRow(New ViewRow With {
					.Padding = New Padding(5, 0, 10, 0),
					.HeightSizeType = SizeType.Absolute, .Height = 39,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
						New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
						New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
					}})

		' The collapsed column is declared with width 0, so when the layout is first built only
		' the 215-pixel expanded column takes filter space. Nothing in this class changes either
		' width.
		vsList(1).AddViewColumn(New ViewColumn With {
				.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(5, 0, 2, 10),
				.WidthSizeType = SizeType.Absolute, .Width = 0
			})
		' The 30-pixel expand button matches the 30-pixel collapse button in the expanded column,
		' and both first rows are 41 pixels tall.
		vsList(1).ViewColumns(1).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute, .Height = 41,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {
							.Control = _cfg.Fields.FilterPanelExpandButton,
							.WidthSizeType = SizeType.Absolute, .Width = 30
						},
						New ViewCell()
					}})
		' A 100-pixel-tall row whose only cell, 36 pixels wide, holds the collapsed filter label.
		vsList(1).ViewColumns(1).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute, .Height = 100,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {
							.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
							.WidthSizeType = SizeType.Absolute, .Width = 36
						}
						}})
		' The content column sets no width, unlike the 215- and 0-pixel filter columns beside it.
		vsList(1).AddViewColumn(New ViewColumn With {
				.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})


		' GetMainPanel is called once here, and its panel is registered as the "Main" tab before
		' the tab dock is placed in the content column below. Initialise later selects this tab by
		' the same name.
		_cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)

		vsList(1).ViewColumns(2).AddViewRow(New ViewRow With {
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {
							.Control = _cfg.Fields.Tabs.TabDock
						}}})


		' The finished section list becomes the root LayoutPanel, tagged with the SCREEN_PANEL Id
		' and returned to the caller.
		Dim ScreenPanel As New LayoutPanel(vsList) With {
			.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
		}
		Return ScreenPanel
	End Function

	''' <summary>
	''' Builds the page shown in the "Main" tab as three stacked sections: a 68-pixel toolbar, a
	''' grid section at 100 percent, and a 35-pixel footer that is appended later at index 2.
	''' </summary>
	Private Function GetMainPanel() As Panel
		Dim vsList As New List(Of ViewSection) From {
		New ViewSection With {
			.HeightSizeType = SizeType.Absolute, .Height = 68},
		New ViewSection With {
			.HeightSizeType = SizeType.Percent, .Height = 100}
		}

		' The left toolbar column is 250 pixels wide with 10 pixels of padding on every side. Its
		' 29-pixel row holds the 199-pixel add button with 6 pixels of bottom padding, so 29 + 10
		' + 10 = 49 of the 68 pixels are used.
		vsList(0).AddViewColumn(New ViewColumn With {
					.WidthSizeType = SizeType.Absolute, .Width = 250,
					.Padding = New Padding(10, 10, 10, 10)
			})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow With {
							.HeightSizeType = SizeType.Absolute, .Height = 29})
		vsList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.Main_AddSalesOrderLine_BatchDestructionApprovalButton,
			.WidthSizeType = SizeType.Absolute, .Width = 199, .Padding = New Padding(0, 0, 0, 6)})
		' The second toolbar column takes the rest of the width with a single empty 100-percent
		' cell that holds no control.
		vsList(0).AddViewColumn(New ViewColumn With {
					.WidthSizeType = SizeType.Percent, .Width = 100,
					.Padding = New Padding(10, 10, 10, 10)
			})
		vsList(0).ViewColumns(1).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Percent, .Height = 100})
		vsList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
		.WidthSizeType = SizeType.Percent, .Width = 100})
		vsList(1).AddViewColumn(New ViewColumn With {
					.WidthSizeType = SizeType.Percent, .Width = 100,
					.Padding = New Padding(10, 10, 10, 10)
			})
		vsList(1).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Percent, .Height = 100})
		' The grid fills its section: it is 100 percent wide in a 100-percent row inside the
		' 100-percent section, with 6 pixels of bottom padding.
		vsList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
			.Control = _cfg.Fields.Grid,
			.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		' The footer is added after the grid section, so it becomes index 2 and sits below the
		' grid. Its 30-pixel row fits within the 35-pixel section.
		vsList.Add(New ViewSection With {
					.HeightSizeType = SizeType.Absolute, .Height = 35})
		vsList(2).AddViewColumn(New ViewColumn)
		vsList(2).ViewColumns(0).AddViewRow(New ViewRow With {
			.HeightSizeType = SizeType.Absolute, .Height = 30})
		' The empty cell comes first, so Cancel and Save follow it in that order, each 100 pixels
		' wide with 10 pixels of right padding.
		vsList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
		vsList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
	.Control = _cfg.Fields.MainCancelButton,
	.WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
		vsList(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
		.Control = _cfg.Fields.MainSaveButton,
		.WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

		Dim MainPanel As New Panel(vsList)
		' Once the panel is smaller than 935 by 447 pixels, auto-scroll shows scroll bars instead
		' of shrinking the layout further. The fixed toolbar and footer use 68 + 35 = 103 pixels
		' of that height, leaving 344 for the grid section at the minimum.
		MainPanel.AutoScrollMinSize = New Size(935, 447)
		MainPanel.AutoScroll = True
		Return MainPanel

	End Function


	''' <summary>
	''' Builds the stacked filter fields for the expanded filter column. Each filter takes three
	''' rows: a 23-pixel label, a 29-pixel input and a 12-pixel spacer, 64 pixels in all.
	''' </summary>
	Private Function GetFilterPanel() As Panel
		' The single section has 20 pixels of top padding, and its one column adds 5 pixels of
		' right padding.
		Dim vsList As New List(Of ViewSection) From {
			New ViewSection With {
				.Padding = New Padding(0, 20, 0, 0)
			}
		}
		vsList(0).AddViewColumn(New ViewColumn() With {
			.Padding = New Padding(0, 0, 5, 0)
		})

		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label
				}}
		})
		' Rows are appended in display order, so moving a filter means moving its label, input and
		' spacer rows together.
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})

		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.AssetTypeIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		' The date filter uses a date picker in the same 29-pixel input row that the combo boxes
		' and text boxes use.
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.DestructionApprovedDateFilterDatePicker_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.DestructionApprovedDateFilterDatePicker
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.LocationIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.LocationIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.SalesOrderIDFilterSelector_Label
				}}
		})
		' The sales order filter is the only filter here with two cells in its input row: the
		' selector with 3 pixels of right padding, then a 28-pixel button with 6 pixels of bottom
		' padding.
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {
						.Control = _cfg.Fields.SalesOrderIDFilterSelector, .Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)},
					New ViewCell() With {
					.Control = _cfg.Fields.SalesOrderIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.OriginatorClientIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.OriginatorClientIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.FilterAssetMatchTypeIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.FilterAssetMatchTypeIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.AssetSerialNoFilterTextBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.AssetStatusIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.AssetStatusIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.AssetModelIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ManufacturerIDFilterComboBox
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = _cfg.Fields.ServiceContractIDFilterComboBox
					}
				}
			})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 23,
			.ViewCells = New List(Of ViewCell) From {
				New ViewCell With {
					.Control = _cfg.Fields.CriticalFailureCategoryIDFilterComboBox_Label
				}}
		})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 29,
			.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = _cfg.Fields.CriticalFailureCategoryIDFilterComboBox
					}
				}
			})
		vsList(0).ViewColumns(0).AddViewRow(New ViewRow() With {
			.HeightSizeType = SizeType.Absolute, .Height = 12})

		' After the sixteenth spacer, a final row is added with no size settings. The sixteen
		' filters take 16 × 64 = 1024 pixels, plus the section's 20-pixel top padding.
		vsList(0).ViewColumns(0).AddRow()

		Dim FilterPanel As New Panel(vsList, 1035)
		Return FilterPanel
	End Function

End Class
End Namespace
