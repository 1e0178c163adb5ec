Namespace Constants

    ''' <summary>What the user did that makes a screen refresh its control permissions.</summary>
    Public Enum UserInteractionType
        ''' <summary>
        ''' Values are implicit: None is 0 and each following member one more, so Cancel is 7,
        ''' ControlValueChange 8 and LeaveGrid 43; inserting a member in this run renumbers every
        ''' later one, while the aliases below follow by name.
        ''' </summary>
        None
        Load
        Refresh
        ValueChanged
        ControlLeave
        Edit
        Grid
        Cancel
        ' Other kinds the screens tell apart (each its own value).
        ControlValueChange
        Standard
        ExtendedWithEsc
        GridRowValueChange
        FileListBox
        Both
        User_Grid
        User_Control
        User_Multi
        User_Unknow
        SelectedTabChanged
        GridChanged
        Add
        View
        Modal
        NonModal
        Control
        GridEditInline
        OpenForm
        GridOpenForm
        Save
        GridRow
        CancelButton
        DataLoad
        CancelButtonClick
        Click
        Drag
        DragAndClick
        GridCellClickButtonAction
        GridButtonClickNonAction
        GridButtonUnmodal
        DatabaseUpdate
        Delete
        Reactive
        EnterFromGrid
        LeaveGrid
        ' Other names the screens use for one of the kinds above.
        All = None
        Always = None
        Any = None
        AppInteraction = None
        Form = None
        [Global] = None
        Logical = None
        Neutral = None
        NoAction = None
        NonGrid = None
        NonSpecific = None
        Normal = None
        NotApplicable = None
        NotSet = None
        NotSpecified = None
        NotValueChanged = None
        Other = None
        OtherSystemEvent = None
        Programmatic = None
        ProgrammaticUpdate = None
        Screen = None
        Undefined = None
        Unspecified = None
        User = None
        UserInteraction = None
        ''' <summary>
        ''' All of these equal Refresh (2); a handler matching Reset also matches ScreenRefresh.
        ''' </summary>
        DataRefresh = Refresh
        FormRefresh = Refresh
        OnScreenRefresh = Refresh
        RefreshComplete = Refresh
        Refreshed = Refresh
        Refreshing = Refresh
        RefreshPanels = Refresh
        Reset = Refresh
        ScreenRefresh = Refresh
        ScreenRefreshComplete = Refresh
        ''' <summary>
        ''' These equal ControlLeave (4), Focus and EnterDetail included.
        ''' </summary>
        ControlLostFocus = ControlLeave
        EnterDetail = ControlLeave
        Focus = ControlLeave
        Leave = ControlLeave
        LostFocus = ControlLeave
        ''' <summary>
        ''' These equal ValueChanged (3); ValueChange is this value, but ControlValueChange (8) and
        ''' GridRowValueChange (11) are separate kinds.
        ''' </summary>
        AutoPost = ValueChanged
        CascadeFromForeignControls = ValueChanged
        ChangeFocus = ValueChanged
        Change = ValueChanged
        Changed = ValueChanged
        ChangingKey = ValueChanged
        ComboBox = ValueChanged
        ControlValueSelected = ValueChanged
        ControlValueSelectedAndValueChanged = ValueChanged
        DataChange = ValueChanged
        DataUpdate = ValueChanged
        DataValueChanged = ValueChanged
        DropDown = ValueChanged
        FieldChange = ValueChanged
        FieldDataEntry = ValueChanged
        General_Change = ValueChanged
        ItemSelectedValueChanged = ValueChanged
        Modified = ValueChanged
        NativeSelection = ValueChanged
        OnChanges = ValueChanged
        Optional_Clicking_Selecting_Or_Leaving = ValueChanged
        SelectFilter = ValueChanged
        SelectionChanged = ValueChanged
        TextChanged = ValueChanged
        ToggleFieldChanged = ValueChanged
        Update = ValueChanged
        UserSelection = ValueChanged
        ValueChange = ValueChanged
        ''' <summary>
        ''' These equal Cancel (7); CancelButton (30) and CancelButtonClick (32) stay distinct.
        ''' </summary>
        Abort = Cancel
        CancelChanges = Cancel
        Clear = Cancel
        Close = Cancel
        Undo = Cancel
        ''' <summary>
        ''' These equal Load (1); DataLoad (31) is a different kind, which Data below aliases.
        ''' </summary>
        DataBinding = Load
        DataInitialisation = Load
        Init = Load
        Initial = Load
        Initialisation = Load
        Initialise = Load
        Loaded = Load
        NewState = Load
        Retrieve = Load
        ScreenInitialise = Load
        ScreenLoad = Load
        Started = Load
        ''' <summary>
        ''' These equal Click (33).
        ''' </summary>
        Button = Click
        ControlAction = Click
        MessageBox = Click
        DataEdit = Edit
        Edited = Edit
        Editing = Edit
        ''' <summary>
        ''' These equal GridChanged (19), not Grid (6) or GridRow (29).
        ''' </summary>
        CellValueChanged = GridChanged
        ComboBoxGrid = GridChanged
        DataGrid = GridChanged
        GridActivity = GridChanged
        GridChange = GridChanged
        GridDataChange = GridChanged
        GridEdit = GridChanged
        SelectGrid = GridChanged
        ''' <summary>
        ''' These equal View (21).
        ''' </summary>
        Disabled = View
        NonEditable = View
        [ReadOnly] = View
        FileList = FileListBox
        Data = DataLoad
        DataSave = Save
        Saved = Save
    End Enum

End Namespace
