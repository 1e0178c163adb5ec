' Builds the Windows Forms layout for an asset storage report screen out of nested sections,
' columns, rows and cells, each cell holding a control taken from the configuration's Fields.
' CreateScreen assembles two sections: a fixed-height header band, and a body with three columns.
' The body's columns are an expanded filter column, a zero-width collapsed filter column and a
' content column hosting a tab dock. While building, it registers two grid panels as named tabs in
' that dock and embeds the stacked filter inputs from GetFilterPanel. Initialise selects the
' "AssetStorage" tab, which only exists in the dock once CreateScreen has added it.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace AssetStorage_Report.Details

	Public Class View

		''' <summary>
		''' Single configuration shared by every builder method; all controls, including the tab
		''' container, come from its Fields.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			Me._cfg = config
		End Sub

		''' <summary>
		''' Selects by name, so the string must stay identical to the key passed to AddTabToTabDock
		''' in CreateScreen.
		''' </summary>
		Public Sub Initialise()
			Me._cfg.Fields.Tabs.SelectTab("AssetStorage")
		End Sub

		''' <summary>
		''' Collections are addressed by position, such as viewSections(1).ViewColumns(2), so each
		''' index depends on the order of the Add calls above it. Reordering or inserting an Add
		''' shifts later indexes.
		''' </summary>
		Public Function CreateScreen() As LayoutPanel

			' Header section is fixed at 118 px; its three rows below total 32 + 32 + 29 = 93 px,
			' and the header column adds 10 px padding on each side.
			Dim viewSections = New List(Of ViewSection) From {
				New ViewSection With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 118
				}
			}

			viewSections(0).AddViewColumn(
				New ViewColumn With {
					.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
					.BackColor = MAINFORMSV.ApplicationColor,
					.ForeColor = MAINFORMSV.ForeColor,
					.Padding = New Padding(10, 10, 10, 10)
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32
			})
			' Row 0 pairs a percent-sized title label with the user info label, which is fixed at
			' 300 px.
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = Me._cfg.Fields.HeaderPanelTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			})
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = Me._cfg.Fields.HeaderPanelUserInfoLabel,
				.WidthSizeType = SizeType.Absolute,
				.Width = 300
			})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32
			})
			viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
				.Control = Me._cfg.Fields.HeaderPanelSubTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			})
			' Row 2 holds the two export buttons at fixed widths of 199 and 233 px, each with 10
			' px right padding to separate them.
			viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
				.Control = Me._cfg.Fields.ExportAssetStorageButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 199,
				.Padding = New Padding(0, 0, 10, 0)
			})
			viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
				.Control = Me._cfg.Fields.ExportAssetStorage_SummaryButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 233,
				.Padding = New Padding(0, 0, 10, 0)
			})
			' Control-less cell with default sizing follows the two fixed-width buttons.
			viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

			' Body section sets no size type, unlike the header's absolute 118 px.
			viewSections.Add(New ViewSection())

			' Column index 0 of the body: the expanded filter column, fixed at 215 px wide.
			viewSections(1).AddViewColumn(
				New ViewColumn With {
					.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
					.BackColor = MAINFORMSV.ApplicationColor,
					.ForeColor = MAINFORMSV.ForeColor,
					.WidthSizeType = SizeType.Absolute,
					.Width = 215,
					.Padding = New Padding(5, 0, 0, 10)
				}
			)

			' Title row: the filter label beside a 30 px collapse button, with 2 px right padding
			' on the row.
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.Padding = New Padding(0, 0, 2, 0),
				.HeightSizeType = SizeType.Absolute,
				.Height = 41,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With
					{
						.Control = Me._cfg.Fields.FilterPanelExpandedFilterLabel
					},
					New ViewCell With
					{
						.Control = Me._cfg.Fields.FilterPanelCollapseButton,
						.WidthSizeType = SizeType.Absolute,
						.Width = 30
					}
				}
			})

			' No height is set here, unlike the fixed rows around it; the row carries the
			' FILTER_PANEL id and hosts the panel built by GetFilterPanel.
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = GetFilterPanel()
					}
				}
			})

			' 22 px row reserved for the filter validation label.
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 22,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = Me._cfg.Fields.Filter_ValidationLabel
					}
				}
			})

			' Clear and filter buttons sit on either side of a 10 px empty spacer cell.
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
				.Padding = New Padding(5, 0, 10, 0),
				.HeightSizeType = SizeType.Absolute,
				.Height = 39,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = Me._cfg.Fields.FilterPanelClearButton
					},
					New ViewCell With {
						.WidthSizeType = SizeType.Absolute,
						.Width = 10
					},
					New ViewCell With {
						.Control = Me._cfg.Fields.FilterPanelFilterButton
					}
				}
			})

			' Column index 1: the collapsed filter column starts at width 0, so it takes no space
			' when the screen is first built. It holds only the expand button and the collapsed
			' label.
			viewSections(1).AddViewColumn(
				New ViewColumn With {
					.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
					.BackColor = MAINFORMSV.ApplicationColor,
					.ForeColor = MAINFORMSV.ForeColor,
					.Padding = New Padding(5, 0, 2, 10),
					.WidthSizeType = SizeType.Absolute,
					.Width = 0
				}
			)

			' Expand button gets a fixed 30 px cell, matching the collapse button's width in the
			' expanded column, followed by an empty cell.
			viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 41,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = Me._cfg.Fields.FilterPanelExpandButton,
						.WidthSizeType = SizeType.Absolute,
						.Width = 30
					},
					New ViewCell()
				}
			})

			' Collapsed label is given a 36 px wide, 100 px tall cell.
			viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 100,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {
							.Control = Me._cfg.Fields.FilterPanelCollapsedFilterLabel,
							.WidthSizeType = SizeType.Absolute,
							.Width = 36
						}
					}
				}
			)

			' Column index 2: the content column, with no width set; it receives the tab dock
			' below.
			viewSections(1).AddViewColumn(
				New ViewColumn With {
					.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
				}
			)

			' Both tabs are registered before the TabDock control is placed in its cell.
			' "AssetStorage" is the name Initialise selects.
			Me._cfg.Fields.Tabs.AddTabToTabDock("AssetStorage", GetAssetStoragePanel())
			Me._cfg.Fields.Tabs.AddTabToTabDock("AssetStorage_Summary", GetAssetStorage_SummaryPanel())

			viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {
						.Control = Me._cfg.Fields.Tabs.TabDock
					}
				}
			})

			' Outer panel is built from both sections and tagged with the SCREEN_PANEL id.
			Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

		End Function

		''' <summary>
		''' One section, column, row and cell, all at 100 percent, wrap the asset storage grid with
		''' 10 px padding around the column and 6 px below the grid. AutoScroll is on with a 935 by
		''' 200 minimum scroll size.
		''' </summary>
		Private Function GetAssetStoragePanel() As Panel

			Dim viewSections = New List(Of ViewSection) From {
				New ViewSection With {
					.HeightSizeType = SizeType.Percent,
					.Height = 100
				}
			}

			viewSections(0).AddViewColumn(
				New ViewColumn With {
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(10, 10, 10, 10)
				}
			)
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Percent,
				.Height = 100
			})
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = Me._cfg.Fields.AssetStorageGrid,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})

			Return New Panel(viewSections) With {
				.AutoScrollMinSize = New Size(935, 200),
				.AutoScroll = True
			}


		End Function

		''' <summary>
		''' Same structure and scroll settings as GetAssetStoragePanel; only the hosted grid
		''' differs.
		''' </summary>
		Private Function GetAssetStorage_SummaryPanel() As Panel

			Dim viewSections = New List(Of ViewSection) From {
				New ViewSection With {
					.HeightSizeType = SizeType.Percent,
					.Height = 100
				}
			}

			viewSections(0).AddViewColumn(
				New ViewColumn With {
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(10, 10, 10, 10)
				}
			)
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Percent,
				.Height = 100
			})
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
				.Control = Me._cfg.Fields.AssetStorage_SummaryGrid,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})

			Return New Panel(viewSections) With {
				.AutoScrollMinSize = New Size(935, 200),
				.AutoScroll = True
			}

		End Function

		''' <summary>
		''' Vertical stack of five filter groups, each a 23 px label row, a 29 px input row and a 12
		''' px spacer row. That gives 5 × (23 + 29 + 12) = 320 px of fixed rows beneath a 20 px top
		''' padding on the section.
		''' </summary>
		Private Function GetFilterPanel() As Panel

			Dim viewSections = New List(Of ViewSection) From {
				New ViewSection With {
					.Padding = New Padding(0, 20, 0, 0)
				}
			}

			viewSections(0).AddViewColumn(
				New ViewColumn With {
					.Padding = New Padding(0, 0, 5, 0)
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 23,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.FromDateFilterDatePicker_Label}
					}
				}
			)

			' Input rows are 6 px taller than their label rows (29 against 23).
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.FromDateFilterDatePicker}
					}
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 12
			})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell With {.Control = Me._cfg.Fields.ToDateFilterDatePicker_Label}
				}
			})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.ToDateFilterDatePicker}
					}
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 12
			})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 23,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.ConsignmentClientIDFilterComboBox_Label}
					}
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.ConsignmentClientIDFilterComboBox}
					}
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 12
			})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 23,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.AssetTypeIDFilterComboBox_Label}
					}
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.AssetTypeIDFilterComboBox}
					}
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 12
			})

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 23,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.AssetModelIDFilterComboBox_Label}
					}
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29,
					.ViewCells = New List(Of ViewCell) From {
						New ViewCell With {.Control = Me._cfg.Fields.AssetModelIDFilterComboBox}
					}
				}
			)

			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 12
			})

			' Parameterless AddRow appends one more row after the last spacer, with sizing left to
			' the library defaults.
			viewSections(0).ViewColumns(0).AddRow()

			' Second constructor argument is 325, while the fixed rows above add up to 320 px.
			Return New Panel(viewSections, 325)

		End Function

	End Class

End Namespace
