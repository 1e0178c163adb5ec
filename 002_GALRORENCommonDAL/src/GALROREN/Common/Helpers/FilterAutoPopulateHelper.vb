Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers

    ''' <summary>
    ''' Used to pass filters from Pages (e.g. FormList, FormStages, JCDW, SCDW, etc...) to FieldHelpers
    ''' Only simple filters should go in here, for filters that require a separate SQL query or have more complex logic,
    ''' a public property should be created in FieldHelper and set with the logic for the required page.
    ''' Filters should be added on an as-needed basis.
    ''' Initial filters added:
    ''' - LocationID
    ''' - StocktakeStockLocationID
    ''' - ServiceItemTypeID
    ''' </summary>
    Public Module FilterAutoPopulateHelper
        ''' <summary>
        ''' Module properties are shared process-wide, so a value set for one page stays for every
        ''' later reader until it is overwritten or reset to Nothing.
        ''' </summary>
        Public Property LocationID As Integer?
        Public Property ServiceItemTypeID As Integer?
        Public Property StocktakeStockLocationID As Integer?
    End Module

End Namespace
