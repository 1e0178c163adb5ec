' Carries optional values for spawning the SalesOrderLine_WorkReq editor under the
' ISpawnParameters contract. Setting IsCloseOnSave to True, or either ID to a non-Nothing value,
' also raises HasSpawnCallValue, so a consumer can tell that some value was supplied. No setter
' ever lowers that flag.
Namespace SalesOrderLine_WorkReq.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


#Region "New by Defaults"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Properties And Declarations"

    Private _HasSpawnCallValue As Boolean = False
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(value As Boolean)
            _HasSpawnCallValue = value
        End Set
    End Property

    ''' <summary>
    ''' No setter in this class touches this flag, so it stays False unless assigned directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _IsCloseOnSave As Boolean? = False
    Public Property IsCloseOnSave As Boolean?
        Get
            Return _IsCloseOnSave
        End Get
        Set(value As Boolean?)
            _IsCloseOnSave = value
            ' Nothing and False both skip this block, so only True raises the flag.
            If value Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
    Private _ReverseRepairParentAssetInstanceID As Integer? = Nothing
    Public Property ReverseRepairParentAssetInstanceID As Integer?
        Get
            Return _ReverseRepairParentAssetInstanceID
        End Get
        Set(value As Integer?)
            _ReverseRepairParentAssetInstanceID = value
            ' Assigning Nothing leaves the flag unchanged. For example, setting 5 and then Nothing
            ' leaves HasSpawnCallValue True with the ID cleared.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
    Private _SalesOrderLineID As Integer? = Nothing
    Public Property SalesOrderLineID As Integer?
        Get
            Return _SalesOrderLineID
        End Get
        Set(value As Integer?)
            _SalesOrderLineID = value
            ' Follows the same rule as the other ID: any non-Nothing value, including 0, raises
            ' the flag.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
#End Region


End Class
End Namespace
