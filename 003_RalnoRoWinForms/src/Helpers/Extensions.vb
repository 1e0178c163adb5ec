Imports RalnoRo.WinForms.Layout.Panels
Imports Telerik.WinControls
Imports Telerik.WinControls.UI.Docking

Namespace Helpers
Module Extensions

  ''' <summary>
  ''' For WM_SETREDRAW, wParam 0 stops repainting and 1 resumes it.
  ''' </summary>
  Private Const WM_SETREDRAW = 11

  Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

  ''' <summary>
  ''' Every SuspendDrawing needs a matching ResumeDrawing, or the control stays unpainted. With
  ''' Redraw False, nothing repaints until the next invalidation.
  ''' </summary>
  <System.Runtime.CompilerServices.Extension()> Sub ResumeDrawing(ByVal Target As RadControl, Redraw As Boolean)
    SendMessage(Target.Handle, WM_SETREDRAW, 1, 0)
    If Redraw Then Target.Refresh()
  End Sub

  <System.Runtime.CompilerServices.Extension()> Sub SuspendDrawing(ByVal Target As RadControl)
    SendMessage(Target.Handle, WM_SETREDRAW, 0, 0)
  End Sub

  ''' <summary>
  ''' This overload always repaints after resuming.
  ''' </summary>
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

  ''' <summary>
  ''' The LayoutPanel overload has no Redraw option and always refreshes.
  ''' </summary>
  <System.Runtime.CompilerServices.Extension()> Sub ResumeDrawing(ByVal Target As LayoutPanel)
    SendMessage(Target.Handle, WM_SETREDRAW, 1, 0)
    Target.Refresh()
  End Sub


End Module
End Namespace
