Imports GALROREN.Main.Screens.AssetServiceItem
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators
Namespace AssetServiceItem.Editor
Public Class View
Private ReadOnly _cfg As Configuration

Public Sub New(config As Configuration)
    _cfg = config
End Sub

Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Dim sections As New List(Of ViewSection)

    Dim s1 As New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88}
    sections.Add(s1)
    sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
    sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
    sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

    sections.Add(New ViewSection)
    sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
    sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = GetMainPanel(), .Padding = New Windows.Forms.Padding(5, 0, 5, 0)}
        }})

    Dim layout = New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing)
    layout.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
    Return layout
End Function

Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    ' Creating Layout
    Dim s1 As New List(Of ViewSection)

    Dim sect1 As New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 484}
    s1.Add(sect1)

    s1(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceItemFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceItemFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompositeFailureCodeTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompositeFailureCodeTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_ShowFailureCategoryButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PreTestResultTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PreTestResultTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PostTestResultTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PostTestResultTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SoftwareCodeTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SoftwareCodeTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RepairSuccessYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RepairSuccessYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SIMIMEINoTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SIMIMEINoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CannibalisePartsYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CannibalisePartsYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 124})
    s1(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditAssetServiceItem_FileButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 145})
    s1(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetServiceItemStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetServiceItemStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
    s1(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
    s1(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 124})
    s1(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditAssetServiceItem_PrevButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
    s1(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditAssetServiceItem_NextButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
    ' Section
    s1.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
    s1(1).AddViewColumn(New ViewColumn() With {.Padding = New Windows.Forms.Padding(5, 0, 5, 10)})
    s1(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
    s1(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})
    s1(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
    s1(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
    s1(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 10, 0)})
    s1(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 0, 0)})

    Return New RalnoRo.WinForms.Layout.Panels.Panel(s1, Nothing, Nothing)
End Function
End Class
End Namespace
