' Holds the state behind the FileRef editor: a module with the shared cached record, a Fields
' class with the screen controls and bound values, and SpawnParameters carrying values from the
' caller. The Fields constructor builds the header labels, the Close, Save and Delete buttons and
' three text boxes, each with its permission settings, and DataBinder reads and writes these
' properties. SCREENDATA.IsValid drops a missing or expired cache entry, so after a False result
' CacheItem is Nothing. The SpawnParameters setters raise HasSpawnCallValue as soon as any
' property receives a non-null value.
Imports System.ComponentModel
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Forms.Editor
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports Label = RalnoRo.WinForms.Controls.Labels.Label
Imports Button = RalnoRo.WinForms.Controls.Buttons.Button

Namespace FileRef.Editor
   ''' <summary>
   ''' A Module's members are shared, so every editor instance in the process sees the same
   ''' CacheItem.
   ''' </summary>
   Module SCREENDATA

      Public Property CacheItem() As CacheItem

      ''' <summary>
      ''' Returns False when there is no entry, and clears the entry when the data layer no longer
      ''' holds its ID or its expiry is not after now; an expiry exactly equal to the current time
      ''' counts as expired. Or does not short-circuit, so both tests always run.
      ''' </summary>
      Public Function IsValid() As Boolean
         If CacheItem Is Nothing Then Return False
         If Not APSV.DataLayer.FileRef.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
         End If

         Return True
      End Function

   End Module


   Public Class Fields
      Implements IFields

      Private ReadOnly _cfg As Configuration

      Public Sub New(configuration As Configuration)
         Me._cfg = configuration

         HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Save Photo / Video File"
         }
         HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
         }


         MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
         }

         ' Save and Delete are marked as data actions, unlike Close.
         MainSaveButton = New Button With {
           .IsDataAction = True,
           .Caption = "&Save",
           .Height = 29,
           .DefaultTabStop = False
         }

         'Add any special security controls……
         MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"


         MainDeleteButton = New Button() With {
           .IsDataAction = True,
           .Caption = "&Delete",
           .Height = 29,
           .DefaultTabStop = False
         }

         'Add any special security controls……
         MainDeleteButton.ControlPermissions.SecurityGroup = "Universal Full Access"


         ' Required, yet read-only by design permission; DataBinder fills it only from the cached
         ' record.
         FileExtensionTextBox = New NonMaskedTextBox With {
            .Name = "FileExtensionTextBox",
            .IsRequired = True,
            .Height = 23
         }

         'Add any special security controls……
         FileExtensionTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
         FileExtensionTextBox.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]


         ' The only editable field on the screen, limited to 1000 characters; its label's asterisk
         ' matches IsRequired.
         FileNameTextBox = New NonMaskedTextBox With {
                .Name = "FileNameTextBox",
                .IsRequired = True,
                .MaxLength = 1000,
                .Height = 23
         }

         'Add any special security controls……
         FileNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
         FileNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

         FileNameTextBox_Label = New Label With {
            .Caption = "File Name: *"
         }
         'Add any special security controls……
         FileNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"


         ' Neither required nor editable; DataBinder fills it only from the cached record.
         FileSizeTextTextBox = New NonMaskedTextBox With {
                .Name = "FileSizeTextTextBox",
                .Height = 23
         }

         'Add any special security controls……
         FileSizeTextTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
         FileSizeTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]


      End Sub

      Property HeaderPanelTitleLabel As Label
      Property HeaderPanelSubTitleLabel As Label
      ''' <summary>
      ''' Not created by the constructor, so it stays Nothing unless assigned elsewhere.
      ''' </summary>
      Property HeaderPanelUserInfoLabel As Label
      Property AppScreenID As System.Int32? = 4757
      Property MainSaveButton As Button
      Property MainCancelButton As Button
      Property MainDeleteButton As Button

      ''' <summary>
      ''' Record values with no control of their own; DataBinder fills them and Main_Save sends all
      ''' but SourceFilePath.
      ''' </summary>
      Property [ClientID] As Integer? = Nothing
      Property [FileChecksum] As String = Nothing
      Property [FileRefID] As Integer? = Nothing
      Property [FileSizeMB] As Decimal? = Nothing
      Property [FileSubTypeID] As Integer? = Nothing
      Property [SourceFilePath] As String = Nothing
      Property [FileExtensionTextBox] As NonMaskedTextBox
      Property [FileNameTextBox_Label] As Label
      Property [FileNameTextBox] As NonMaskedTextBox
      Property [FileSizeTextTextBox] As NonMaskedTextBox
   End Class

   Public Class SpawnParameters
      Implements ISpawnParameters

      ''' <summary>
      ''' Only ever set to True by the setters below; assigning Nothing afterwards does not reset
      ''' it.
      ''' </summary>
      Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

      ''' <summary>
      ''' Nothing in this class sets this flag.
      ''' </summary>
      Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

      Private _ClientID As Integer? = Nothing
      Public Property ClientID As Integer?
         Get
            Return _ClientID
         End Get
         Set(ByVal value As Integer?)
            _ClientID = value
            ' For example, ClientID = 5 stores 5 and sets the flag; ClientID = Nothing stores
            ' Nothing and leaves the flag as it was.
            If value.HasValue Then
               HasSpawnCallValue = True
            End If
         End Set
      End Property

      Private _FileName As String = Nothing
      Public Property FileName As String
         Get
            Return _FileName
         End Get
         Set(ByVal value As String)
            _FileName = value
            ' Same rule for reference values: any non-null string sets the flag.
            If value IsNot Nothing Then
               HasSpawnCallValue = True
            End If
         End Set
      End Property

      Private _FileSubTypeID As Integer? = Nothing
      Public Property FileSubTypeID As Integer?
         Get
            Return _FileSubTypeID
         End Get
         Set(ByVal value As Integer?)
            _FileSubTypeID = value
            ' Same rule as ClientID: only a value with HasValue raises the flag.
            If value.HasValue Then
               HasSpawnCallValue = True
            End If
         End Set
      End Property

      Private _SourceFilePath As String = Nothing
      Public Property SourceFilePath As String
         Get
            Return _SourceFilePath
         End Get
         Set(ByVal value As String)
            _SourceFilePath = value
            ' SourceFilePath follows the FileName rule: any non-null string raises the flag.
            If value IsNot Nothing Then
               HasSpawnCallValue = True
            End If
         End Set
      End Property

   End Class


End Namespace
