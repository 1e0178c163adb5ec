' Connects an editor's controls to the methods that react to them, and defines a fixed set of
' Boolean flags for the editor's situation. Controller does all its work in its constructor. It
' takes each control from config.Fields and a handler method from config.BusinessLogic, then
' subscribes the handler to one event of that control, keeping no reference of its own. After
' that, user actions on the controls flow straight into BusinessLogic methods. State is a value
' type whose 28 flags are set once at construction and only read afterwards, so a changed
' situation needs a new State.
Imports RalnoRo.WinForms.Controls

Namespace SalesOrderLine_CheckIn.Editor


  ''' <summary>
  ''' Holds no fields, so an instance matters only for the subscriptions its constructor makes.
  ''' Those subscriptions outlive the instance, because the controls' events keep delegates to
  ''' BusinessLogic methods and not to the Controller.
  ''' </summary>
  Public Class Controller


    ''' <summary>
    ''' config.Fields, config.BusinessLogic and every control named below must be set before this
    ''' runs. A Nothing among them makes the statement that reaches it throw, leaving the earlier
    ''' handlers attached and the later ones not. Each AddHandler adds a new subscription, so
    ''' constructing twice for the same config makes every event run its handler twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        
      ' With evaluates config once, but .Fields and .BusinessLogic are read again on every
      ' statement. AddressOf binds each delegate to the BusinessLogic object present at that
      ' moment, so replacing config.BusinessLogic later does not redirect events already wired.
      With config
      
        ' -- RalnoRo --
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        ' Each of the three photo buttons gets its own handler. Nothing here orders add, clear and
        ' view; each click goes straight to its own method.
        AddHandler .Fields.Main_AddPhotoButton.Click, AddressOf .BusinessLogic.Main_AddPhotoButton_Click
        AddHandler .Fields.Main_ClearPhotoButton.Click, AddressOf .BusinessLogic.Main_ClearPhotoButton_Click
        AddHandler .Fields.Main_ViewPhotoButton.Click, AddressOf .BusinessLogic.Main_ViewPhotoButton_Click
        AddHandler .Fields.Main_AddStockCageButton.Click, AddressOf .BusinessLogic.Main_AddStockCageButton_Click
        ' A text box wired on both TextChanged and Validated gets two kinds of call. TextChanged
        ' fires on every edit, including text set from code. Validated fires once focus leaves the
        ' box and validation was not cancelled. For example, typing three characters and tabbing
        ' away raises TextChanged three times and Validated once.
        AddHandler .Fields.AssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoTextBox_TextChanged
        AddHandler .Fields.AssetSerialNoTextBox.Validated, AddressOf .BusinessLogic.AssetSerialNoTextBox_Validated
        ' Combo boxes are wired on SelectedValueChanged rather than a text event, so these
        ' handlers react to a change of the chosen value.
        AddHandler .Fields.AssetTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.BadgeClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BadgeClientIDComboBox_SelectedValueChanged
        AddHandler .Fields.CleanAtCheckInYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.DuplicateTextTextBox.TextChanged, AddressOf .BusinessLogic.DuplicateTextTextBox_TextChanged
        AddHandler .Fields.DuplicateTextTextBox.Validated, AddressOf .BusinessLogic.DuplicateTextTextBox_Validated
        AddHandler .Fields.LabelClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LabelClientIDComboBox_SelectedValueChanged
        AddHandler .Fields.ManufacturerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDComboBox_SelectedValueChanged
        AddHandler .Fields.ManufacturerSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.ManufacturerSerialNoTextBox_TextChanged
        AddHandler .Fields.ManufacturerSerialNoTextBox.Validated, AddressOf .BusinessLogic.ManufacturerSerialNoTextBox_Validated
        AddHandler .Fields.ManufactureYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearComboBox_SelectedValueChanged
        AddHandler .Fields.ModuleSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.ModuleSerialNoTextBox_TextChanged
        AddHandler .Fields.ModuleSerialNoTextBox.Validated, AddressOf .BusinessLogic.ModuleSerialNoTextBox_Validated
        AddHandler .Fields.NoOfCapsTextBox.TextChanged, AddressOf .BusinessLogic.NoOfCapsTextBox_TextChanged
        AddHandler .Fields.NoOfCapsTextBox.Validated, AddressOf .BusinessLogic.NoOfCapsTextBox_Validated
        AddHandler .Fields.RepairAtCheckInYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.ReverseRepairYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReverseRepairYNAnswerIDComboBox_SelectedValueChanged
        ' SIMIMEINoTextBox is wired only on TextChanged, as are
        ' StockLayerStockLocationNameTextBox, LayerCountTextBox and
        ' SuggestedParentStockLocationFullNameTextBox. Their handlers run on each edit, and no
        ' handler here runs when focus leaves them.
        AddHandler .Fields.SIMIMEINoTextBox.TextChanged, AddressOf .BusinessLogic.SIMIMEINoTextBox_TextChanged
        AddHandler .Fields.SIMRecoveredYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SIMRecoveredYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.StockCageStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_TextChanged
        AddHandler .Fields.StockCageStockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_Validated
        AddHandler .Fields.StockLayerStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLayerStockLocationNameTextBox_TextChanged
        ' ToggleStateChanged belongs to the imported check box control, not to the standard
        ' CheckedChanged event. Its handler runs each time the duplicate check-in box changes
        ' state.
        AddHandler .Fields.IsDuplicateCheckInCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsDuplicateCheckInCheckBox_ToggleStateChanged
        AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
        AddHandler .Fields.SuggestedParentStockLocationFullNameTextBox.TextChanged, AddressOf .BusinessLogic.SuggestedParentStockLocationFullNameTextBox_TextChanged

        ' Wired the same way as the other combo boxes. This combo also gets its own Enter-key
        ' handler further down.
        AddHandler .Fields.AssetModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDComboBox_SelectedValueChanged

        ' EnterKeyPressed is an event of the imported controls, not of standard WinForms. Fourteen
        ' controls get an Enter handler, each with its own method, and pressing Enter in any other
        ' control above reaches none of them. A control with both an Enter handler and a change
        ' handler can raise both, since they are separate events.
        AddHandler .Fields.AssetSerialNoTextBox.EnterKeyPressed, AddressOf .BusinessLogic.AssetSerialNoTextBox_EnterKeyPressed
        AddHandler .Fields.AssetTypeIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.AssetTypeIDComboBox_EnterKeyPressed
        AddHandler .Fields.BadgeClientIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.BadgeClientIDComboBox_EnterKeyPressed
        AddHandler .Fields.CleanAtCheckInYNAnswerIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.CleanAtCheckInYNAnswerIDComboBox_EnterKeyPressed
        AddHandler .Fields.LabelClientIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.LabelClientIDComboBox_EnterKeyPressed
        AddHandler .Fields.ManufacturerIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.ManufacturerIDComboBox_EnterKeyPressed
        AddHandler .Fields.ManufactureYearComboBox.EnterKeyPressed, AddressOf .BusinessLogic.ManufactureYearComboBox_EnterKeyPressed
        AddHandler .Fields.ModuleSerialNoTextBox.EnterKeyPressed, AddressOf .BusinessLogic.ModuleSerialNoTextBox_EnterKeyPressed
        AddHandler .Fields.RepairAtCheckInYNAnswerIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.RepairAtCheckInYNAnswerIDComboBox_EnterKeyPressed
        AddHandler .Fields.ReverseRepairYNAnswerIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.ReverseRepairYNAnswerIDComboBox_EnterKeyPressed
        AddHandler .Fields.StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_EnterKeyPressed
        AddHandler .Fields.StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf .BusinessLogic.StockLayerStockLocationNameTextBox_EnterKeyPressed
        AddHandler .Fields.LayerCountTextBox.EnterKeyPressed, AddressOf .BusinessLogic.LayerCountTextBox_EnterKeyPressed
        AddHandler .Fields.AssetModelIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.AssetModelIDComboBox_EnterKeyPressed

      End With
    
    End Sub


  End Class


  ''' <summary>
  ''' Being a Structure, each assignment or argument pass copies all the flags. A method that
  ''' receives a State cannot change its caller's copy, and with read-only properties no copy
  ''' changes after construction. New State() with no arguments is still allowed for a Structure and
  ''' gives every flag False.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' Takes all 28 flags by position, in the same alphabetical order as the fields. Because every
    ''' parameter is Boolean, swapping two arguments still compiles, so named arguments such as
    ''' IsNotScreenValid:=True keep calls readable. Paired flags, such as HasAssetMatchTypeID and
    ''' HasNoAssetMatchTypeID, are stored exactly as passed; nothing here checks that they agree.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal AssetModelID_HasNoModuleSerialNo As Boolean, ByVal Edit As Boolean, ByVal HasAssetID As Boolean, ByVal HasAssetMatchTypeID As Boolean, ByVal HasNoAssetMatchTypeID As Boolean, ByVal HasNoAssetTypeID As Boolean, ByVal HasNoFileRefID As Boolean, ByVal HasNoSalesOrderID As Boolean, ByVal HasSuggestedStockCageStockLocationID As Boolean, ByVal IsGasRegulator As Boolean, ByVal IsGasRegulatorAndNotStockCageStockLocationName_IsInternal As Boolean, ByVal IsNotBadgeClientReq As Boolean, ByVal IsNotCheckInPhotoReq As Boolean, ByVal IsNotCleanAtCheckInReq As Boolean, ByVal IsNotDuplicateCheckIn As Boolean, ByVal IsNotLabelClientReq As Boolean, ByVal IsNotManufacturerSerialNoReq As Boolean, ByVal IsNotModuleSerialNoReq As Boolean, ByVal IsNotNoOfCapsReq As Boolean, ByVal IsNotRepairAtCheckInReq As Boolean, ByVal IsNotReverseRepair As Boolean, ByVal IsNotScreenValid As Boolean, ByVal IsNotSIMRecoveredReq As Boolean, ByVal IsNotStockCageAndLayerReq As Boolean, ByVal SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved As Boolean, ByVal SalesOrderMode_IsGasRegulatorCheckIn As Boolean, ByVal SIMRecoveredYNAnswerID_IsNo As Boolean)
      ' Each parameter has the same name as a property, and inside this constructor the bare name
      ' means the parameter. That is why the assignments write the underscore-prefixed fields;
      ' assigning to the bare name would change only the parameter and leave the field False.
      _Add = Add
      _AssetModelID_HasNoModuleSerialNo = AssetModelID_HasNoModuleSerialNo
      _Edit = Edit
      _HasAssetID = HasAssetID
      _HasAssetMatchTypeID = HasAssetMatchTypeID
      _HasNoAssetMatchTypeID = HasNoAssetMatchTypeID
      _HasNoAssetTypeID = HasNoAssetTypeID
      _HasNoFileRefID = HasNoFileRefID
      _HasNoSalesOrderID = HasNoSalesOrderID
      _HasSuggestedStockCageStockLocationID = HasSuggestedStockCageStockLocationID
      _IsGasRegulator = IsGasRegulator
      _IsGasRegulatorAndNotStockCageStockLocationName_IsInternal = IsGasRegulatorAndNotStockCageStockLocationName_IsInternal
      _IsNotBadgeClientReq = IsNotBadgeClientReq
      _IsNotCheckInPhotoReq = IsNotCheckInPhotoReq
      _IsNotCleanAtCheckInReq = IsNotCleanAtCheckInReq
      _IsNotDuplicateCheckIn = IsNotDuplicateCheckIn
      _IsNotLabelClientReq = IsNotLabelClientReq
      _IsNotManufacturerSerialNoReq = IsNotManufacturerSerialNoReq
      _IsNotModuleSerialNoReq = IsNotModuleSerialNoReq
      _IsNotNoOfCapsReq = IsNotNoOfCapsReq
      _IsNotRepairAtCheckInReq = IsNotRepairAtCheckInReq
      _IsNotReverseRepair = IsNotReverseRepair
      _IsNotScreenValid = IsNotScreenValid
      _IsNotSIMRecoveredReq = IsNotSIMRecoveredReq
      _IsNotStockCageAndLayerReq = IsNotStockCageAndLayerReq
      _SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved = SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved
      _SalesOrderMode_IsGasRegulatorCheckIn = SalesOrderMode_IsGasRegulatorCheckIn
      _SIMRecoveredYNAnswerID_IsNo = SIMRecoveredYNAnswerID_IsNo
    End Sub


    ''' <summary>
    ''' The backing fields are written only by the constructor, which makes each State unchangeable
    ''' once built.
    ''' </summary>
    Private _Add As Boolean


    ''' <summary>
    ''' Gets Add status.
    ''' </summary>
    Public ReadOnly Property Add() As Boolean
      Get
        ' Returns the stored value without working anything out. It reflects the situation when
        ' the State was built, even if the controls have changed since.
        Return _Add
      End Get
    End Property


    Private _AssetModelID_HasNoModuleSerialNo As Boolean


    ''' <summary>
    ''' Gets AssetModelID_HasNoModuleSerialNo status.
    ''' </summary>
    Public ReadOnly Property AssetModelID_HasNoModuleSerialNo() As Boolean
      Get
        Return _AssetModelID_HasNoModuleSerialNo
      End Get
    End Property


    ''' <summary>
    ''' _Add and _Edit are separate fields, and nothing here makes them exclusive. A State with both
    ''' True, or both False, can be built.
    ''' </summary>
    Private _Edit As Boolean


    ''' <summary>
    ''' Gets Edit status.
    ''' </summary>
    Public ReadOnly Property Edit() As Boolean
      Get
        Return _Edit
      End Get
    End Property


    Private _HasAssetID As Boolean


    ''' <summary>
    ''' Gets HasAssetID status.
    ''' </summary>
    Public ReadOnly Property HasAssetID() As Boolean
      Get
        Return _HasAssetID
      End Get
    End Property


    Private _HasAssetMatchTypeID As Boolean


    ''' <summary>
    ''' Gets HasAssetMatchTypeID status.
    ''' </summary>
    Public ReadOnly Property HasAssetMatchTypeID() As Boolean
      Get
        Return _HasAssetMatchTypeID
      End Get
    End Property


    ''' <summary>
    ''' Kept apart from _HasAssetMatchTypeID rather than derived from it. A reader should not assume
    ''' one is always the negation of the other.
    ''' </summary>
    Private _HasNoAssetMatchTypeID As Boolean


    ''' <summary>
    ''' Gets HasNoAssetMatchTypeID status.
    ''' </summary>
    Public ReadOnly Property HasNoAssetMatchTypeID() As Boolean
      Get
        Return _HasNoAssetMatchTypeID
      End Get
    End Property


    Private _HasNoAssetTypeID As Boolean


    ''' <summary>
    ''' Gets HasNoAssetTypeID status.
    ''' </summary>
    Public ReadOnly Property HasNoAssetTypeID() As Boolean
      Get
        Return _HasNoAssetTypeID
      End Get
    End Property


    Private _HasNoFileRefID As Boolean


    ''' <summary>
    ''' Gets HasNoFileRefID status.
    ''' </summary>
    Public ReadOnly Property HasNoFileRefID() As Boolean
      Get
        Return _HasNoFileRefID
      End Get
    End Property


    Private _HasNoSalesOrderID As Boolean


    ''' <summary>
    ''' Gets HasNoSalesOrderID status.
    ''' </summary>
    Public ReadOnly Property HasNoSalesOrderID() As Boolean
      Get
        Return _HasNoSalesOrderID
      End Get
    End Property


    Private _HasSuggestedStockCageStockLocationID As Boolean


    ''' <summary>
    ''' Gets HasSuggestedStockCageStockLocationID status.
    ''' </summary>
    Public ReadOnly Property HasSuggestedStockCageStockLocationID() As Boolean
      Get
        Return _HasSuggestedStockCageStockLocationID
      End Get
    End Property


    Private _IsGasRegulator As Boolean


    ''' <summary>
    ''' Gets IsGasRegulator status.
    ''' </summary>
    Public ReadOnly Property IsGasRegulator() As Boolean
      Get
        Return _IsGasRegulator
      End Get
    End Property


    ''' <summary>
    ''' Stores a combined condition as one value chosen by the caller. It is not computed from
    ''' _IsGasRegulator, so the two can disagree if passed that way.
    ''' </summary>
    Private _IsGasRegulatorAndNotStockCageStockLocationName_IsInternal As Boolean


    ''' <summary>
    ''' Gets IsGasRegulatorAndNotStockCageStockLocationName_IsInternal status.
    ''' </summary>
    Public ReadOnly Property IsGasRegulatorAndNotStockCageStockLocationName_IsInternal() As Boolean
      Get
        Return _IsGasRegulatorAndNotStockCageStockLocationName_IsInternal
      End Get
    End Property


    ''' <summary>
    ''' Flags named IsNot...Req read False in a default State, so New State() reports every one of
    ''' these as False.
    ''' </summary>
    Private _IsNotBadgeClientReq As Boolean


    ''' <summary>
    ''' Gets IsNotBadgeClientReq status.
    ''' </summary>
    Public ReadOnly Property IsNotBadgeClientReq() As Boolean
      Get
        Return _IsNotBadgeClientReq
      End Get
    End Property


    Private _IsNotCheckInPhotoReq As Boolean


    ''' <summary>
    ''' Gets IsNotCheckInPhotoReq status.
    ''' </summary>
    Public ReadOnly Property IsNotCheckInPhotoReq() As Boolean
      Get
        Return _IsNotCheckInPhotoReq
      End Get
    End Property


    Private _IsNotCleanAtCheckInReq As Boolean


    ''' <summary>
    ''' Gets IsNotCleanAtCheckInReq status.
    ''' </summary>
    Public ReadOnly Property IsNotCleanAtCheckInReq() As Boolean
      Get
        Return _IsNotCleanAtCheckInReq
      End Get
    End Property


    Private _IsNotDuplicateCheckIn As Boolean


    ''' <summary>
    ''' Gets IsNotDuplicateCheckIn status.
    ''' </summary>
    Public ReadOnly Property IsNotDuplicateCheckIn() As Boolean
      Get
        Return _IsNotDuplicateCheckIn
      End Get
    End Property


    Private _IsNotLabelClientReq As Boolean


    ''' <summary>
    ''' Gets IsNotLabelClientReq status.
    ''' </summary>
    Public ReadOnly Property IsNotLabelClientReq() As Boolean
      Get
        Return _IsNotLabelClientReq
      End Get
    End Property


    Private _IsNotManufacturerSerialNoReq As Boolean


    ''' <summary>
    ''' Gets IsNotManufacturerSerialNoReq status.
    ''' </summary>
    Public ReadOnly Property IsNotManufacturerSerialNoReq() As Boolean
      Get
        Return _IsNotManufacturerSerialNoReq
      End Get
    End Property


    Private _IsNotModuleSerialNoReq As Boolean


    ''' <summary>
    ''' Gets IsNotModuleSerialNoReq status.
    ''' </summary>
    Public ReadOnly Property IsNotModuleSerialNoReq() As Boolean
      Get
        Return _IsNotModuleSerialNoReq
      End Get
    End Property


    Private _IsNotNoOfCapsReq As Boolean


    ''' <summary>
    ''' Gets IsNotNoOfCapsReq status.
    ''' </summary>
    Public ReadOnly Property IsNotNoOfCapsReq() As Boolean
      Get
        Return _IsNotNoOfCapsReq
      End Get
    End Property


    Private _IsNotRepairAtCheckInReq As Boolean


    ''' <summary>
    ''' Gets IsNotRepairAtCheckInReq status.
    ''' </summary>
    Public ReadOnly Property IsNotRepairAtCheckInReq() As Boolean
      Get
        Return _IsNotRepairAtCheckInReq
      End Get
    End Property


    Private _IsNotReverseRepair As Boolean


    ''' <summary>
    ''' Gets IsNotReverseRepair status.
    ''' </summary>
    Public ReadOnly Property IsNotReverseRepair() As Boolean
      Get
        Return _IsNotReverseRepair
      End Get
    End Property


    ''' <summary>
    ''' Like the other negative flags, this is False in a default State. A State built with no
    ''' arguments therefore does not report the screen as IsNotScreenValid.
    ''' </summary>
    Private _IsNotScreenValid As Boolean


    ''' <summary>
    ''' Gets IsNotScreenValid status.
    ''' </summary>
    Public ReadOnly Property IsNotScreenValid() As Boolean
      Get
        Return _IsNotScreenValid
      End Get
    End Property


    Private _IsNotSIMRecoveredReq As Boolean


    ''' <summary>
    ''' Gets IsNotSIMRecoveredReq status.
    ''' </summary>
    Public ReadOnly Property IsNotSIMRecoveredReq() As Boolean
      Get
        Return _IsNotSIMRecoveredReq
      End Get
    End Property


    Private _IsNotStockCageAndLayerReq As Boolean


    ''' <summary>
    ''' Gets IsNotStockCageAndLayerReq status.
    ''' </summary>
    Public ReadOnly Property IsNotStockCageAndLayerReq() As Boolean
      Get
        Return _IsNotStockCageAndLayerReq
      End Get
    End Property


    ''' <summary>
    ''' Holds only the combined result of the conditions in its name, not the separate parts. Code
    ''' that needs one part alone cannot recover it from this flag.
    ''' </summary>
    Private _SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved As Boolean


    ''' <summary>
    ''' Gets SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved status.
    ''' </summary>
    Public ReadOnly Property SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved() As Boolean
      Get
        Return _SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved
      End Get
    End Property


    ''' <summary>
    ''' Separate from _IsGasRegulator; one carries the SalesOrderMode_ prefix and the other does
    ''' not. The structure keeps them as independent values that may differ.
    ''' </summary>
    Private _SalesOrderMode_IsGasRegulatorCheckIn As Boolean


    ''' <summary>
    ''' Gets SalesOrderMode_IsGasRegulatorCheckIn status.
    ''' </summary>
    Public ReadOnly Property SalesOrderMode_IsGasRegulatorCheckIn() As Boolean
      Get
        Return _SalesOrderMode_IsGasRegulatorCheckIn
      End Get
    End Property


    ''' <summary>
    ''' Held as a copy. Nothing here links it to SIMRecoveredYNAnswerIDComboBox, so changing that
    ''' combo does not alter an existing State; a new State must be built to reflect it.
    ''' </summary>
    Private _SIMRecoveredYNAnswerID_IsNo As Boolean


    ''' <summary>
    ''' Gets SIMRecoveredYNAnswerID_IsNo status.
    ''' </summary>
    Public ReadOnly Property SIMRecoveredYNAnswerID_IsNo() As Boolean
      Get
        Return _SIMRecoveredYNAnswerID_IsNo
      End Get
    End Property
  End Structure


End Namespace
