' Pairs a base coordinate system, handed to CoordinateSystemBase, with a second gridCS system and
' three SimpleValueGrid instances (DxGrid, DyGrid, GeoidGrid). All are read-only and set once by
' the constructor.
Imports GeoAPI.CoordinateSystems
Imports Sydevex.Maps.Grids
Imports ProjNet.CoordinateSystems

Public Class CoordinateSystemWithGrid
    Inherits CoordinateSystemBase

    ReadOnly Property gridCS As CoordinateSystem

    ReadOnly Property DxGrid As SimpleValueGrid
    ReadOnly Property DyGrid As SimpleValueGrid
    ReadOnly Property GeoidGrid As SimpleValueGrid
    Public Sub New(baseCS As CoordinateSystem, gridCS As CoordinateSystem, dxGrid As SimpleValueGrid, dyGrid As SimpleValueGrid, geoidGrid As SimpleValueGrid)
        MyBase.New(baseCS)
        Me.gridCS = gridCS
        Me.DxGrid = dxGrid
        Me.DyGrid = dyGrid
        Me.GeoidGrid = geoidGrid
    End Sub
End Class
