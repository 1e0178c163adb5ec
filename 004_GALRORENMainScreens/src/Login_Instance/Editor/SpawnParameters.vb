Imports RalnoRo.WinForms.Interfaces

Namespace Login_Instance.Editor
''' <summary>
''' The credentials object the login fills in; MainForm reads it back after the dialog closes.
''' </summary>
Public Class SpawnParameters : Implements ISpawnParameters

    ''' <summary>
    ''' Starts False and becomes True only through the LoginCredentials setter below.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class changes it, so it stays False.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _loginCredentials As GALROREN.Main.Models.LoginCredentials
    Public Property LoginCredentials As GALROREN.Main.Models.LoginCredentials
        Get
            Return _loginCredentials
        End Get
        Set(value As GALROREN.Main.Models.LoginCredentials)
            _loginCredentials = value
            ' A Nothing value is stored but leaves HasSpawnCallValue as it was, so once the flag
            ' is raised it stays True.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
