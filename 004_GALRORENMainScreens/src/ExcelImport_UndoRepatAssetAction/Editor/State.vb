' Holds the screen mode computed by BusinessLogic.GetState: Add when no ClientID is loaded and
' Edit when one is, so exactly one flag is True.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.User

Namespace ExcelImport_UndoRepatAssetAction.Editor

    Public Structure State

        Public ReadOnly Property Add As Boolean

        Public ReadOnly Property Edit As Boolean

        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)

            Me.Add = Add
            Me.Edit = Edit

        End Sub


    End Structure

End Namespace
