Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ListBoxes

Namespace ServiceContract.Details
Partial Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Every field starts as Nothing, and nothing in this class creates a control, so each getter
    ''' returns Nothing until the screen assigns it. Callers must assign before use or check for
    ''' Nothing. This checkbox alone has no _Label partner, so code that walks checkbox and label
    ''' pairs by name must not expect one for it.
    ''' </summary>
    Private _IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox As CheckBox
    ''' <summary>
    ''' Label and checkbox fields come in pairs, label first, from here down to the IsUseCase4 pair.
    ''' The lone checkbox above breaks that pattern, so there are thirteen checkbox labels for
    ''' fourteen checkboxes, and a loop that indexes labels and checkboxes side by side would fall
    ''' out of step.
    ''' </summary>
    Private _IsBadgeClientReqCheckBox_Label As Label
    Private _IsBadgeClientReqCheckBox As CheckBox
    Private _IsCannibalisePartsCheckBox_Label As Label
    Private _IsCannibalisePartsCheckBox As CheckBox
    Private _IsCheckInPhotoReqCheckBox_Label As Label
    Private _IsCheckInPhotoReqCheckBox As CheckBox
    Private _IsDestructionApprovalDuringProcessingCheckBox_Label As Label
    Private _IsDestructionApprovalDuringProcessingCheckBox As CheckBox
    Private _IsInServiceTestingCheckBox_Label As Label
    Private _IsInServiceTestingCheckBox As CheckBox
    Private _IsLabelClientReqCheckBox_Label As Label
    Private _IsLabelClientReqCheckBox As CheckBox
    Private _IsManufacturerReqCheckBox_Label As Label
    Private _IsManufacturerReqCheckBox As CheckBox
    Private _IsManufacturerSerialNoReqCheckBox_Label As Label
    Private _IsManufacturerSerialNoReqCheckBox As CheckBox
    Private _IsManufactureYearReqCheckBox_Label As Label
    Private _IsManufactureYearReqCheckBox As CheckBox
    Private _IsModuleSerialNoReqCheckBox_Label As Label
    Private _IsModuleSerialNoReqCheckBox As CheckBox
    Private _IsRHDCheckBox_Label As Label
    Private _IsRHDCheckBox As CheckBox
    Private _IsSIMRecoveryAtDestructionCheckBox_Label As Label
    Private _IsSIMRecoveryAtDestructionCheckBox As CheckBox
    Private _IsUseCase4CheckBox_Label As Label
    Private _IsUseCase4CheckBox As CheckBox
    ''' <summary>
    ''' The file list follows the same order as the checkbox pairs, with the label field declared
    ''' before the control it captions.
    ''' </summary>
    Private _FileListBox_Label As Label
    Private _FileListBox As ListBox
    ''' <summary>
    ''' The six grid fields are separate references, and nothing in this class links one to another.
    ''' This includes the model group grid and the model group item grid, and the contract grids
    ''' among themselves. Any master and detail link between them has to be wired by whatever code
    ''' assigns them.
    ''' </summary>
    Private _ServiceContractModelGrid As Grid
    Private _ModelGroupGrid As Grid
    Private _ModelGroupItemGrid As Grid
    Private _ServiceItemGrid As Grid
    Private _ServiceContractItemGrid As Grid
    Private _ServiceContractFileGrid As Grid

    ''' <summary>
    ''' Like every property in this class, the setter only stores the reference. It accepts Nothing
    ''' and raises no change notification. It leaves the previous control undisposed, still on its
    ''' parent and still wired to its events. Whoever swaps in a new control must clean up the old
    ''' one.
    ''' </summary>
    Public Property IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox As CheckBox
        Get
            ' The getter returns the stored reference itself, not a copy, so changes made through
            ' it reach the control the screen placed. Two reads with no set in between return the
            ' same instance.
            Return _IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox
        End Get
        Set(value As CheckBox)
            ' Assigning the control that is already stored is harmless: the field is overwritten
            ' with the same reference and nothing else happens.
            _IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox = value
        End Set
    End Property

    ''' <summary>
    ''' Each _Label property pairs with the control whose name is the same without the suffix.
    ''' Nothing in this class links the two except that name, so rename both together.
    ''' </summary>
    Public Property IsBadgeClientReqCheckBox_Label As Label
        Get
            Return _IsBadgeClientReqCheckBox_Label
        End Get
        Set(value As Label)
            ' Setting a label leaves its checkbox field untouched, and setting the checkbox leaves
            ' the label untouched. A pair can therefore be half assigned, for example a label
            ' present while its checkbox is still Nothing, so test each member of a pair on its
            ' own.
            _IsBadgeClientReqCheckBox_Label = value
        End Set
    End Property

    ''' <summary>
    ''' None of the properties here carries an Implements clause, and Visual Basic needs one to map
    ''' a member to an interface. So none of them satisfies a member of IFields, and a caller
    ''' holding only an IFields reference cannot reach these controls through it.
    ''' </summary>
    Public Property IsBadgeClientReqCheckBox As CheckBox
        Get
            Return _IsBadgeClientReqCheckBox
        End Get
        Set(value As CheckBox)
            _IsBadgeClientReqCheckBox = value
        End Set
    End Property

    Public Property IsCannibalisePartsCheckBox_Label As Label
        Get
            Return _IsCannibalisePartsCheckBox_Label
        End Get
        Set(value As Label)
            _IsCannibalisePartsCheckBox_Label = value
        End Set
    End Property

    Public Property IsCannibalisePartsCheckBox As CheckBox
        Get
            Return _IsCannibalisePartsCheckBox
        End Get
        Set(value As CheckBox)
            _IsCannibalisePartsCheckBox = value
        End Set
    End Property

    Public Property IsCheckInPhotoReqCheckBox_Label As Label
        Get
            Return _IsCheckInPhotoReqCheckBox_Label
        End Get
        Set(value As Label)
            _IsCheckInPhotoReqCheckBox_Label = value
        End Set
    End Property

    Public Property IsCheckInPhotoReqCheckBox As CheckBox
        Get
            Return _IsCheckInPhotoReqCheckBox
        End Get
        Set(value As CheckBox)
            _IsCheckInPhotoReqCheckBox = value
        End Set
    End Property

    Public Property IsDestructionApprovalDuringProcessingCheckBox_Label As Label
        Get
            Return _IsDestructionApprovalDuringProcessingCheckBox_Label
        End Get
        Set(value As Label)
            _IsDestructionApprovalDuringProcessingCheckBox_Label = value
        End Set
    End Property

    ''' <summary>
    ''' Both destruction related flags, this one and the auto approval checkbox at the top, are
    ''' stored exactly like the rest. Any rule that ties their values together must live wherever
    ''' the checkboxes are read.
    ''' </summary>
    Public Property IsDestructionApprovalDuringProcessingCheckBox As CheckBox
        Get
            Return _IsDestructionApprovalDuringProcessingCheckBox
        End Get
        Set(value As CheckBox)
            _IsDestructionApprovalDuringProcessingCheckBox = value
        End Set
    End Property

    Public Property IsInServiceTestingCheckBox_Label As Label
        Get
            Return _IsInServiceTestingCheckBox_Label
        End Get
        Set(value As Label)
            _IsInServiceTestingCheckBox_Label = value
        End Set
    End Property

    Public Property IsInServiceTestingCheckBox As CheckBox
        Get
            Return _IsInServiceTestingCheckBox
        End Get
        Set(value As CheckBox)
            _IsInServiceTestingCheckBox = value
        End Set
    End Property

    Public Property IsLabelClientReqCheckBox_Label As Label
        Get
            Return _IsLabelClientReqCheckBox_Label
        End Get
        Set(value As Label)
            _IsLabelClientReqCheckBox_Label = value
        End Set
    End Property

    Public Property IsLabelClientReqCheckBox As CheckBox
        Get
            Return _IsLabelClientReqCheckBox
        End Get
        Set(value As CheckBox)
            _IsLabelClientReqCheckBox = value
        End Set
    End Property

    Public Property IsManufacturerReqCheckBox_Label As Label
        Get
            Return _IsManufacturerReqCheckBox_Label
        End Get
        Set(value As Label)
            _IsManufacturerReqCheckBox_Label = value
        End Set
    End Property

    Public Property IsManufacturerReqCheckBox As CheckBox
        Get
            Return _IsManufacturerReqCheckBox
        End Get
        Set(value As CheckBox)
            _IsManufacturerReqCheckBox = value
        End Set
    End Property

    Public Property IsManufacturerSerialNoReqCheckBox_Label As Label
        Get
            Return _IsManufacturerSerialNoReqCheckBox_Label
        End Get
        Set(value As Label)
            _IsManufacturerSerialNoReqCheckBox_Label = value
        End Set
    End Property

    Public Property IsManufacturerSerialNoReqCheckBox As CheckBox
        Get
            Return _IsManufacturerSerialNoReqCheckBox
        End Get
        Set(value As CheckBox)
            _IsManufacturerSerialNoReqCheckBox = value
        End Set
    End Property

    Public Property IsManufactureYearReqCheckBox_Label As Label
        Get
            Return _IsManufactureYearReqCheckBox_Label
        End Get
        Set(value As Label)
            _IsManufactureYearReqCheckBox_Label = value
        End Set
    End Property

    Public Property IsManufactureYearReqCheckBox As CheckBox
        Get
            Return _IsManufactureYearReqCheckBox
        End Get
        Set(value As CheckBox)
            _IsManufactureYearReqCheckBox = value
        End Set
    End Property

    Public Property IsModuleSerialNoReqCheckBox_Label As Label
        Get
            Return _IsModuleSerialNoReqCheckBox_Label
        End Get
        Set(value As Label)
            _IsModuleSerialNoReqCheckBox_Label = value
        End Set
    End Property

    Public Property IsModuleSerialNoReqCheckBox As CheckBox
        Get
            Return _IsModuleSerialNoReqCheckBox
        End Get
        Set(value As CheckBox)
            _IsModuleSerialNoReqCheckBox = value
        End Set
    End Property

    Public Property IsRHDCheckBox_Label As Label
        Get
            Return _IsRHDCheckBox_Label
        End Get
        Set(value As Label)
            _IsRHDCheckBox_Label = value
        End Set
    End Property

    Public Property IsRHDCheckBox As CheckBox
        Get
            Return _IsRHDCheckBox
        End Get
        Set(value As CheckBox)
            _IsRHDCheckBox = value
        End Set
    End Property

    Public Property IsSIMRecoveryAtDestructionCheckBox_Label As Label
        Get
            Return _IsSIMRecoveryAtDestructionCheckBox_Label
        End Get
        Set(value As Label)
            _IsSIMRecoveryAtDestructionCheckBox_Label = value
        End Set
    End Property

    Public Property IsSIMRecoveryAtDestructionCheckBox As CheckBox
        Get
            Return _IsSIMRecoveryAtDestructionCheckBox
        End Get
        Set(value As CheckBox)
            _IsSIMRecoveryAtDestructionCheckBox = value
        End Set
    End Property

    Public Property IsUseCase4CheckBox_Label As Label
        Get
            Return _IsUseCase4CheckBox_Label
        End Get
        Set(value As Label)
            _IsUseCase4CheckBox_Label = value
        End Set
    End Property

    ''' <summary>
    ''' This is the last checkbox pair. A new flag needs its own backing field and property, plus a
    ''' _Label field and property if it should match the others. Otherwise it behaves like the
    ''' unpaired checkbox at the top.
    ''' </summary>
    Public Property IsUseCase4CheckBox As CheckBox
        Get
            Return _IsUseCase4CheckBox
        End Get
        Set(value As CheckBox)
            _IsUseCase4CheckBox = value
        End Set
    End Property

    ''' <summary>
    ''' The file list caption uses the same Label type as the checkbox captions, so code that
    ''' handles labels in bulk can treat it like them.
    ''' </summary>
    Public Property FileListBox_Label As Label
        Get
            Return _FileListBox_Label
        End Get
        Set(value As Label)
            _FileListBox_Label = value
        End Set
    End Property

    ''' <summary>
    ''' The file list is the only non-checkbox control here that has a _Label partner.
    ''' </summary>
    Public Property FileListBox As ListBox
        Get
            Return _FileListBox
        End Get
        Set(value As ListBox)
            ' Swapping the file list does not move its items or selection into the new control.
            ' The new list keeps whatever it already held, and the old one keeps its own.
            _FileListBox = value
        End Set
    End Property

    ''' <summary>
    ''' None of the six grids has a label property, unlike the checkboxes and the file list.
    ''' </summary>
    Public Property ServiceContractModelGrid As Grid
        Get
            ' Replacing a grid stores only the new reference. Rows, columns and data binding on
            ' the old grid are not carried over, and the new grid shows whatever it was given
            ' before assignment.
            Return _ServiceContractModelGrid
        End Get
        Set(value As Grid)
            _ServiceContractModelGrid = value
        End Set
    End Property

    Public Property ModelGroupGrid As Grid
        Get
            Return _ModelGroupGrid
        End Get
        Set(value As Grid)
            _ModelGroupGrid = value
        End Set
    End Property

    Public Property ModelGroupItemGrid As Grid
        Get
            Return _ModelGroupItemGrid
        End Get
        Set(value As Grid)
            _ModelGroupItemGrid = value
        End Set
    End Property

    ''' <summary>
    ''' The service item grid and the service contract item grid are distinct fields with no shared
    ''' state here. Filling one never changes the other.
    ''' </summary>
    Public Property ServiceItemGrid As Grid
        Get
            Return _ServiceItemGrid
        End Get
        Set(value As Grid)
            _ServiceItemGrid = value
        End Set
    End Property

    Public Property ServiceContractItemGrid As Grid
        Get
            Return _ServiceContractItemGrid
        End Get
        Set(value As Grid)
            _ServiceContractItemGrid = value
        End Set
    End Property

    Public Property ServiceContractFileGrid As Grid
        Get
            Return _ServiceContractFileGrid
        End Get
        Set(value As Grid)
            ' The file grid and the file list box are unrelated fields in this class. If both are
            ' meant to show the same files, keeping them in step is the caller's job.
            _ServiceContractFileGrid = value
        End Set
    End Property
End Class
End Namespace
