' Characters and choice lists for CSV export: the field delimiter, the text qualifier, a
' replacement for commas, how line breaks are replaced, and how each value is formatted.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.CSVExportHelper.Constant
Public Module Constants
  Public Const TEXT_DELIMITER As Char = ","c
  ''' <summary>
  ''' This character differs from TEXT_DELIMITER, so putting it in place of a comma cannot split a
  ''' field.
  ''' </summary>
  Public Const COMMA_REPLACEMENT_CHAR As Char = "٬"c
  Public Const TEXT_QUALIFIER As Char = """"c

  Public Enum NewLineReplacement
    Comma = 1
    Space = 2
  End Enum

  Public Enum Format
    Text = 1
    [Date] = 2
    DateWithDayAndMonth = 3
    DateTime = 4
    DateTimeWithDayAndMonth = 5
    YesNo = 6
    YesNull = 7
    PassNull = 8
    FailNull = 9
    Decimal2DP = 10
    Decimal3DP = 11
    [Integer] = 12
    Money2DP = 13
    Percentage0DP = 14
    Percentage1DP = 15
    Percentage2DP = 16
  End Enum
End Module
End Namespace
