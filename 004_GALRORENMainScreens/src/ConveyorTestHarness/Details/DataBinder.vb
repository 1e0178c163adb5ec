' Puts the screen's text boxes and check box back to a blank starting state while the
' configuration is not yet initialised, and gives both unique-identifier boxes fresh GUID strings.
' RefreshControls sets the WFSV event flag around these writes and then clears IsDirty.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings

Namespace ConveyorTestHarness.Details


  Public Class DataBinder

#Region "Constructor...."

    Public Sub New(ByVal configuration As Configuration)

      ' Holds the configuration whose Fields are written and whose IsInitialised value decides
      ' whether any reset happens.
      _cfg = configuration

    End Sub

#End Region

#Region "Properties...."

    Private ReadOnly _cfg As Configuration

    Private _IsDirty As Boolean = False
    Public Property IsDirty() As Boolean
      Get
        Return _IsDirty
      End Get
      Set(value As Boolean)
        _IsDirty = value
      End Set
    End Property

#End Region


#Region "Methods...."


#Region "Bind..."

    Public Sub RefreshControls()

      With _cfg.Fields

        WFSV.IsSuppressEvents = True

        ' When IsInitialised is True, all four blocks are skipped, so the fields keep their values
        ' and only the flag toggle and IsDirty reset take effect.
        If _cfg.IsInitialised = False Then
          .LoginResponseTextBox.Value = Nothing
          .PasswordTextBox.Value = Nothing
          .UsernameTextBox.Value = Nothing
          .ConveyorModeResponseTextBox.Value = Nothing
          .AssetCheckInResponseTextBox.Value = Nothing
          .AssetModelTextBox.Value = Nothing
          .AssetSerialNoTextBox.Value = Nothing
          .BadgeTextBox.Value = Nothing
          .HasAttachedAssetCheckBox.IsChecked = False
          .LabelTextBox.Value = Nothing
          .ManufacturerTextBox.Value = Nothing
          .ManufacturerSerialNoTextBox.Value = Nothing
          .ManufactureYearTextBox.Value = Nothing
          .ModuleSerialNoTextBox.Value = Nothing
          .UniqueIdentifierTextBox.Value = Nothing
          .ReSortAssetSerialNoTextBox.Value = Nothing
          .ReSortResponseTextBox.Value = Nothing
          .ReSortUniqueIdentifierTextBox.Value = Nothing
        End If

        If _cfg.IsInitialised = False Then
          .HasAttachedAssetCheckBox.IsChecked = False
        End If

        If _cfg.IsInitialised = False Then
          ' Each refresh before initialisation gets a new GUID, so two such refreshes give
          ' different identifiers, and this value differs from the re-sort one.
          .UniqueIdentifierTextBox.Value = System.Guid.NewGuid().ToString()
        End If

        If _cfg.IsInitialised = False Then
          .ReSortUniqueIdentifierTextBox.Value = System.Guid.NewGuid().ToString()
        End If

        WFSV.IsSuppressEvents = False

        ' Set to False on every call, whether or not the fields were reset.
        Me.IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region "Controls..."

#End Region


#End Region


  End Class


End Namespace
