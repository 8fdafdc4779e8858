''' <summary>
''' The delimiters offered in the dialog, in the order of PointReaderDialog.DelimeterStrings; the names are shown.
''' </summary>
Public Enum DelimeterSymbols
    Colon = 0
    Comma = 1
    QuestionMark = 2
    Slash = 3
    Tab = 4
    Space = 5
    UserDefined = 6
End Enum
