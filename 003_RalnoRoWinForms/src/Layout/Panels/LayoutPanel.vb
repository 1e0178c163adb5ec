' A table layout panel that turns view definitions into nested grids. Each section becomes a child
' panel, each column in a section a child of that, and each row in a column a child of that; each
' cell then puts its control, or a viewer for its report, into a column of the row panel. AddPanel
' appends a column style and a row style to the parent for each child. Fixed turns any AutoSize
' size other than 100 into an absolute one. A second constructor hosts a tab strip instead.
' FindPanelById searches the built tree by Id, and stretchy IManualResize controls are told when
' their row panel resizes.
Imports System.Drawing
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ReportViewers
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces

Namespace Layout.Panels
    Public Class LayoutPanel
        Inherits TableLayoutPanel

#Region "Private Properties"

        Private _isDisposed As Boolean = False

#End Region

#Region "Public Properties"

        Public Property Id As String

        ''' <summary>
        ''' Walks the current form's active control two container levels down. If a level is not a
        ''' ContainerControl (the cast throws) or is Nothing, it falls back to the form's own active
        ''' control.
        ''' </summary>
        Public ReadOnly Property ActiveControl As Control
            Get
                Try
                    Dim formActiveControl As ContainerControl = CType(DirectCast(App.MainForm.CurrentForm, ContainerControl).ActiveControl, ContainerControl)
                    Dim innerActiveControl As ContainerControl = CType(formActiveControl.ActiveControl, ContainerControl)
                    Return innerActiveControl.ActiveControl
                Catch ex As Exception
                    Return DirectCast(App.MainForm.CurrentForm, ContainerControl).ActiveControl
                End Try
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Shared setup that the other constructors run first: the panel fills its parent, has no
        ''' margin or padding, and is double buffered with user painting and a redraw on every
        ''' resize.
        ''' </summary>
        Public Sub New()
            Padding = New Padding(0)
            Margin = New Padding(0)
            TabStop = False
            DoubleBuffered = True
            AutoScroll = False
            Dock = DockStyle.Fill
            AutoSize = False
            AutoSizeMode = AutoSizeMode.GrowAndShrink
            MyBase.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
            MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub New(tabs As TabStrip, Optional padding As Padding? = Nothing)
            Me.New()
            ColumnCount = 1
            RowCount = 1
            ' Nothing keeps the zero padding that New() set.
            If Not padding Is Nothing _
                Then _
                Me.Padding = padding

            Controls.Add(tabs.TabDock)
        End Sub

        Public Sub New(viewSections As List(Of ViewSection), Optional padding As Padding? = Nothing)
            Me.New
            ColumnCount = 1
            RowCount = (viewSections.Count - 1)
            If Not padding Is Nothing _
                Then _
                Me.Padding = padding
            For sectionCounter As Integer = 0 To viewSections.Count - 1
                Dim viewSection As ViewSection = viewSections(sectionCounter)
                ' The section panel sits in row sectionCounter, column 0, and gets one column for
                ' each view column.
                Dim sectionPanel As LayoutPanel = AddPanel(viewSection, Me, sectionCounter, 0, 1, viewSection.ViewColumns.Count)
                For columnCounter As Integer = 0 To viewSection.ViewColumns.Count - 1
                    Dim viewColumn As ViewColumn = viewSection.ViewColumns(columnCounter)
                    ' The column panel sits in column columnCounter of the section panel and gets
                    ' one more row than it has view rows.
                    Dim columnPanel As LayoutPanel = AddPanel(viewColumn, sectionPanel, 0, columnCounter, viewColumn.ViewRows.Count + 1)
                    Dim rowCounter As Integer = 0
                    Do Until rowCounter = viewColumn.ViewRows.Count
                        Dim viewRow As ViewRow = viewColumn.ViewRows(rowCounter)
                        ' A row with no cells still gets one column, because a count of 0 becomes
                        ' 1.
                        Dim rowPanel As LayoutPanel = AddPanel(viewRow, columnPanel, rowCounter, 0, 1, IIf(viewRow.ViewCells.Count <> 0, viewRow.ViewCells.Count, 1))
                        For cellCounter As Integer = 0 To viewRow.ViewCells.Count - 1
                            Dim viewCell As ViewCell = viewRow.ViewCells(cellCounter)
                            ' One column style is appended per cell in cell order, so style n
                            ' lines up with the cell placed at column n.
                            rowPanel.ColumnStyles.Add(New ColumnStyle(Fixed(viewCell.WidthSizeType, viewCell.Width), viewCell.Width))
                            If Not viewCell.Control Is Nothing _
                                Then
                                If Not viewCell.Padding Is Nothing _
                                    Then _
                                    viewCell.Control.Padding = viewCell.Padding
                                rowPanel.Controls.Add(viewCell.Control, cellCounter, 0)
                                If TypeOf viewCell.Control Is Controls.Base.BaseControl _
                                    AndAlso DirectCast(viewCell.Control, Controls.Base.BaseControl).IsStretchy _
                                    Then
                                    If TypeOf viewCell.Control Is IManualResize _
                                        Then
                                        ' Removing before adding keeps a single handler on the row
                                        ' panel, even when several stretchy cells share the row.
                                        RemoveHandler rowPanel.Resize, AddressOf Control_Resized
                                        AddHandler rowPanel.Resize, AddressOf Control_Resized
                                    End If
                                    ' A stretchy control in a row of absolute height takes that
                                    ' row's height.
                                    If viewRow.HeightSizeType = SizeType.Absolute Then _
                                        viewCell.Control.Height = viewRow.Height
                                End If
                            Else
                                ' A cell without a control but with a report gets a report
                                ' viewer's control in the same column.
                                If Not viewCell.Report Is Nothing _
                                    Then _
                                    rowPanel.Controls.Add(New ReportViewer(New ReportHelper(viewCell.Report)).Control, cellCounter, 0)
                            End If
                        Next
                        rowCounter += 1
                    Loop
                Next
            Next
        End Sub

        ''' <summary>
        ''' Searches depth first: the root itself is checked, then each child in order, and the
        ''' first match wins. An empty id returns Nothing at once, and the root defaults to this
        ''' panel.
        ''' </summary>
        Public Function FindPanelById(id As String, Optional rootControl As Control = Nothing) As LayoutPanel
            If rootControl Is Nothing Then rootControl = Me
            If id = String.Empty Then Return Nothing
            If TypeOf rootControl Is LayoutPanel Then
                Dim childPanel As LayoutPanel = rootControl
                If childPanel.Id = id Then Return childPanel
            End If
            For Each childControl As Control In rootControl.Controls
                Dim searchedControl As Control = FindPanelById(id, childControl)
                If searchedControl IsNot Nothing _
                    Then Return searchedControl
            Next
            Return Nothing
        End Function

        Public Sub ResetScrollbars()
            ' Only direct child Panels that scroll are reset to the top-left; deeper ones are not
            ' visited.
            For Each childPanel As Panel In Controls.OfType(Of Panel)()
                If childPanel.AutoScroll Then childPanel.AutoScrollPosition = New Point(0, 0)
            Next
        End Sub

        ''' <summary>
        ''' Only the first IManualResize child of the resized row panel gets Resized; any later ones
        ''' are skipped by Exit For.
        ''' </summary>
        Private Sub Control_Resized(sender As Object, e As EventArgs)
            For Each child As Object In CType(sender, TableLayoutPanel).Controls
                If TypeOf child Is IManualResize _
                    Then
                    DirectCast(child, IManualResize).Resized()
                    Exit For
                End If
            Next
        End Sub

#Region "Private Methods"

        ''' <summary>
        ''' A view item sized AutoSize that names a size of its own (a 41 high header row, a 30 wide
        ''' button cell, the filter panel columns that the main form's collapse and expand switch by
        ''' their width) takes that size: the controls here report no size of their own to fit. One
        ''' left at the default 100 fits its content.
        ''' </summary>
        Private Shared Function Fixed(sizeType As SizeType, size As Integer) As SizeType
            ' AutoSize 41 becomes Absolute 41, while AutoSize 100 stays AutoSize; Percent and
            ' Absolute pass through unchanged.
            Return If(sizeType = SizeType.AutoSize AndAlso size <> 100, SizeType.Absolute, sizeType)
        End Function

        Private Function AddPanel(viewItem As BaseViewItem, parentViewPanel As LayoutPanel, Optional parentRowIndex As Integer? = 0, Optional parentColumnIndex As Integer? = 0, Optional panelRowCount As Integer? = 1, Optional panelColumnCount As Integer? = 1) As LayoutPanel

            ' Styles are appended to the parent in the order children are added, one column style
            ' and one row style per child.
            parentViewPanel.ColumnStyles.Add(New ColumnStyle(Fixed(viewItem.WidthSizeType, viewItem.Width), viewItem.Width))
            parentViewPanel.RowStyles.Add(New RowStyle(Fixed(viewItem.HeightSizeType, viewItem.Height), viewItem.Height))

            ' Anchored on all four sides, the child stretches to fill its cell.
            Dim childPanel As New LayoutPanel() With {.RowCount = panelRowCount, .ColumnCount = panelColumnCount, .Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)}

            If Not viewItem.ForeColor Is Nothing _
                Then _
                childPanel.ForeColor = viewItem.ForeColor
            If Not viewItem.BackColor Is Nothing _
                Then _
                childPanel.BackColor = viewItem.BackColor
            If Not viewItem.Padding Is Nothing _
                Then _
                childPanel.Padding = viewItem.Padding
            ' An empty Id leaves the child's Id as Nothing, so FindPanelById cannot match it.
            If viewItem.Id <> "" Then childPanel.Id = viewItem.Id

            ' Controls.Add takes the column before the row.
            parentViewPanel.Controls.Add(childPanel, parentColumnIndex, parentRowIndex)
            Return childPanel
        End Function

#End Region

    End Class
End Namespace
