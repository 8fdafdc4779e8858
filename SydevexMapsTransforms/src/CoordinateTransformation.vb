' Implements ICoordinateTransformation by joining its own source and target systems and math
' transform with a second transformation that supplies every descriptive property.
' CoordinateTransformationFactory.Create builds it with a MathTransformCustom for the coordinate
' maths and a transformation between the underlying base systems for the metadata. So AreaOfUse,
' Authority, Name, Remarks and TransformType describe the base systems, while point conversion
' goes through MathTransform.
Imports GeoAPI.CoordinateSystems
Imports GeoAPI.CoordinateSystems.Transformations

Public Class CoordinateTransformation
    Implements ICoordinateTransformation
    ''' <summary>
    ''' Sets only the two systems; the public constructor chains to it with MyClass and then adds
    ''' the transforms.
    ''' </summary>
    Private Sub New(source As ICoordinateSystem, targetCS As ICoordinateSystem)
        Me._SourceCS = source
        Me._TargetCS = targetCS
    End Sub
    Sub New(source As ICoordinateSystem, targetCS As ICoordinateSystem, mathTransform As IMathTransform, coordTransformation As ICoordinateTransformation)
        MyClass.New(source, targetCS)
        Me._MathTransform = mathTransform
        ' coordTransformation must not be Nothing, because every descriptive property reads
        ' from it.
        BaseTransformation = coordTransformation
    End Sub

    ''' <summary>
    ''' Set only in the constructor; every descriptive property below forwards to it.
    ''' </summary>
    Private ReadOnly BaseTransformation As ICoordinateTransformation
    ''' <summary>
    ''' These are the systems the caller passed in, which may be CoordinateSystemBase wrappers, not
    ''' the base systems that BaseTransformation was built from.
    ''' </summary>
    Public ReadOnly Property SourceCS As ICoordinateSystem Implements ICoordinateTransformation.SourceCS

    Public ReadOnly Property TargetCS As ICoordinateSystem Implements ICoordinateTransformation.TargetCS

    Public ReadOnly Property MathTransform As IMathTransform Implements ICoordinateTransformation.MathTransform

    ''' <summary>
    ''' Metadata comes from the base transformation, so it names the unwrapped base systems, not
    ''' SourceCS and TargetCS.
    ''' </summary>
    Public ReadOnly Property AreaOfUse As String Implements ICoordinateTransformation.AreaOfUse
        Get
            Return BaseTransformation.AreaOfUse
        End Get
    End Property

    Public ReadOnly Property Authority As String Implements ICoordinateTransformation.Authority
        Get
            Return BaseTransformation.Authority
        End Get
    End Property

    Public ReadOnly Property AuthorityCode As Long Implements ICoordinateTransformation.AuthorityCode
        Get
            Return BaseTransformation.AuthorityCode
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ICoordinateTransformation.Name
        Get
            Return BaseTransformation.Name
        End Get
    End Property

    Public ReadOnly Property Remarks As String Implements ICoordinateTransformation.Remarks
        Get
            Return BaseTransformation.Remarks
        End Get
    End Property

    Public ReadOnly Property TransformType As TransformType Implements ICoordinateTransformation.TransformType
        Get
            Return BaseTransformation.TransformType
        End Get
    End Property
End Class
