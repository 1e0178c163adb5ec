' Wires one editor screen's configuration together. The constructor builds a Fields object, then a
' BusinessLogic that receives both this configuration and those fields, and registers a new
' SpawnParameters and a second Fields in the MAIN dictionaries under a key derived from this
' type's name. Each Overloads property keeps a screen-typed copy and also pushes the value into
' BaseConfiguration, so code holding either type sees the same object.
Namespace AssetPreCheckIn.Editor
    Public Class Configuration
        Inherits BaseConfiguration

#Region "Set new Config and Business Logic classes"
        Private _Fields As Fields 'QA05-1475 New Fields Pattern

        Public Overloads Property Fields As Fields
            Get
                Return _Fields
            End Get
            Set(value As Fields)
                ' Assigning through the base type keeps BaseConfiguration's own property in step,
                ' while the private field lets callers get the screen-specific type without a
                ' cast.
                DirectCast(Me, BaseConfiguration).Fields = value
                _Fields = value
            End Set
        End Property

        Private _BusinessLogic As BusinessLogic

        Public Overloads Property BusinessLogic As BusinessLogic
            Get
                Return _BusinessLogic
            End Get
            Set(value As BusinessLogic)
                DirectCast(Me, BaseConfiguration).BusinessLogic = value
                _BusinessLogic = value
            End Set
        End Property

        Private _SpawnParameters As SpawnParameters

        Public Overloads Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                DirectCast(Me, BaseConfiguration).SpawnParameters = value
                _SpawnParameters = value
            End Set
        End Property

#End Region 'Set new Config and Business Logic classes

#Region "Form Life Cycle Events"

        Public Sub New()
            MyBase.New()

            ' Fields is created first because the BusinessLogic constructor receives it as an
            ' argument.
            Fields = New Fields(Me)

            BusinessLogic = New BusinessLogic(Me, Fields)

            With MAIN

                ' The key is the type name without "GALROREN.Main." and with dots as slashes, e.g.
                ' "Screens/AssetPreCheckIn/Editor/Configuration".
                .UserControlSpawnParameters(Me.GetType.ToString.Replace("GALROREN.Main.", "").Replace(".", "/")) = New SpawnParameters

                ' This is a separate Fields instance from the one assigned above, so a change to
                ' one is not seen in the other.
                .UserControlFields(Me.GetType.ToString.Replace("GALROREN.Main.", "").Replace(".", "/")) = New Fields(Me)
            End With

        End Sub

        Public Overloads Sub Dispose()
            Try
                MyBase.Dispose()

                ' Going through the setter clears the base class reference too; if MyBase.Dispose
                ' throws, the empty Catch swallows it and this line does not run.
                Fields = Nothing 'QA05-1475

            Catch

            End Try
        End Sub

#End Region

    End Class
End Namespace
