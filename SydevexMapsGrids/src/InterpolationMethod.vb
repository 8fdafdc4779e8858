''' <summary>
''' Five interpolation choices numbered 1 to 5, so no member has the default value 0.
''' </summary>
Public Enum InterpolationMethod
    NearestNeighbor = 1
    Bilinear = 2
    Bicubic = 3
    TriangularLLUR = 4
    TriangularULLR = 5
End Enum
