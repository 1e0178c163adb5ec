' Wraps MessageBox.Show so each prompt uses WFSV.AppTitle as its caption, is owned by the main
' form's current form, and has its text passed through ErrorHelper.FormatError. The public methods
' pick the buttons, icon and default button, then call the private Show.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace Helpers
Public Module MessageBoxHelper

#Region " Declarations "
#End Region 'Declarations

#Region " Events "
#End Region 'Events

#Region " Properties "
#End Region 'Properties

#Region " Public Methods "

  Public Sub ShowOK(messagePrompt As String, Optional showExclamation As Boolean = False)
    ' showExclamation picks the Exclamation icon over Information.
    Show(messagePrompt, WFSV.AppTitle, MessageBoxButtons.OK, IIf(showExclamation, MessageBoxIcon.Exclamation, MessageBoxIcon.Information), MessageBoxDefaultButton.Button1)
  End Sub

  Public Function ShowOKCancel(messagePrompt As String) As DialogResult
    ' Cancel is the default, so pressing Enter does not confirm.
    Dim defaultButton = MessageBoxDefaultButton.Button2

    Return Show(messagePrompt, WFSV.AppTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, defaultButton)
  End Function

  Public Function ShowYesNo(messagePrompt As String, Optional defaultToYes As Boolean = False) As DialogResult
    ' No is the default unless defaultToYes moves it to Yes.
    Dim defaultButton = MessageBoxDefaultButton.Button2
    If defaultToYes Then
      defaultButton = MessageBoxDefaultButton.Button1
    End If

    Return Show(messagePrompt, WFSV.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, defaultButton)
  End Function

  Public Function ShowYesNoCancel(messagePrompt As String) As DialogResult
    ' Button3 is Cancel, so pressing Enter dismisses without answering.
    Dim defaultButton = MessageBoxDefaultButton.Button3

    Return Show(messagePrompt, WFSV.AppTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, defaultButton)
  End Function

#End Region 'Public Methods

#Region " Private Methods "

  Private Function Show(messagePrompt As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
    ' Passing the owner window keeps the box in front of the current form.
    Return MessageBox.Show(App.MainForm.CurrentForm, ErrorHelper.FormatError(messagePrompt), caption, buttons, icon, defaultButton)
  End Function

#End Region 'Private Methods

End Module
End Namespace
