''' <summary>
''' Two choices, numbered 1 and 2, for treating no-data cells in contour calculation.
''' </summary>
Public Enum ContourCalculationNoDataBehavior
    AsNull = 1
    AsMax = 2
End Enum
