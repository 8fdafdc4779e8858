Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations
Imports System.Threading
Imports GeoAPI.Geometries
Imports GeoAPI.CoordinateSystems

''' <summary>
''' Creatable only inside this assembly; it uses the parameterless base constructor, so BaseCS
''' is always Predefined.GreekGrid.
''' </summary>
Public Class CoordinateSystemBessel
	Inherits CoordinateSystemBase

	Public Lambda0 As GeographicCoordinate

	Friend Sub New(lambda0 As GeographicCoordinate)
		Me.Lambda0 = lambda0
	End Sub
End Class

''' <summary>
''' An angle held in radians; other units are converted on the way in and out. Operators return
''' new instances rather than changing one.
''' </summary>
Public Class GeographicCoordinate

	Sub New(value As Double)
		_Value = value
	End Sub

	Sub New(value As Double, type As GeographicCoordinateType)
		If type = GeographicCoordinateType.Rad Then
			_Value = value
		ElseIf type = GeographicCoordinateType.DDdddddddddd Then
			_Value = value * Math.PI / 180
		ElseIf type = GeographicCoordinateType.DDMMSSssssss Then
			Dim x = value
			Dim a = Math.Abs(x)

			' "N12" writes the current culture's decimal separator, which is why the separator
			' is looked up below.
			Dim sa = a.ToString("N12")
			Dim sep = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
			Dim i = sa.IndexOf(sep)

			Dim deg = Integer.Parse(sa.Remove(i))
			Dim min = Integer.Parse(sa.Substring(i + 1, 2))
			' For 37.583012345, N12 gives "37.583012345000": minutes 58, and the remaining ten
			' digits "3012345000" / 10^8 give 30.12345 seconds.
			Dim sec = Double.Parse(sa.Substring(i + 3)) / 10 ^ 8

			' The fields are parsed from the absolute value, so the sign applies to the whole
			' angle: -23.30 gives -23.5°.
			_Value = Math.Sign(x) * (deg + min / 60 + sec / 3600) * Math.PI / 180
		End If
	End Sub
	''' <summary>
	''' Gets the value of the point in the default's unit (RAD).
	''' </summary>
	''' <value>The value.</value>
	Public ReadOnly Property Value As Double
	Public Function GetValue(Type As GeographicCoordinateType) As Double
		If Type = GeographicCoordinateType.Rad Then
			Return Value
		ElseIf Type = GeographicCoordinateType.DDdddddddddd Then
			Return Value * 180 / Math.PI
		ElseIf Type = GeographicCoordinateType.DDMMSSssssss Then
			' The fields are taken from the absolute value and the sign is put back on the whole
			' result. Half of the last digit (0.000005") is added so that the truncations round
			' to it, e.g. 30" does not read 29.99999"; truncation keeps the minutes below 60.
			Dim v = Math.Abs(Value * 180 / Math.PI) + 0.000005 / 3600
			Dim deg = Math.Truncate(v)
			v = v - deg
			Dim min = Math.Truncate(v * 60)
			v = v - min / 60
			Dim sec = Math.Truncate(v * 3600)
			v = v - sec / 3600
			' Joined with the culture's separator because CDbl parses in the current culture,
			' so "DDD.MMSS..." reads back as a number.
			Return Math.Sign(Value) * CDbl(deg.ToString("#0") & Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator & min.ToString("00") & sec.ToString("00") & Math.Truncate(v * 3600 * 100000).ToString("00000"))
		Else : Throw New NotImplementedException
		End If
	End Function

	Public Enum GeographicCoordinateType
		''' <summary>
		''' Degrees with decimals (0.0000000001°, 11 decimals)
		''' </summary>
		DDdddddddddd = 0
		''' <summary>
		''' Degrees decimal minutes decimal seconds in the form +-DDDMMSSssssss where D degrees, M minutes, S seconds, s decimal seconds (+-0°00'00.000000000")
		''' </summary>
		DDMMSSssssss = 1
		''' <summary>
		''' Radians (0.00000000000000001 rad, 17 decimals)
		''' </summary>
		Rad = 2
	End Enum

	Public Shared Operator +(a As GeographicCoordinate, b As GeographicCoordinate) As GeographicCoordinate
		' Radians are added without normalizing, so the result can fall outside ±π.
		Return New GeographicCoordinate(a.Value + b.Value, GeographicCoordinateType.Rad)
	End Operator

	Public Shared Operator -(a As GeographicCoordinate, b As GeographicCoordinate) As GeographicCoordinate
		Return New GeographicCoordinate(a.Value - b.Value, GeographicCoordinateType.Rad)
	End Operator

	''' <summary>
	''' Decimal degrees, formatted in the current culture.
	''' </summary>
	Public Overrides Function ToString() As String
		Return Me.GetValue(GeographicCoordinateType.DDdddddddddd).ToString
	End Function
End Class

''' <summary>
''' Every CoordinateSystem and IInfo member forwards to BaseCS. ProjNET lets a custom system be a
''' CoordinateSystem only as a FittedCoordinateSystem, built here with BaseCS's description.
''' </summary>
Public MustInherit Class CoordinateSystemBase
	Inherits FittedCoordinateSystem


	Private _BaseCS As CoordinateSystem
	Public ReadOnly Property BaseCS As CoordinateSystem
		Get
			Return _BaseCS
		End Get
	End Property

	Sub New()
		MyClass.New(Predefined.GreekGrid)
	End Sub

	''' <summary>
	''' Null is not checked; every forwarding member would then throw NullReferenceException.
	''' </summary>
	Sub New(baseCS As CoordinateSystem)
		MyBase.New(baseCS, Nothing, baseCS.Name, baseCS.Authority, baseCS.AuthorityCode, baseCS.Alias, baseCS.Remarks, baseCS.Abbreviation)
		_BaseCS = baseCS
	End Sub

	Public ReadOnly Property Dimension As Integer
		Get
			Return BaseCS.Dimension
		End Get
	End Property

	Public ReadOnly Property DefaultEnvelope As Double()
		Get
			Return BaseCS.DefaultEnvelope
		End Get
	End Property

	Public ReadOnly Property Name As String
		Get
			Return BaseCS.Name
		End Get
	End Property

	Public ReadOnly Property Authority As String
		Get
			Return BaseCS.Authority
		End Get
	End Property

	Public ReadOnly Property AuthorityCode As Long
		Get
			Return BaseCS.AuthorityCode
		End Get
	End Property

	Public ReadOnly Property [Alias] As String
		Get
			Return BaseCS.Alias
		End Get
	End Property

	Public ReadOnly Property Abbreviation As String
		Get
			Return BaseCS.Abbreviation
		End Get
	End Property

	Public ReadOnly Property Remarks As String
		Get
			Return BaseCS.Remarks
		End Get
	End Property

	Public Overrides ReadOnly Property WKT As String
		Get
			Return BaseCS.WKT
		End Get
	End Property

	Public Overrides ReadOnly Property XML As String
		Get
			Return BaseCS.XML
		End Get
	End Property

	Public Function GetAxis(dimension As Integer) As AxisInfo
		Return BaseCS.GetAxis(dimension)
	End Function

	Public Overrides Function GetUnits(dimension As Integer) As IUnit
		Return BaseCS.GetUnits(dimension)
	End Function

	Public Overrides Function EqualParams(obj As Object) As Boolean
		Return BaseCS.EqualParams(obj)
	End Function

End Class
