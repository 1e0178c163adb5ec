' Connects the dialog's two main buttons to BusinessLogic: clicking save runs
' MainSaveButton_Click, which performs the import, and clicking cancel runs CancelButton_Click.
' The wiring happens once, in the constructor, which needs Fields and BusinessLogic to exist
' already, so Configuration.Initialise creates the Controller after both.
Option Explicit On
Imports RalnoRo.WinForms.Settings

Namespace ExcelImport_SalesOrderLine.Editor

  #Region "CLASS: Controller"

  Public Class Controller
    ' CONTROLLER

    #Region "VARIABLES, PROPERTIES, CONSTRUCTORS"

    Public Sub New(config As Configuration)

      ' SHORTHAND LOCAL VARIABLES
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      With config

        ' LINK 
        '---------------------------------------------------------------------------------------------------------------------------------------------------------
        AddHandler .[Fields].MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .[Fields].MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        '---------------------------------------------------------------------------------------------------------------------------------------------------------

      End With

    End Sub

    #End Region

  End Class

  #End Region

End Namespace
