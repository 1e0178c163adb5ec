' Converts between TimeSpan and DateTime for grid time values. ConvertTo builds a Date from the
' TimeSpan's ticks, so 1h30m becomes 01:30 on the minimum date. A negative TimeSpan throws,
' because Date ticks cannot be negative. ConvertFrom keeps hours, minutes and seconds, and drops
' the date part and milliseconds.
Imports System.ComponentModel
Imports System.Globalization

Namespace Controls.Grids
Public Class DateToTimeConverter
    Inherits TypeConverter

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

        Return destinationType Is GetType(DateTime)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

        Dim result As TimeSpan
        ' The cast expects a TimeSpan value, even though CanConvertTo only checks that the target
        ' is DateTime.
        result = CType(value, TimeSpan)
        Dim newDateTime As Date

        newDateTime = New Date(result.Ticks)

        Return newDateTime
    End Function

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean

        Return sourceType Is GetType(DateTime)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object

        Dim result As Date
        result = CType(value, DateTime)
        Return New TimeSpan(result.Hour, result.Minute, result.Second)

    End Function
End Class
End Namespace
