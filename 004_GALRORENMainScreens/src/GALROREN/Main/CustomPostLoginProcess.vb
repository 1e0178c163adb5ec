' Relabels two menu sections in both the left and top menus of the main form after login, but only
' when the active app instance is THN.
Imports GALROREN.Main.Screens
Imports GALROREN.Common
Namespace Global.GALROREN.Main
Public Module CustomPostLoginProcess
    Public Sub SetCustomSettings()
        If Helpers.APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.THN Then

            My.Forms.MainForm.LeftMenu.SetMenuSectionText("DestructionDispatch", "Dispatch")
            My.Forms.MainForm.LeftMenu.SetMenuSectionText("OrdersForeignAssets", "Orders")

            ' Top menu labels are given as HTML, with a u tag underlining one letter of each
            ' label.
            My.Forms.MainForm.TopMenu.SetMenuSectionText("DestructionDispatch", "<html>Dispatc<u>h</u></html>")
            My.Forms.MainForm.TopMenu.SetMenuSectionText("OrdersForeignAssets", "<html><u>O</u>rders</html>")
        End If
    End Sub
End Module
End Namespace
