' Carries the values a caller passes when opening the editor. DataBinder reads ClientID on the
' first load. Setting a non-null ClientID also sets HasSpawnCallValue to True, while the other
' flag is set only directly.
Option Explicit On
Option Strict Off
Imports RalnoRo.WinForms.Interfaces


Namespace ExcelImport_ClientAssetImport_TorviNo.Editor

    Public Class SpawnParameters : Implements ISpawnParameters

#Region "Class Level Properties"

        Private _HasSpawnCallValue As Boolean = False
        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        Private _ClientID As Integer? = Nothing

#End Region

#Region "Public Properties"

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' Setting ClientID back to Nothing leaves HasSpawnCallValue unchanged, so once an
                ' ID has been given the flag stays True unless it is reset directly.
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property


#End Region

    End Class

End Namespace
