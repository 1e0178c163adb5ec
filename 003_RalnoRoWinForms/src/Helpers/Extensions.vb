' Extension methods pause and resume painting on Telerik controls, dock windows and layout panels
' by sending WM_SETREDRAW to the window handle. This lets many changes be made without flicker.
' Every SuspendDrawing needs a matching ResumeDrawing, or the control stays unpainted. The
' RadControl and DockWindow overloads let the caller skip the refresh, while the LayoutPanel
' resume always refreshes.
Imports RalnoRo.WinForms.Layout.Panels
Imports Telerik.WinControls
Imports Telerik.WinControls.UI.Docking

Namespace Helpers
Public Module Extensions

  ''' <summary>
  ''' With this message, a wParam of 0 stops redrawing and 1 turns it back on.
  ''' </summary>
  Private Const WM_SETREDRAW = 11

  Private Declare Function SendMessageA Lib "user32" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

  ''' <summary>
  ''' user32 is Windows only; under Mono (no user32) the message is not sent and drawing goes on as usual.
  ''' </summary>
  Public Function SendMessage(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ' On any other platform nothing is sent and the function returns 0.
    If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return SendMessageA(hWnd, wMsg, wParam, lParam)
  End Function

  <System.Runtime.CompilerServices.Extension()> Sub ResumeDrawing(ByVal Target As RadControl, Redraw As Boolean)
    SendMessage(Target.Handle, WM_SETREDRAW, 1, 0)
    ' Turning redraw back on does not repaint by itself. Refresh draws whatever changed while
    ' painting was off.
    If Redraw Then Target.Refresh()
  End Sub

  <System.Runtime.CompilerServices.Extension()> Sub SuspendDrawing(ByVal Target As RadControl)
    SendMessage(Target.Handle, WM_SETREDRAW, 0, 0)
  End Sub

  <System.Runtime.CompilerServices.Extension()> Sub ResumeDrawing(ByVal Target As RadControl)
    ResumeDrawing(Target, True)
  End Sub

  <System.Runtime.CompilerServices.Extension()> Sub ResumeDrawing(ByVal Target As DockWindow, Redraw As Boolean)
    SendMessage(Target.Handle, WM_SETREDRAW, 1, 0)
    If Redraw Then Target.Refresh()
  End Sub

  <System.Runtime.CompilerServices.Extension()> Sub SuspendDrawing(ByVal Target As DockWindow)
    SendMessage(Target.Handle, WM_SETREDRAW, 0, 0)
  End Sub

  <System.Runtime.CompilerServices.Extension()> Sub ResumeDrawing(ByVal Target As DockWindow)
    ResumeDrawing(Target, True)
  End Sub

  <System.Runtime.CompilerServices.Extension()> Sub SuspendDrawing(ByVal Target As LayoutPanel)
    SendMessage(Target.Handle, WM_SETREDRAW, 0, 0)
  End Sub

  <System.Runtime.CompilerServices.Extension()> Sub ResumeDrawing(ByVal Target As LayoutPanel)
    SendMessage(Target.Handle, WM_SETREDRAW, 1, 0)
    Target.Refresh()
  End Sub


End Module
End Namespace
