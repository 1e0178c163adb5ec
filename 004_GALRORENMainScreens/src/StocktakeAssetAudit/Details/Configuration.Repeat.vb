' Gives the screen configuration strongly typed Fields, DataBinder, CustomMethods and
' BusinessLogic properties by casting to and from the base class properties, while the base keeps
' the storage. The constructor clears the components, then builds them in a fixed order: fields,
' custom methods, business logic, then the save and data binder classes. Destroy releases the
' typed components before the base Destroy runs.
Imports ScreenConfig = GALROREN.Main.Screens.StocktakeAssetAudit.Details

Namespace StocktakeAssetAudit.Details

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' The getter casts with CType, so a base Fields object of another type throws
        ''' InvalidCastException.
        ''' </summary>
        Public Overloads Property Fields() As Fields
            Get
                Return CType(MyBase.Fields, Fields)
            End Get
            Set(ByVal value As Fields)
                MyBase.Fields = value
            End Set
        End Property

        Public Overloads Property DataBinder() As DataBinder
            Get
                Return CType(MyBase.DataBinder, DataBinder)
            End Get
            Set(ByVal value As DataBinder)
                MyBase.DataBinder = value
            End Set
        End Property

        Public Overloads Property CustomMethods() As CustomMethods
            Get
                Return CType(MyBase.CustomMethods, CustomMethods)
            End Get
            Set(ByVal value As CustomMethods)
                MyBase.CustomMethods = value
            End Set
        End Property

        Public Overloads Property BusinessLogic() As BusinessLogic
            Get
                Return CType(MyBase.BusinessLogic, BusinessLogic)
            End Get
            Set(ByVal value As BusinessLogic)
                MyBase.BusinessLogic = value
            End Set
        End Property

        Protected Friend Sub New()

            MyBase.New()

            Me.Fields = Nothing
            Me.CustomMethods = Nothing
            Me.BusinessLogic = Nothing

            Me.Create()

        End Sub

        Private Sub Create()

            Me.Fields = New Fields(Me)
            Me.CustomMethods = New CustomMethods(Me)
            Me.BusinessLogic = New BusinessLogic(Me)

            ' Database Save Class
            Me.DatabaseSave = New DatabaseSave(Me)
            ' Data Binder Class
            Me.DataBinder = New DataBinder(Me)

        End Sub

        Protected Friend Overrides Sub Destroy()

            Me.Fields = Nothing
            Me.CustomMethods = Nothing
            Me.BusinessLogic = Nothing
            Me.DataBinder = Nothing

            MyBase.Destroy()

        End Sub

    End Class

End Namespace
