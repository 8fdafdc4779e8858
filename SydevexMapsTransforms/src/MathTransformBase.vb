' Abstract base for math transforms between a source and a destination system that each have a
' ProjNet base system. The constructor builds a ProjNet transform between the two base systems
' once. DimSource, DimTarget, WKT and XML all report from that transform. Subclasses reach
' sourceCS, destCS and the base transform through protected properties.
Imports GeoAPI.CoordinateSystems.Transformations
Imports GeoAPI.CoordinateSystems

Public MustInherit Class MathTransformBase
    Inherits ProjNet.CoordinateSystems.Transformations.OverridableMathTransform

    ''' <summary>
    ''' One factory shared by every subclass instance.
    ''' </summary>
    Protected Shared ProjFactory As ICoordinateTransformationFactory = New ProjNet.CoordinateSystems.Transformations.CoordinateTransformationFactory

    Protected Property sourceCS As ICoordinateSystem
    Protected Property destCS As ICoordinateSystem
    Protected Property Source_Base_To_Dest_Base_Transform As IMathTransform

    Protected Sub New(sourceCS As ICoordinateSystem, sourceBaseCS As ProjNet.CoordinateSystems.CoordinateSystem, destCS As ICoordinateSystem, destBaseCS As ProjNet.CoordinateSystems.CoordinateSystem)
        Me.sourceCS = sourceCS
        Me.destCS = destCS
        ' Built eagerly, so a base pair ProjNet cannot relate fails here, at construction.
        Me.Source_Base_To_Dest_Base_Transform = ProjFactory.CreateFromCoordinateSystems(sourceBaseCS, destBaseCS).MathTransform
    End Sub
    Public Overrides ReadOnly Property DimSource As Integer
        Get
            Return Me.Source_Base_To_Dest_Base_Transform.DimSource
        End Get
    End Property

    Public Overrides ReadOnly Property DimTarget As Integer
        Get
            Return Me.Source_Base_To_Dest_Base_Transform.DimTarget
        End Get
    End Property

    Public Overrides ReadOnly Property WKT As String
        Get
            Return Me.Source_Base_To_Dest_Base_Transform.WKT
        End Get
    End Property

    Public Overrides ReadOnly Property XML As String
        Get
            Return Me.Source_Base_To_Dest_Base_Transform.XML
        End Get
    End Property
End Class
