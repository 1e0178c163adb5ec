Imports RalnoRo.WinForms.Security

Namespace Contact_RepatAssetAllOwnerRecipient.List
    ''' <summary>
    ''' Screen logic for the contact list; every handler reports failures through the configuration
    ''' it was created with.
    ''' Written after DestructionPermit.List's business logic (a list with one grid and no filters).
    ''' </summary>
    Public Class BusinessLogic

#Region "Fields"
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructor"
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Any exception here becomes an abort on the configuration. The Finally block reports the
        ''' abort flag whatever set it, so an abort raised earlier by another step is also handled
        ''' here.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                ' *** Add any customisations before KeyDown code here ***

                With _cfg
                    Select Case e.KeyCode
                        Case System.Windows.Forms.Keys.F11

                        Case System.Windows.Forms.Keys.C
                            If e.Alt Then

                            End If

                    End Select

                End With
                ' *** Add any customisations after KeyDown code here ***

            Catch sdex As GALROREN.Common.Structures.ScreenDataException
                ' *** NOTIFY USER OF SCREEN DATA ERROR(S) ***
                _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

            Catch ex As Exception
                ' *** PROCESSING WILL BE ABORTED - NOTIFY USER OF CRITICAL ERROR ***
                _cfg.SetAbortAndClose(ex)

            Finally
                ' *** CHECK FOR & PROCESS CRITICAL ERRORS (ABORT PROCESSING) ***
                If _cfg.IsAbortAndClose Then
                    ' **** CFG function sets the IsAbortAndClose flag ****
                    MainForm.ScreenCriticalError(_cfg)                  '<-- Finally code block

                End If

            End Try

        End Sub

        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            'DON'T REMOVE - TOOLBAR COUPLING FOR COG/CM/GFI/IF ETC...
            If Not _cfg.Fields.Grid.IsInitialised Then
                ' The grid is initialised before its IsDirty flag and permissions are read below.
                _cfg.Fields.Grid.Initialise()

            End If

            ' Reloads on the first show, while the grid holds merged error rows (Refresh_Grid sets
            ' IsDirty for them), or when the cached data is not valid. Otherwise the rows already
            ' on the grid are kept.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse (Not Grid_DATA.IsValid) Then
                ' *** Job Data  ***
                _cfg.DataBinder.Refresh_Grid()

                ' set runtime permission when returning to screen 
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Edit

            End If

            'DON'T REMOVE - TOOLBAR COUPLING FOR COG/CM/GFI/IF ETC...

        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            ' Rows without a ClientID open nothing.
            If buttonName = "GRID_EDITCLIENTBUTTON" AndAlso row(Fields.Grid_Columns.ClientID) IsNot Nothing Then
                RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Client.Details.Configuration), New Client.Details.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID)})
            End If
        End Sub
#End Region

    End Class
End Namespace
