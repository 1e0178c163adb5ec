' A borderless Telerik scrollable panel that hosts one LayoutPanel built from view sections.
' Passing scrollBarHeight turns on vertical scrolling with that minimum height and widens the
' vertical scrollbar by 2 pixels, with a 2 pixel right margin. SynchronizeScrollbars ignores the
' Minimum/Maximum range error and logs and shows any other error.
Imports System.Drawing
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Namespace Layout.Panels

    Public Class Panel
        Inherits RadScrollablePanel

        Public Sub New()

            Padding = New Padding(0)
            Margin = New Padding(0)
            TabStop = False
            DoubleBuffered = True
            AutoScroll = False
            PanelElement.Border.Width = 0
            Dock = DockStyle.Fill
            ' A maximum of 0 by 0 sets no size limit.
            MaximumSize = New Size(0, 0)
            AutoSize = False

            MyBase.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
            MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub New(viewSections As List(Of ViewSection), Optional scrollBarHeight As Integer? = Nothing, Optional padding As Padding = Nothing)
            Me.New
            If Not scrollBarHeight Is Nothing _
                Then
                AutoScroll = True
                ' The width is 0, so scrolling is driven only by height: a scrollbar appears once
                ' the client area is shorter than scrollBarHeight.
                MyBase.AutoScrollMinSize = New Size(0, scrollBarHeight)
                MyBase.VerticalScrollbar.ScrollBarElement.Margin = New Padding(0, 0, 2, 0)
                MyBase.VerticalScrollbar.Width += 2
            End If
            ' An omitted padding is the all-zero Padding structure. It reaches LayoutPanel as a
            ' value rather than Nothing, so zero padding is applied explicitly.
            Controls.Add(New LayoutPanel(viewSections, padding))
        End Sub

        Protected Overrides Sub SynchronizeScrollbars(scrollPoint As Point)
            Try
                MyBase.SynchronizeScrollbars(scrollPoint)
            Catch e As Exception
                ' The match is on message text. Such range errors are dropped silently; anything
                ' else is logged with the panel name and shown to the user.
                If Not e.Message.Contains("'Value' must be between 'Minimum' and 'Maximum'") _
                    Then
                    Dim errorMessage As String = $"An error occurred while resizing the Layout Panel '{Name}'"
                    App.MainForm.LogHandledWindowsException("Panel.Resize", errorMessage, Name, e)
                    MessageBoxHelper.ShowOK(errorMessage, False)
                End If
            End Try
        End Sub
    End Class
End Namespace
