Namespace Global.GALROREN

  ''' <summary>
  ''' The application's shared state under the product's own name. Its DataLayer is the one the
  ''' application holds in APSV.DataLayer, so RENNONOR.DataLayer.X and APSV.DataLayer.X reach the
  ''' same silo.
  ''' </summary>
  Public NotInheritable Class RENNONOR

    Public Shared ReadOnly Property DataLayer As GALROREN.Common.DAL.AppDBService
      Get
        Return GALROREN.Common.Helpers.APSV.DataLayer
      End Get
    End Property

  End Class

  ''' <summary>
  ''' The names some files give APSV.DataLayer in an Imports alias (an alias can only name a type
  ''' or namespace, and DataLayer is a property of the APSV module). A module member in an enclosing
  ''' namespace is found before the alias, so these carry those names to APSV.DataLayer.
  ''' </summary>
  Public Module APSVDataLayerNames

    Public ReadOnly Property DataLayer As GALROREN.Common.DAL.AppDBService
      Get
        Return GALROREN.Common.Helpers.APSV.DataLayer
      End Get
    End Property

    Public ReadOnly Property APSVData As GALROREN.Common.DAL.AppDBService
      Get
        Return GALROREN.Common.Helpers.APSV.DataLayer
      End Get
    End Property

    Public ReadOnly Property APSVDataLayer As GALROREN.Common.DAL.AppDBService
      Get
        Return GALROREN.Common.Helpers.APSV.DataLayer
      End Get
    End Property

    Public ReadOnly Property APSV_DataLayer As GALROREN.Common.DAL.AppDBService
      Get
        Return GALROREN.Common.Helpers.APSV.DataLayer
      End Get
    End Property

  End Module

End Namespace
