' Supplies the screen-specific steps that BusinessLogic calls around the add-photo and add-video
' dialogs and on key presses. The PreNav steps capture media through CameraHelper and store its
' path in Fields.SourceFilePath, which BusinessLogic then passes to the file reference editor. The
' PostNav steps link the file reference produced by the dialog to this asset service item by
' saving an AssetServiceFile record, then refresh the screen.
Imports GALROREN.Common.Structures
Imports System.ComponentModel
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.AssetServiceItem_File.Editor
Imports GALROREN.Main.Screens.FileRef.Editor
Imports GALROREN.Main.Screens.Workflow.Editor

Namespace AssetServiceItem_File.Editor
Public Class CustomMethods
Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration
  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' A cancelled capture returns a cancel result. A failed capture returns an error carrying the
  ''' helper's message. Only a successful capture sets the path.
  ''' </summary>
  Friend Function Main_ADDPHOTOBUTTON_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
    With _cfg.Fields
      Dim result = CameraHelper.CameraCapture(CameraHelper.CaptureType.Photo)
      If result.IsCancelled Then
        Return New CustomMethodCancel
      ElseIf Not result.Success Then
        Return New CustomMethodError(result.ErrorMessage)
      End If

      .SourceFilePath = result.FilePath

    End With
    Return New CustomMethodSuccess()
  End Function

  ''' <summary>
  ''' Same as the photo PreNav, but captures video.
  ''' </summary>
  Friend Function Main_ADDVIDEOBUTTON_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
    With _cfg.Fields
      Dim result = CameraHelper.CameraCapture(CameraHelper.CaptureType.Video)
      If result.IsCancelled Then
        Return New CustomMethodCancel
      ElseIf Not result.Success Then
        Return New CustomMethodError(result.ErrorMessage)
      End If

      .SourceFilePath = result.FilePath

    End With
    Return New CustomMethodSuccess()
  End Function

  Friend Function Main_ADDPHOTOBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As FileRef.Editor.Fields) As ICustomMethodResult
    With _cfg.Fields
      ' Saves with no AssetServiceFileID, linking the current item to the FileRefID the dialog
      ' returned. A failed save becomes the error result, and the screen is refreshed only on
      ' success.
      Dim asfresult = GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.Save(AssetServiceFileID:=Nothing, AssetServiceItemID:=.AssetServiceItemID,
                                                                              FileRefID:=dialogFields.FileRefID)
      'if success then update the datafor the row, othersie give the user error
      If Not asfresult.Success Then
        Return New CustomMethodError(asfresult)
      End If
      _cfg.Refresh()
    End With
    Return New CustomMethodSuccess
  End Function

  Friend Function Main_ADDVIDEOBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As FileRef.Editor.Fields) As ICustomMethodResult
    With _cfg.Fields
      ' Same save and refresh as the photo PostNav.
      Dim asfresult = GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.Save(AssetServiceFileID:=Nothing, AssetServiceItemID:=.AssetServiceItemID,
                                                                              FileRefID:=dialogFields.FileRefID)
      'if success then update the datafor the row, othersie give the user error
      If Not asfresult.Success Then
        Return New CustomMethodError(asfresult)
      End If
      _cfg.Refresh()
    End With
    Return New CustomMethodSuccess
  End Function
  ''' <summary>
  ''' F1 and F2 highlight the add-photo and add-video buttons. DoEvents lets the form process
  ''' pending messages, such as the repaint, straight away.
  ''' </summary>
  Friend Sub KeyDown(e As KeyEventArgs)
    With _cfg.Fields
      Select Case e.KeyCode
        Case Keys.F1
          .Main_AddPhotoButton.Highlight()
          Application.DoEvents()
        Case Keys.F2
          .Main_AddVideoButton.Highlight()
          Application.DoEvents()
      End Select
    End With
  End Sub
End Class
End Namespace
