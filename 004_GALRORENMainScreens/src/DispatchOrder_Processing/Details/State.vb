' An immutable set of six condition flags, fixed when the structure is constructed. Nothing in
' these files reads them. A default State has every flag False.
Option Explicit On
Option Infer Off
Option Strict On


Namespace DispatchOrder_Processing.Details
    Public Structure State

        Public ReadOnly Property HasInvalidGrid As Boolean
        Public ReadOnly Property HasNoStockCageStockLocationID As Boolean
        Public ReadOnly Property IsEmpty As Boolean
        Public ReadOnly Property IsNotActive As Boolean
        Public ReadOnly Property IsNotValid As Boolean
        Public ReadOnly Property IsNotWholeStockCage As Boolean

        ''' <summary>
        ''' Parameters share their property names, so Me is what distinguishes the target property
        ''' in each assignment.
        ''' </summary>
        Public Sub New(HasInvalidGrid As Boolean, _
                       HasNoStockCageStockLocationID As Boolean, _
                       IsEmpty As Boolean, _
                       IsNotActive As Boolean, _
                       IsNotValid As Boolean, _
                       IsNotWholeStockCage As Boolean)

            'Members
            Me.HasInvalidGrid = HasInvalidGrid
            Me.HasNoStockCageStockLocationID = HasNoStockCageStockLocationID
            Me.IsEmpty = IsEmpty
            Me.IsNotActive = IsNotActive
            Me.IsNotValid = IsNotValid
            Me.IsNotWholeStockCage = IsNotWholeStockCage

        End Sub

    End Structure
End Namespace
