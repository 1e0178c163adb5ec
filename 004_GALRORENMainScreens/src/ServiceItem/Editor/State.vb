' Carries an immutable snapshot of seven flags for the service step editor: add or edit mode, and
' which optional settings can or cannot apply. All values are given in one constructor call. A
' default instance has every flag False.
Namespace ServiceItem.Editor
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property CanNotHaveSoftwareCode As Boolean
    Public ReadOnly Property CanNotHaveTestResultDiff As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasProcessedAssetServiceItem As Boolean
    Public ReadOnly Property IsNotCleaningCheckAndIsNotFunctionalTest As Boolean
    Public ReadOnly Property IsNotTestResultDiff As Boolean

    ''' <summary>
    ''' Parameters share their names with the properties, so Me. is needed to assign the read-only
    ''' properties. That can only happen here.
    ''' </summary>
    Public Sub New(
        ByVal Add As Boolean,
        ByVal CanNotHaveSoftwareCode As Boolean,
        ByVal CanNotHaveTestResultDiff As Boolean,
        ByVal Edit As Boolean,
        ByVal HasProcessedAssetServiceItem As Boolean,
        ByVal IsNotCleaningCheckAndIsNotFunctionalTest As Boolean,
        ByVal IsNotTestResultDiff As Boolean
    )
        Me.Add = Add
        Me.CanNotHaveSoftwareCode = CanNotHaveSoftwareCode
        Me.CanNotHaveTestResultDiff = CanNotHaveTestResultDiff
        Me.Edit = Edit
        Me.HasProcessedAssetServiceItem = HasProcessedAssetServiceItem
        Me.IsNotCleaningCheckAndIsNotFunctionalTest = IsNotCleaningCheckAndIsNotFunctionalTest
        Me.IsNotTestResultDiff = IsNotTestResultDiff
    End Sub

End Structure
End Namespace
