' Holds the values a caller passes when opening the sales order line selector. It raises
' HasSpawnCallValue whenever a meaningful value is assigned, so the interface consumer can tell
' whether any spawn input was given.
Imports RalnoRo.WinForms

Namespace SalesOrderLine_Processing.Selector
    Public Class SpawnParameters
        Implements WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _IsAutoSelect As Boolean? = False
        Public Property IsAutoSelect As Boolean?
            Get
                Return _IsAutoSelect
            End Get
            Set(value As Boolean?)
                _IsAutoSelect = value

                ' A Nothing value compares to Nothing, which If treats as false, so only an
                ' explicit True raises the flag; setting False or Nothing never clears it.
                If value = True Then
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

                ' Any ID, including 0, raises the flag, and the flag stays True if the ID is later
                ' set back to Nothing.
                If value Is Nothing = False Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property


    End Class
End Namespace
