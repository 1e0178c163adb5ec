' Holds shared view settings: compile-time debug switches, string keys naming the screen's panels,
' fixed pixel sizes for filter panels and controls, and a user32 SendMessage declaration with the
' WM_SETREDRAW message number for switching a window's redrawing on and off.
Imports System.Windows.Forms

Namespace Constants
    Public Module View

        Public Const CONTROL_DEBUGGING As Boolean = False
        Public Const LAYOUT_DEBUGGING As Boolean = False
        Public Const PANEL_DEBUGGING As Boolean = False


        ''' <summary>
        ''' Unlike the sizes below, these panel keys are ordinary public fields, not Const, so any
        ''' code can reassign them.
        ''' </summary>
        Public FILTER_PANEL As String = "FILTER_PANEL"
        Public EXPANDED_FILTER_PANEL As String = "EXPANDED_FILTER_PANEL"
        Public COLLAPSED_FILTER_PANEL As String = "COLLAPSED_FILTER_PANEL"
        Public HEADER_PANEL As String = "HEADER_PANEL"
        Public CONTENT_PANEL As String = "CONTENT_PANEL"
        Public SCREEN_PANEL As String = "SCREEN_PANEL"

        Public Const EXPANDED_FILTER_PANEL_WIDTH As Integer = 215
        Public Const COLLAPSED_FILTER_PANEL_WIDTH As Integer = 40
        Public Const FILTER_PANEL_HEADER_HEIGHT As Integer = 41
        Public Const CONTROL_HEIGHT As Integer = 23
        Public Const TALL_CONTROL_HEIGHT As Integer = 29
        Friend Const WM_SETREDRAW As Integer = 11
        Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    End Module
End Namespace
