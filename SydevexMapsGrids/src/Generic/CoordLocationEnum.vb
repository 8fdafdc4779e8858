' Six coordinate anchor positions numbered 0 to 5, the four corners, CENTER and UNSPECIFIED.
Namespace Generic
Public Enum CoordLocationEnum
    BOTTOM_LEFT = 0
    BOTTOM_RIGHT = 1
    UPPER_LEFT = 2
    UPPER_RIGHT = 3
    CENTER = 4
    UNSPECIFIED = 5
End Enum

End Namespace
