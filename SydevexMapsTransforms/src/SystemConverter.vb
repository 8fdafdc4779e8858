''' <summary>
''' Declares shared conversions between coordinate-system kinds, each taking one system and
''' returning another. By their signatures, Bessel and NamedHatt convert both ways, as do NamedHatt
''' and ProjNet's CoordinateSystem; Emp3 and Hatt map to Bessel, and WithGrid maps to a ProjNet
''' system.
''' </summary>
Public Class SystemConverter

	Private dic As List(Of CoordinateSystemNamedHatt)

	Shared Function Bessel_To_NamedHatt(origin As CoordinateSystemBessel) As CoordinateSystemNamedHatt

	End Function

	Shared Function Emp3_To_Bessel(origin As CoordinateSystemEmp3) As CoordinateSystemBessel

	End Function

	Shared Function Hatt_To_Bessel(origin As CoordinateSystemHatt) As CoordinateSystemBessel

	End Function

	Shared Function NamedHatt_To_System(origin As CoordinateSystemNamedHatt) As ProjNet.CoordinateSystems.CoordinateSystem

	End Function

	Shared Function NamedHatt_To_Bessel(origin As CoordinateSystemNamedHatt) As CoordinateSystemBessel

	End Function

	Shared Function WithGrid_To_System(origin As CoordinateSystemWithGrid) As ProjNet.CoordinateSystems.CoordinateSystem

	End Function

	Shared Function System_To_NamedHatt(origin As ProjNet.CoordinateSystems.CoordinateSystem) As CoordinateSystemNamedHatt

	End Function
End Class
