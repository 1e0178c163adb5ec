' Holds two optional IDs and sets the ISpawnParameters flag HasSpawnCallValue whenever either
' receives a value; these setters never reset the flag.
Imports RalnoRo.WinForms.Interfaces

Namespace FailureCategory.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Both flags start False, and this class never changes HasVisibleFilterSpawnCallValue.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Public Property FailureCategoryID As Integer?
            Set(value As Integer?)
                _FailureCategoryID = value
                ' Assigning Nothing stores Nothing but leaves the flag as it was: setting 5 and
                ' then Nothing keeps HasSpawnCallValue True.
                If value.HasValue Then CType(Me, ISpawnParameters).HasSpawnCallValue = True
            End Set
            Get
                Return _FailureCategoryID
            End Get
        End Property

        Public Property ServiceItemTypeID As Integer?
            Set(value As Integer?)
                _ServiceItemTypeID = value
                If value.HasValue Then CType(Me, ISpawnParameters).HasSpawnCallValue = True
            End Set
            Get
                Return _ServiceItemTypeID
            End Get
        End Property

        Private _FailureCategoryID As Integer?
        Private _ServiceItemTypeID As Integer?

    End Class

End Namespace
