' Converts drawing entities from the CAD database into NetTopologySuite points, line strings and
' features, and builds one SharpMap feature data table per block name from a set of block
' references. GetGeometry and GetFeature pick a converter from the entity's runtime class name,
' and GetLineString(Curve) picks one by .NET type. Vertex and insertion points pass through
' GetCoordinate, which rounds them with the geometry factory's precision model, while chord points
' of approximated arcs are computed directly from the arc's center and radius. Curved segments go
' through the GetApproximatedCurveCoordinates overloads, whose point count depends on
' ArcApproximationTolerance and ArcMinVertices. BlocksToDataTables takes each table's column names
' and types from the block definition's comment, fills one row per reference from its attribute
' texts, and reports texts it cannot convert in a separate error table.
Imports System.Data
Imports GeoAPI.Geometries
Imports Gssoft.Gscad.DatabaseServices
Imports Gssoft.Gscad.Geometry

Imports GeoAPI
Imports SharpMap
Imports SharpMap.Data

Imports Point3d = Gssoft.Gscad.Geometry.Point3d
Imports Line = Gssoft.Gscad.DatabaseServices.Line
Imports Coordinate = NetTopologySuite.Geometries.Coordinate
Imports Polyline = Gssoft.Gscad.DatabaseServices.Polyline
Imports Polyline2d = Gssoft.Gscad.DatabaseServices.Polyline2d
Imports Polyline3d = Gssoft.Gscad.DatabaseServices.Polyline3d
Imports Arc = Gssoft.Gscad.DatabaseServices.Arc
Imports Mline = Gssoft.Gscad.DatabaseServices.Mline
Imports DBPoint = Gssoft.Gscad.DatabaseServices.DBPoint
Imports GcDb = Gssoft.Gscad.DatabaseServices
Imports GcGe = Gssoft.Gscad.Geometry


Imports NetTopologySuite
Imports NetTopologySuite.Features
Imports System.Math

''' <summary>
''' Helper class providing methods for translating AutoCAD drawing entities into Net Topology Suite geometries and features.
''' </summary>
Public Class DwgToGeom
    ''' <summary>
    ''' Set by both constructors; it stays Nothing only when Nothing is passed to the second one,
    ''' and the property below then fills it on first use.
    ''' </summary>
    Private m_GeometryFactory As IGeometryFactory

    ''' <summary>
    ''' Falls back to a factory from the process-wide GeoAPI service provider when none was given,
    ''' so every converter has a factory to build geometries with.
    ''' </summary>
    Public ReadOnly Property GeometryFactory As IGeometryFactory
        Get
            If m_GeometryFactory Is Nothing Then
                m_GeometryFactory = GeoAPI.GeometryServiceProvider.Instance.CreateGeometryFactory
            End If
            Return m_GeometryFactory
        End Get
    End Property

    ''' <summary>
    ''' Every coordinate taken from a drawing point is rounded through this model, so coordinates
    ''' follow the factory's precision.
    ''' </summary>
    Public ReadOnly Property PrecisionModel As IPrecisionModel
        Get
            Return Me.GeometryFactory.PrecisionModel
        End Get
    End Property

    ''' <summary>
    ''' Assigning GeometryServiceProvider.Instance replaces the process-wide provider, so any other
    ''' code that reads that instance afterwards gets NetTopologySuite services too.
    ''' </summary>
    Public Sub New()
        GeoAPI.GeometryServiceProvider.Instance = New NetTopologySuite.NtsGeometryServices
        m_GeometryFactory = GeoAPI.GeometryServiceProvider.Instance.CreateGeometryFactory()
    End Sub

    ''' <summary>
    ''' The factory is used as given; its precision model decides how drawing coordinates are
    ''' rounded.
    ''' </summary>
    Public Sub New(ByVal factory As IGeometryFactory)
        m_GeometryFactory = factory
    End Sub

    ''' <summary>
    ''' Each ordinate is rounded separately; with a fixed precision model of scale 100, a point at
    ''' (1.234, 5.678, 0) becomes (1.23, 5.68, 0). Z is kept, unlike the Point2d overload.
    ''' </summary>
    Public Function GetCoordinate(ByVal point3d As GcGe.Point3d) As Coordinate
        Return New CoordinateZ(
            Me.PrecisionModel.MakePrecise(point3d.X),
            Me.PrecisionModel.MakePrecise(point3d.Y),
            Me.PrecisionModel.MakePrecise(point3d.Z))
    End Function

    ''' <summary>
    ''' Produces a coordinate with X and Y only; Z is left unset.
    ''' </summary>
    Public Function GetCoordinate(ByVal point2d As GcGe.Point2d) As Coordinate

        Return New Coordinate(
            Me.PrecisionModel.MakePrecise(point2d.X),
            Me.PrecisionModel.MakePrecise(point2d.Y))
    End Function

    ''' <summary>
    ''' The point's position, Z included, becomes the point geometry.
    ''' </summary>
    Public Function GetPoint(ByVal dbPoint As DBPoint) As IPoint
        Return Me.GeometryFactory.CreatePoint(Me.GetCoordinate(dbPoint.Position))
    End Function

    ''' <summary>
    ''' Only the insertion point is used; rotation, scale and the block's content play no part.
    ''' </summary>
    Public Function GetPoint(ByVal blockReference As BlockReference) As IPoint
        Return Me.GeometryFactory.CreatePoint(Me.GetCoordinate(blockReference.Position))
    End Function

    ''' <summary>
    ''' Builds a feature at the insertion point whose attributes map each attribute tag to its text,
    ''' in the order the reference holds them.
    ''' </summary>
    Public Function GetBlockReference(ByVal blockReference As BlockReference) As Feature
        Dim attributes As IAttributesTable = New AttributesTable

        Dim location As IPoint = Me.GeometryFactory.CreatePoint(
            Me.GetCoordinate(blockReference.Position))

        ' The transaction is started on the working database rather than on the block reference's
        ' own database, so the reference is expected to belong to the working drawing.
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Using tr As Transaction = db.TransactionManager.StartTransaction()

            ' The collection holds ids only, so each attribute has to be opened through the
            ' transaction to read its tag and text.
            For Each attId As ObjectId In blockReference.AttributeCollection
                ' Each attribute reference is disposed as soon as its tag and text are copied.
                Using attReference As AttributeReference =
                    CType(tr.GetObject(attId, OpenMode.ForRead),
                    AttributeReference)

                    attributes.Add(
                        attReference.Tag,
                        attReference.TextString)
                End Using
            Next

            ' Nothing was opened for write, so committing only ends the read.
            tr.Commit()
        End Using

        Return New Feature(location, attributes)
    End Function

    Public Function GetFeatureDataTable(ByVal blockReference As BlockReference) As Boolean
        Return False

    End Function

    ''' <summary>
    ''' Single-line text becomes a point at its position with its text under the "Value" attribute.
    ''' </summary>
    Public Function GetText(ByVal Text As DBText) As Feature
        Dim attributes As IAttributesTable = New AttributesTable
        Dim location As IPoint = Me.GeometryFactory.CreatePoint(
            Me.GetCoordinate(Text.Position))
        attributes.Add("Value", Text.TextString)
        Return New Feature(location, attributes)
    End Function

    ''' <summary>
    ''' Multiline text is located at its Location and stores its Text property under the same
    ''' "Value" attribute name as single-line text.
    ''' </summary>
    Public Function GetText(ByVal Text As MText) As Feature
        Dim attributes As IAttributesTable = New AttributesTable
        Dim location As IPoint = Me.GeometryFactory.CreatePoint(
            Me.GetCoordinate(Text.Location))
        attributes.Add("Value", Text.Text)
        Return New Feature(location, attributes)
    End Function

    ''' <summary>
    ''' Walks the vertices of a lightweight polyline; an arc segment adds its approximated points
    ''' without their end, and any other segment adds its start vertex, so the following vertex
    ''' supplies each arc's end once.
    ''' </summary>
    Public Function GetLineString(ByVal polyline As Polyline) As ILineString
        Dim coordinates As List(Of Coordinate) = New List(Of Coordinate)()
        For i As Integer = 0 To polyline.NumberOfVertices - 1
            Select Case (polyline.GetSegmentType(i))
                Case SegmentType.Arc
                    ' The CircularArc3d overload drops the arc's last point, so a bulged first
                    ' segment from (0,0) to (2,0) adds its chord points and then (2,0) comes from
                    ' the next vertex.
                    coordinates.AddRange(Me.GetApproximatedCurveCoordinates(polyline.GetArcSegmentAt(i)))
                Case Else
                    coordinates.Add(Me.GetCoordinate(polyline.GetPoint3dAt(i)))
            End Select
        Next i
        ' A closed polyline repeats its first coordinate so the line string ends where it starts;
        ' a closed polyline that produced no coordinates would fail here on the empty list.
        If polyline.Closed Then
            coordinates.Add(coordinates(0))
        End If
        ' A line string needs at least two points, so a polyline with one vertex gives Nothing.
        If (coordinates.Count > 1) Then
            Return Me.GeometryFactory.CreateLineString(coordinates.ToArray())
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a 3D polyline either vertex by vertex, for a simple one, or through its exploded
    ''' lines, for a spline-fit one.
    ''' </summary>
    Public Function GetLineString(ByVal polyline3d As Polyline3d) As ILineString
        Dim coordinates As List(Of Coordinate) = New List(Of Coordinate)()
        If (polyline3d.PolyType = Poly3dType.SimplePoly) Then
            ' Vertices are separate database objects, so they are opened through a transaction on
            ' the polyline's own database.
            Dim Tr As Transaction = polyline3d.Database.TransactionManager.StartTransaction
            For Each id As ObjectId In polyline3d
                Dim vertex As PolylineVertex3d =
                DirectCast(Tr.GetObject(id, OpenMode.ForRead), PolylineVertex3d)
                coordinates.Add(Me.GetCoordinate(vertex.Position))
            Next id
            Tr.Commit()
            Tr.Dispose()
        Else
            Dim entities As DBObjectCollection = New DBObjectCollection()
            polyline3d.Explode(entities)
            ' Each exploded entity is cast to Line, and both its start and end are added, so every
            ' inner point appears twice in a row.
            For Each ent As Line In entities
                coordinates.Add(Me.GetCoordinate(ent.StartPoint))
                coordinates.Add(Me.GetCoordinate(ent.EndPoint))
            Next ent
            ' The exploded entities are not in the database; the collection holding them is
            ' released here.
            entities.Dispose()
        End If
        ' Closing repeats the first coordinate, as for the other polylines.
        If polyline3d.Closed Then
            coordinates.Add(coordinates(0))
        End If
        If (coordinates.Count > 1) Then
            Return Me.GeometryFactory.CreateLineString(coordinates.ToArray())
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a 2D polyline either from its vertices, turning bulged segments into arc points, or
    ''' from the entities it explodes into when it is curve- or spline-fit.
    ''' </summary>
    Public Function GetLineString(ByVal polyline2d As Polyline2d) As ILineString
        Dim coordinates As List(Of Coordinate) = New List(Of Coordinate)()
        If (polyline2d.PolyType = Poly2dType.SimplePoly) Then
            Dim Tr As Transaction = polyline2d.Database.TransactionManager.StartTransaction
            ' All vertices are collected first because a bulged segment needs the next vertex as
            ' well as its own.
            Dim vertices As List(Of Vertex2d) = New List(Of Vertex2d)()
            For Each id As ObjectId In polyline2d
                Dim vertex As Vertex2d =
                DirectCast(Tr.GetObject(id, OpenMode.ForRead), Vertex2d)
                vertices.Add(vertex)
            Next id
            ' As for a lightweight polyline, each segment contributes its start point, or for a
            ' bulged (arc) segment its approximated points minus the end.
            For i As Integer = 0 To vertices.Count - 1
                ' A bulge on the last vertex only counts for a closed polyline; the Mod then wraps
                ' to vertex 0, so with three vertices i = 2 pairs vertex 2 with vertex 0.
                If vertices(i).Bulge <> 0 AndAlso (i < vertices.Count - 1 OrElse polyline2d.Closed) Then
                    coordinates.AddRange(Me.GetApproximatedCurveCoordinates(vertices(i), vertices((i + 1) Mod vertices.Count)))
                Else
                    coordinates.Add(Me.GetCoordinate(vertices(i).Position))
                End If
            Next i
            Tr.Commit()
            Tr.Dispose()
        Else
            ' A curve-fit polyline explodes into arcs, a spline-fit one into lines.
            Dim entities As DBObjectCollection = New DBObjectCollection()
            polyline2d.Explode(entities)
            For Each ent As Curve In entities
                If TypeOf ent Is Arc Then
                    ' An arc runs counterclockwise, so a clockwise segment's arc starts where the
                    ' segment ends: its points are reversed when its end is the nearer to where the
                    ' segment starts.
                    Dim arcCoordinates As Coordinate() = Me.GetApproximatedCurveCoordinates(CType(ent, Arc))
                    ' The segment's start is the last point added so far, or the polyline's start
                    ' point before anything has been added.
                    Dim segmentStart As Coordinate = If(coordinates.Count = 0, Me.GetCoordinate(polyline2d.StartPoint), coordinates.Last)
                    If arcCoordinates.Last.Distance(segmentStart) < arcCoordinates.First.Distance(segmentStart) Then Array.Reverse(arcCoordinates)
                    coordinates.AddRange(arcCoordinates)
                Else
                    ' Any other exploded curve adds its start and end, so consecutive lines repeat
                    ' their shared point.
                    coordinates.Add(Me.GetCoordinate(ent.StartPoint))
                    coordinates.Add(Me.GetCoordinate(ent.EndPoint))
                End If
            Next ent
            entities.Dispose()
        End If
        If polyline2d.Closed Then
            coordinates.Add(coordinates(0))
        End If
        If (coordinates.Count > 1) Then
            Return Me.GeometryFactory.CreateLineString(coordinates.ToArray())
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Always yields exactly two coordinates, so a line string is always returned, even for a
    ''' zero-length line.
    ''' </summary>
    Public Function GetLineString(ByVal line As Line) As ILineString
        Dim coordinates As List(Of Coordinate) = New List(Of Coordinate)()
        coordinates.Add(Me.GetCoordinate(line.StartPoint))
        coordinates.Add(Me.GetCoordinate(line.EndPoint))
        If (coordinates.Count > 1) Then
            Return Me.GeometryFactory.CreateLineString(coordinates.ToArray())
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' A multiline is reduced to its vertex path; its offset lines and style play no part.
    ''' </summary>
    Public Function GetLineString(ByVal multiLine As Mline) As ILineString
        Dim coordinates As List(Of Coordinate) = New List(Of Coordinate)()
        For i As Integer = 0 To multiLine.NumberOfVertices - 1
            coordinates.Add(Me.GetCoordinate(multiLine.VertexAt(i)))
        Next i
        ' A closed multiline repeats its first vertex so the string ends where it started.
        If multiLine.IsClosed Then
            coordinates.Add(coordinates(0))
        End If
        If (coordinates.Count > 1) Then
            Return Me.GeometryFactory.CreateLineString(coordinates.ToArray())
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike arc segments of polylines, a standalone arc keeps both its start and end points; the
    ''' points carry no Z and are not rounded by the precision model.
    ''' </summary>
    Public Function GetLineString(ByVal arc As Arc) As ILineString
        Dim coordinates As List(Of Coordinate) = New List(Of Coordinate)(Me.GetApproximatedCurveCoordinates(arc))
        If (coordinates.Count > 1) Then
            Return Me.GeometryFactory.CreateLineString(coordinates.ToArray())
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Dispatches on the .NET type; any other curve, such as a circle or a spline, gives Nothing
    ''' rather than an exception.
    ''' </summary>
    Public Function GetLineString(ByVal curve As Curve) As ILineString
        If (TypeOf curve Is Polyline) Then
            Return Me.GetLineString(CType(curve, Polyline))
        ElseIf (TypeOf curve Is Arc) Then
            Return Me.GetLineString(CType(curve, Arc))
        ElseIf (TypeOf curve Is Line) Then
            Return Me.GetLineString(CType(curve, Line))
        ElseIf (TypeOf curve Is Polyline2d) Then
            Return Me.GetLineString(CType(curve, Polyline2d))
        ElseIf (TypeOf curve Is Polyline3d) Then
            Return Me.GetLineString(CType(curve, Polyline3d))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches the exact runtime class name, so an entity whose class is derived from a supported
    ''' one but has a different name falls to the exception branch. Block references become their
    ''' insertion point here, without attributes.
    ''' </summary>
    Public Function GetGeometry(ByVal entity As Entity) As IGeometry
        Select Case (entity.GetRXClass.Name)
            Case "AcDbPoint"
                Return Me.GetPoint(CType(entity, DBPoint))

            Case "AcDbBlockReference"
                Return Me.GetPoint(CType(entity, BlockReference))

            Case "AcDbLine"
                Return Me.GetLineString(CType(entity, Line))

            Case "AcDbPolyline"
                Return Me.GetLineString(CType(entity, Polyline))

            Case "AcDb2dPolyline"
                Return Me.GetLineString(CType(entity, Polyline2d))

            Case "AcDb3dPolyline"
                Return Me.GetLineString(CType(entity, Polyline3d))

            Case "AcDbArc"
                Return Me.GetLineString(CType(entity, Arc))

            Case "AcDbMline"
                Return Me.GetLineString(CType(entity, Mline))

            Case Else
                Throw New ArgumentException(
                    $"Conversion from {entity.GetRXClass.Name} entity to IGeometry is not supported.")
        End Select
    End Function

    ''' <summary>
    ''' Only block references and the two text kinds carry attributes worth a feature; any other
    ''' class throws ArgumentException instead of returning Nothing.
    ''' </summary>
    Public Function GetFeature(ByVal entity As Entity) As Feature
        Select Case (entity.GetRXClass.Name)
            Case "AcDbBlockReference"
                Return Me.GetBlockReference(CType(entity, BlockReference))
            Case "AcDbText"
                Return Me.GetText(CType(entity, DBText))

            Case "AcDbMText"
                Return Me.GetText(CType(entity, MText))

            Case Else
                Throw New ArgumentException(
                    $"Conversion from {entity.GetRXClass.Name} entity to Feature is not supported.")
        End Select
    End Function

    ''' <summary>
    ''' Translate a List of <paramref name="objectIds"/> (autocad block references) into a list of featureDataTables.
    ''' One feature data table per block name, shared by all block references of that name.
    ''' Each drawing block is required to have a block comment that describes
    ''' AttributesTable properties Names and DataTypes for that drawing block.
    ''' Properties are listed one per line, formatted as: PropName PropDataTypeName, separated by whitespace.
    ''' The block comment is read from the 'BlockTableRecord' referenced by the 'AcDbBlockReference'.
    ''' </summary>
    ''' <param name="objectIds">A list of objects corresponding to Autocad block references.</param>
    ''' <param name="errorTable">A output variable for reporting attribute values that could not be converted, returned as a Data.FeatureDataTable.</param>
    ''' <returns>List(of FeatureDataTable)</returns>
    Public Function BlocksToDataTables(objectIds As List(Of ObjectId), ByRef errorTable As FeatureDataTable, Optional srid As Integer = -1) As List(Of FeatureDataTable)
        ' One table is added per distinct block name, in the order the names first occur among the
        ' ids.
        Dim featureDataTables As New List(Of FeatureDataTable)
        Dim acDB As Database = HostApplicationServices.WorkingDatabase

        ' The caller's variable is replaced on every call, so rows from an earlier call are not
        ' kept; all three columns hold strings so any rejected value fits.
        errorTable = New FeatureDataTable
        errorTable.TableName = "errorTable"
        errorTable.Columns.Add("AttributeTag", Type.GetType("System.String"))
        errorTable.Columns.Add("AttributeDataType", Type.GetType("System.String"))
        errorTable.Columns.Add("AttributeValue", Type.GetType("System.String"))

        ' Everything in this method is only read, so every object is opened for read.
        Dim dbTrOpenMode = OpenMode.ForRead
        'BeginTransaction
        Using acTr As Transaction = acDB.TransactionManager.StartTransaction
            Dim blockReferences As New List(Of BlockReference)
            For Each objectId As ObjectId In objectIds
                ' Opening by ObjectId works inside the transaction started above, which also owns
                ' the opened object.
                Dim dbObject As DBObject = objectId.GetObject(dbTrOpenMode)
                ' The exact type must match, so objects whose class derives from BlockReference
                ' are skipped along with all other entities.
                If GetType(BlockReference) Is dbObject.GetType Then
                    blockReferences.Add(dbObject)
                End If
            Next
            ' References are grouped by block name, and the definition's comment is read once per
            ' group through the first reference's block table record.
            Dim blockGroups = blockReferences.
                GroupBy(Function(ref As BlockReference) ref.Name).
                Select(Function(gr) New With {
                    .BlockName = gr.Key,
                    .Comment = DirectCast(acTr.GetObject(gr.First.BlockTableRecord, dbTrOpenMode), BlockTableRecord).Comments,
                    .BlockReferences = gr.ToList
                            }).
                ToList
            For Each row In blockGroups

                'Reading Drawing Blocks Feature Properties from their Block Comment
                Dim properties As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) 'Name,Datatype
                ' Splitting on each character of Environment.NewLine with empty entries removed
                ' handles CR, LF and CRLF line ends alike.
                Dim propDetList = row.Comment.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                For Each propDet In propDetList
                    ' An empty separator array splits on whitespace, so "Height   Double" gives
                    ' two tokens; a line with one token or three is ignored.
                    Dim dets = propDet.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
                    If dets.Length = 2 Then
                        ' Add throws if the comment declares the same property name twice, in
                        ' any case. Names keep their case, while types are upper-cased to match
                        ' the keys of datatypes.
                        properties.Add(dets(0).Trim,
                                            dets(1).Trim.ToUpper)
                    End If
                Next
                ' A group with no usable declaration aborts the whole call, and no table is
                ' returned for any block.
                If properties.Count = 0 Then Throw New Exception("No datatypes description found for block type " & row.BlockName)

                'Convert datatype name to framework type name
                Dim datatypes As New Dictionary(Of String, String) From {
                        {"STRING", "System.String"},
                        {"DOUBLE", "System.Double"},
                        {"SINGLE", "System.Single"},
                        {"INT16", "System.Int16"},
                        {"INT32", "System.Int32"},
                        {"DATETIME", "System.DateTime"},
                        {"BOOLEAN", "System.Boolean"}
                    }

                'Creating the Layer Feature FeatureDataTable
                Dim featureDataTable As New FeatureDataTable With {
                        .TableName = row.BlockName
                    }
                ' Receives the framework type name found for each declared type name.
                Dim value As String = Nothing 'FDT's dt for columns
                Dim featureDataType As Type = Nothing 'FDT's type for columns
                'Defining the Layer Feature DataTable Columns's names and Types
                For Each kvp As KeyValuePair(Of String, String) In properties
                    ' Columns are named as declared in the comment, in the order the dictionary
                    ' enumerates the declarations.
                    Dim columnName = kvp.Key
                    ' The lookup matches because declared types were upper-cased, so "double" and
                    ' "Double" both find System.Double.
                    If datatypes.TryGetValue(kvp.Value, value) Then
                        featureDataType = Type.GetType(value)
                        featureDataTable.Columns.Add(columnName, featureDataType)
                    Else

                        ' One unsupported type name aborts the whole call, not just this block's
                        ' table.
                        Throw New Exception(
                            $"Block type: {row.BlockName}{vbCrLf}" +
                            $"Attribute: {columnName}{vbCrLf}" +
                            $"Data Type [{kvp.Value}] is not supported or mispelled in description")

                    End If
                Next

                'Filling the Feature DataTable with one feature per Block Reference
                For Each block As BlockReference In row.BlockReferences
                    ' The row is filled before it is added to the table at the end of the
                    ' reference's loop.
                    Dim feature = featureDataTable.NewRow
                    ' A fresh DwgToGeom built with its default constructor supplies the geometry,
                    ' so the point is the insertion point made by a default factory, and the
                    ' process-wide service provider is reset on each call.
                    feature.Geometry = New DwgToGeom().GetGeometry(block)
                    ' The default of -1 leaves the spatial reference unset unless the caller
                    ' passes one.
                    feature.Geometry.SRID = srid

                    'Reading and adding value to each feature's attribute 
                    For Each attId As ObjectId In block.AttributeCollection
                        ' Each attribute is opened through the same transaction, which disposes it
                        ' when it ends.
                        Dim attReference As AttributeReference =
                            CType(acTr.GetObject(attId, dbTrOpenMode),
                                AttributeReference)

                        Dim Tag = attReference.Tag
                        Dim TextString = attReference.TextString
                        Dim datatype As String = Nothing
                        Try
                            ' The column lookup by name also ignores case, and attributes with no
                            ' declared column are skipped.
                            If featureDataTable.Columns(Tag) IsNot Nothing Then

                                ' The property dictionary ignores case too, as tags are upper
                                ' case whatever case the comment declares the name in.
                                If properties.TryGetValue(Tag, datatype) Then

                                    Dim dbTextString As Object = TextString
                                    ' For any non-string column an empty text becomes DBNull,
                                    ' since an empty string cannot be converted to a number, date
                                    ' or boolean.
                                    If datatype.ToUpper <> "String".ToUpper Then
                                        If String.IsNullOrEmpty(TextString) Then
                                            dbTextString = DBNull.Value
                                        End If
                                    End If

                                    ' The row converts the text to the column's type; "3.5" in a
                                    ' Double column stores 3.5, while "abc" throws and goes to the
                                    ' handler below.
                                    feature.Item(Tag) = dbTextString

                                End If

                            End If

                        Catch ex1 As Exception
                            ' The dictionary ignores case, so the upper-cased tag finds the
                            ' declared property whatever its case.
                            If properties.TryGetValue(Tag.ToUpper,
                                    datatype) Then
                                ' A date the row could not convert is retried in day/month/year
                                ' form, so "5/3/2021" becomes 5 March 2021; a text in any other
                                ' form leaves the cell empty and adds no error row.
                                If datatype.ToUpper() = "DateTime".ToUpper Then
                                    Dim dt As Object = Nothing
                                    If DateTime.TryParseExact(
                                        TextString,
                                        "d/M/yyyy",
                                        System.Globalization.CultureInfo.InvariantCulture,
                                        Nothing, dt) Then

                                        feature.Item(Tag) = dt
                                    End If

                                ElseIf datatype.ToUpper() = "Boolean".ToUpper Then

                                    ' The row's own conversion rejects "1" for a boolean, so here
                                    ' "1" gives True and any other text gives False.
                                    feature.Item(Tag) = TextString = "1"

                                    'Choice to record all Text that Cannot be parsed
                                    'Here the TextString was not convertible to the expected Datatype
                                Else
                                    ' For the remaining types the rejected text is recorded with
                                    ' its tag, declared type and the block's location, and the
                                    ' feature's cell stays empty.
                                    Dim errRow = errorTable.NewRow
                                    errRow.Item("AttributeTag") = Tag
                                    errRow.Item("AttributeDataType") = datatype
                                    errRow.Item("AttributeValue") = TextString
                                    errRow.Geometry = New DwgToGeom().GetGeometry(block)
                                    errorTable.AddRow(errRow)
                                End If

                            End If
                        End Try
                    Next

                    ' The row is added even when some of its cells were left empty by failed
                    ' conversions.
                    featureDataTable.AddRow(feature)

                Next
                featureDataTables.Add(featureDataTable)
            Next
            ' Only reads took place, so committing just closes the transaction.
            acTr.Commit()
        End Using
        Return featureDataTables
    End Function

    ''' <summary>
    ''' The largest distance, in drawing units, allowed between an arc and the chords that replace
    ''' it; smaller values give more points.
    ''' </summary>
    Public Property ArcApproximationTolerance As Double = 0.05

    ''' <summary>
    ''' This is the least point count, used when an arc spans fewer tolerance steps than these
    ''' points make chords; longer arcs get a point per step. It must be at least 2, or the step
    ''' division below divides by zero. With the default of 2, radius 10 and tolerance 0.05 give
    ''' steps of about 0.2 rad, so a quarter arc (1.57 rad) gets 9 points.
    ''' </summary>
    Public Property ArcMinVertices As Integer = 2

    ''' <summary>
    ''' Rebuilds the arc as a temporary Arc from the angles of its start and end points seen from
    ''' its center, then drops the last point so the caller's next vertex supplies it.
    ''' </summary>
    Private Function GetApproximatedCurveCoordinates(ByVal curve As CircularArc3d) As Coordinate()
        Dim centerCoord As Coordinate = Me.GetCoordinate(curve.Center)
        Dim startPointCoord As Coordinate = Me.GetCoordinate(curve.StartPoint)
        Dim endPointCoord As Coordinate = Me.GetCoordinate(curve.EndPoint)
        Dim startAngle As Angle = Angle.TranslateToAutocad(New Angle(centerCoord, startPointCoord))
        Dim endAngle As Angle = Angle.TranslateToAutocad(New Angle(centerCoord, endPointCoord))
        Dim coordinates As Coordinate()
        Dim arc As Arc
        ' The normal is compared exactly; for any other normal the arc is rebuilt from the end
        ' angle to the start angle and its points reversed, so they still begin at the curve's
        ' start point.
        If (curve.Normal = GcGe.Vector3d.ZAxis) Then
            arc = New Arc(curve.Center, curve.Radius, startAngle.RadValue, endAngle.RadValue)
            coordinates = Me.GetApproximatedCurveCoordinates(arc)
        Else
            arc = New Arc(curve.Center, curve.Radius, endAngle.RadValue, startAngle.RadValue)
            coordinates = Me.GetApproximatedCurveCoordinates(arc).Reverse.ToArray
        End If
        ' The end point is left out because the polyline adds the next vertex itself; keeping it
        ' would repeat that point.
        Return coordinates.Take(coordinates.Count - 1).ToArray
    End Function

    ''' <summary>
    ''' The arc segment from a bulged 2D polyline vertex to the next vertex, as a lightweight
    ''' polyline's arc segment gives it. The bulge, positive counterclockwise, is the sagitta over
    ''' half the chord, so the arc's middle lies that far off the chord's middle, to the right of
    ''' the chord for a positive bulge.
    ''' </summary>
    Private Function GetApproximatedCurveCoordinates(ByVal vertex As Vertex2d, ByVal nextVertex As Vertex2d) As Coordinate()
        Dim startPoint As Point3d = vertex.Position
        Dim endPoint As Point3d = nextVertex.Position
        ' The middle point is the chord's middle moved by bulge times the chord vector turned a
        ' quarter clockwise; from (0,0) to (2,0) with bulge 1 it is (1,-1), giving a half circle.
        Dim middlePoint As Point3d = New Point3d(
            (startPoint.X + endPoint.X + vertex.Bulge * (endPoint.Y - startPoint.Y)) / 2,
            (startPoint.Y + endPoint.Y - vertex.Bulge * (endPoint.X - startPoint.X)) / 2,
            startPoint.Z)
        ' The three-point constructor gives the circle through the start, middle and end, which
        ' the arc overload above then cuts into chords.
        Return Me.GetApproximatedCurveCoordinates(New CircularArc3d(startPoint, middlePoint, endPoint))
    End Function

    ''' <summary>
    ''' Cuts an arc into equal angular steps, each no larger than the step that keeps chords within
    ''' the tolerance, and returns both ends with the points between.
    ''' </summary>
    Private Function GetApproximatedCurveCoordinates(ByVal arc As Arc) As Coordinate()
        Dim radius As Double = arc.Radius
        Dim tolerance As Double = Me.ArcApproximationTolerance
        ' A tolerance at or above the radius would put Acos outside its range, so it is set to
        ' half the radius; with radius 0.04 the step becomes 2·acos(0.5), about 2.09 rad.
        If radius - tolerance <= 0 Then
            tolerance = radius / 2
        End If
        ' This is the angle step whose chord deviates from the arc by the tolerance, computed as
        ' 2·acos((r−tolerance)/r). For r = 10 and tolerance = 0.05 it is about 0.2 rad.
        Dim alpha = 2 * Acos((radius - tolerance) / radius)

        Dim startAngle As Double = arc.StartAngle
        If (alpha < 0.0) Then
            alpha = alpha + 2 * PI
        End If
        Dim endAngle As Double
        ' An end angle not above the start one crosses zero, so a full turn is added; start 6.11
        ' rad and end 0.17 rad give an end of 6.46 rad and a sweep of about 0.35 rad, and equal
        ' angles give a full circle.
        If (arc.EndAngle > arc.StartAngle) Then
            endAngle = arc.EndAngle
        Else
            endAngle = arc.EndAngle + 2 * PI
        End If

        Dim coordinates As List(Of Coordinate) = New List(Of Coordinate)()
        Dim pointCount As Integer
        ' With the default tolerance and radius 10 a step is about 0.2 rad; a 0.1 rad sweep makes
        ' 0.5 steps, below ArcMinVertices − 1 = 1, so only the 2 end points are used.
        If ((endAngle - arc.StartAngle) / alpha < Me.ArcMinVertices - 1) Then
            pointCount = Me.ArcMinVertices
        Else
            ' The 0.35 rad sweep makes about 1.75 steps, so it rounds up to 2 steps and 3 points.
            pointCount = CInt(Math.Ceiling((endAngle - arc.StartAngle) / alpha) + 1)
        End If
        ' The sweep is then split evenly, so those 3 points lie about 0.175 rad apart and the last
        ' one falls exactly on the end angle.
        alpha = (endAngle - arc.StartAngle) / (pointCount - 1)
        ' Points are built from the center's X and Y only, so they carry no Z and are not rounded
        ' by the precision model.
        For i As Integer = 0 To pointCount - 1
            coordinates.Add(
                New Coordinate(
                    arc.Center.X + radius * Math.Cos(startAngle + alpha * i),
                    arc.Center.Y + radius * Math.Sin(startAngle + alpha * i)))
        Next i
        Return coordinates.ToArray
    End Function

End Class
