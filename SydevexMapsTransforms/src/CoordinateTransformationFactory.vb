' Builds a transformation between two systems, choosing the path by their runtime types. When
' either side is a CoordinateSystemBase, the maths goes through a MathTransformCustom, and the
' metadata comes from a recursive call on the unwrapped BaseCS. When both sides are plain ProjNet
' CoordinateSystem objects, ProjNet's result is returned directly.
Imports GeoAPI.CoordinateSystems.Transformations
Imports GeoAPI.CoordinateSystems
Imports ProjNet.CoordinateSystems

Public Class CoordinateTransformationFactory

    ''' <summary>
    ''' One shared ProjNet factory, reused by every call to Create.
    ''' </summary>
    Private Shared ReadOnly ProjFactory As ProjNet.CoordinateSystems.Transformations.CoordinateTransformationFactory = New ProjNet.CoordinateSystems.Transformations.CoordinateTransformationFactory

    Public Shared Function Create([from] As ICoordinateSystem, destination As ICoordinateSystem) As ICoordinateTransformation
        Dim mathTransform As IMathTransform = Nothing
        Dim coordTransformation As ICoordinateTransformation = Nothing
        ' The CoordinateSystemBase checks come before the plain case, so a wrapper always takes
        ' the custom path.
        If TypeOf [from] Is CoordinateSystemBase AndAlso TypeOf destination Is CoordinateSystemBase Then
            Dim f As CoordinateSystemBase = [from]
            Dim d As CoordinateSystemBase = destination
            mathTransform = New MathTransformCustom(f, d)
            ' The recursion reaches the plain ProjNet branch when both BaseCS values are ProjNet
            ' CoordinateSystem objects.
            coordTransformation = CoordinateTransformationFactory.Create(f.BaseCS, d.BaseCS)
        ElseIf TypeOf [from] Is CoordinateSystemBase AndAlso TypeOf destination Is CoordinateSystem Then
            Dim f As CoordinateSystemBase = [from]
            Dim d As CoordinateSystem = destination
            mathTransform = New MathTransformCustom(f, d)
            coordTransformation = CoordinateTransformationFactory.Create(f.BaseCS, d)
        ElseIf TypeOf [from] Is CoordinateSystem AndAlso TypeOf destination Is CoordinateSystemBase Then
            Dim f As CoordinateSystem = [from]
            Dim d As CoordinateSystemBase = destination
            mathTransform = New MathTransformCustom(f, d)
            coordTransformation = CoordinateTransformationFactory.Create(f, d.BaseCS)
        ElseIf TypeOf [from] Is CoordinateSystem AndAlso TypeOf destination Is CoordinateSystem Then
            ' No wrapping here: the ProjNet transformation already has its own maths and metadata.
            Return ProjFactory.CreateFromCoordinateSystems([from], destination)
        End If
        Return New CoordinateTransformation([from], destination, mathTransform, coordTransformation)
    End Function

End Class
