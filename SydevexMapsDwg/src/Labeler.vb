' Creates and places labelled point blocks in the active drawing database. On construction it
' looks up the block definition named by BlockName, or builds one from a circle and a single
' attribute definition, and keeps its id. TrySetBlock can switch to another existing block if that
' block has a visible attribute with the wanted tag. AppendLabelsInBlock inserts one scaled
' reference per distinct coordinate into a target block table record and fills the tagged
' attribute with the label text. AppendLabelsInModel sends the same work to model space, and each
' entry point opens its own transaction.
Imports Gssoft.Gscad.Runtime
Imports Gssoft.Gscad.DatabaseServices
Imports Gssoft.Gscad.GraphicsInterface
Imports Gssoft.Gscad.Geometry

''' <summary>
''' Facilitates appending hyper linked labels to named BlockTableRecord.
''' </summary>
Public Class Labeler
    '''<remarks>
    ''' Scale Denominator coresponds to 1 : 1000
    '''</remarks>
    Private Const ATTRIBUTE_HEIGHT As Double = 1.3
    Private _blockid As ObjectId
    Private _blockname As String = "APAL_POINT"
    ''' <summary>
    ''' The default of 1000 gives an insertion scale of exactly 1 in AppendLabelsInBlock.
    ''' </summary>
    Private _scaledenominator As Double = 1000
    Private _attributetag As String = "POINT_NAME"

    Public Sub New()
        _blockid = GetBlockDefinition()
    End Sub

    ''' <summary>
    ''' The radius is written before GetBlockDefinition runs because the circle reads it when a new
    ''' definition is built. If a block named BlockName already exists, the argument has no visible
    ''' effect.
    ''' </summary>
    Public Sub New(blockCircleRadius As Double)
        _DefaultBlockCircleRadius = blockCircleRadius
        _blockid = GetBlockDefinition()
    End Sub

    ''' <summary>
    ''' Block attribute tag used to provide the named points with their label text.
    ''' </summary>
    Public ReadOnly Property AttributeTag As String
        Get
            Return _attributetag
        End Get
    End Property

    Public Property ScaleDenominator As Double
        Get
            Return _scaledenominator
        End Get
        Set(value As Double)
            ' Zero is rejected; any other value, negative included, is accepted.
            If value = 0 Then Throw New System.DivideByZeroException("ScaleDenominator must be different than zero")
            _scaledenominator = value
        End Set
    End Property


    Public Property BlockName As String
        Get
            Return _blockname
        End Get
        Private Set(value As String)
            _blockname = value
        End Set
    End Property

    ''' <summary>
    ''' ObjectId for block definition
    ''' </summary>
    Public ReadOnly Property Block As ObjectId
        Get
            Return _blockid
        End Get
    End Property

    ''' <summary>
    ''' A read-only auto property can only be assigned in a constructor, so the second constructor
    ''' writes its backing field directly.
    ''' </summary>
    Public ReadOnly Property DefaultBlockCircleRadius As Double = 0.5

    ''' <summary>
    ''' An empty attributetag keeps the current AttributeTag and only tests that the block carries
    ''' it. A non-empty one also replaces AttributeTag on success. On failure the block id, name and
    ''' tag are left unchanged.
    ''' </summary>
    Public Function TrySetBlock(objectid As ObjectId, Optional attributetag As String = "") As Boolean
        Dim db As Database = Active.Database
        Dim result As Boolean = False
        Using tr As Transaction = Active.Database.TransactionManager.StartTransaction
            Dim obj As DBObject = objectid.GetObject(OpenMode.ForRead)
            If TypeOf (obj) Is BlockTableRecord Then
                Dim btr As BlockTableRecord = obj
                If btr.HasAttributeDefinitions Then
                    For Each id As ObjectId In btr
                        ' Only attribute definitions are opened; other entities in the block are
                        ' skipped by comparing runtime classes.
                        If id.ObjectClass = RXObject.GetClass(GetType(AttributeDefinition)) Then
                            Dim ad As AttributeDefinition = id.GetObject(OpenMode.ForRead)
                            If String.IsNullOrEmpty(attributetag) AndAlso ad.Tag = Me.AttributeTag AndAlso ad.Visible Then
                                result = True
                                Me.BlockName = btr.Name
                                Exit For
                            ElseIf Not String.IsNullOrEmpty(attributetag) AndAlso ad.Tag = attributetag AndAlso ad.Visible Then
                                result = True
                                Me.BlockName = btr.Name
                                _attributetag = attributetag
                                Exit For
                            End If
                        End If
                    Next
                Else
                    result = False
                End If
            Else
                result = False
            End If
            tr.Commit()
        End Using
        If result Then
            ' The id is stored only after the transaction closes, and only when a visible matching
            ' attribute was found.
            _blockid = objectid
        End If
        Return result
    End Function

    ''' <summary>
    ''' Appends Labels in passes in blocktablerecord
    ''' </summary>
    ''' <param name="coords">points enumerations that get labelled.</param>
    ''' <param name="containingblockid">blockid reference to blocktablerecord for where labels are appended.</param>
    ''' <remarks>enitites with coelliding labels are hidden.</remarks>
    Public Sub AppendLabelsInBlock(coords As IEnumerable(Of PointNames.CoordinateWithLabel), containingblockid As ObjectId)
        ' The class is checked before opening so a wrong id fails at once, before any object is
        ' opened for write.
        If Not containingblockid.ObjectClass = RXObject.GetClass(GetType(BlockTableRecord)) Then
            Throw New InvalidCastException("provided ObjectId should reference BlockTableRecord")
        End If
        Using tr As Transaction = Active.Database.TransactionManager.StartTransaction
            Dim containingblock As BlockTableRecord = containingblockid.GetObject(OpenMode.ForWrite)
            ' Distinct relies on the coordinate type's own equality, so equal entries produce a
            ' single reference.
            Dim list As List(Of PointNames.CoordinateWithLabel) = coords.Distinct.ToList(Of PointNames.CoordinateWithLabel)
            ' For example, ScaleDenominator 500 gives 0.5 and 2000 gives 2, applied uniformly on
            ' all three axes.
            Dim scale As Double = ScaleDenominator / 1000
            For Each coord As PointNames.CoordinateWithLabel In list
                Dim br As New BlockReference(New Point3d(coord.X, coord.Y, 0), _blockid) With {
                    .ScaleFactors = New Scale3d(scale)}
                containingblock.AppendEntity(br)
                tr.AddNewlyCreatedDBObject(br, True)
                br.Layer = coord.Layer
                ' Every attribute definition in the current block gets a reference. Only the one
                ' whose tag matches AttributeTag receives the label text and alignment point. All
                ' of them take the coordinate's height, layer, text style and visibility.
                For Each id As ObjectId In DirectCast(_blockid.GetObject(OpenMode.ForRead), BlockTableRecord)
                    If id.ObjectClass.Name = "AcDbAttributeDefinition" Then
                        Dim ad As AttributeDefinition = id.GetObject(OpenMode.ForRead)
                        Dim att As New AttributeReference
                        ' Copying from the definition with the reference's transform places
                        ' default attributes relative to the insertion point and scale. The tagged
                        ' attribute's alignment point is then overridden with the label centre.
                        att.SetAttributeFromBlock(ad, br.BlockTransform)
                        If att.Tag = Me.AttributeTag Then
                            att.AlignmentPoint = New Point3d(coord.LabelCenter.X, coord.LabelCenter.Y, 0)
                            att.TextString = coord.Label
                        End If
                        att.Height = coord.Height
                        att.Layer = coord.Layer
                        att.TextStyleId = Active.GetOrCreateTextStyle(coord.TextStyle, Nothing)
                        ' A Collides value of Nothing or False leaves the label shown; True hides
                        ' it.
                        att.Visible = Not coord.Collides.GetValueOrDefault() 'if exists and true then hide
                        br.AttributeCollection.AppendAttribute(att)
                        tr.AddNewlyCreatedDBObject(att, True)
                    End If
                Next
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Appends Labels in ModelSpace
    ''' </summary>
    ''' <param name="coords">points enumerations that get labelled.</param>
    ''' <remarks>enitites with coelliding labels are hidden.</remarks>
    Public Sub AppendLabelsInModel(coords As IEnumerable(Of PointNames.CoordinateWithLabel))
        ' This outer transaction encloses the one started inside AppendLabelsInBlock, so that
        ' inner commit becomes part of this one.
        Using tr = Active.Database.TransactionManager.StartTransaction
            Dim bt As BlockTable = Active.Database.BlockTableId.GetObject(OpenMode.ForRead)
            AppendLabelsInBlock(coords, bt(BlockTableRecord.ModelSpace))
            tr.Commit()
        End Using
    End Sub

    Private Function GetBlockDefinition() As ObjectId
        Dim db As Database = Active.Database
        Using tr As Transaction = Active.Database.TransactionManager.StartTransaction
            ' Open the block table for read
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' An existing definition is reused unchanged, so the radius and attribute height
            ' chosen here apply only to newly built blocks.
            If bt.Has(Me.BlockName) Then
                tr.Commit()
                Return bt(Me.BlockName)
            Else
                ' Create a regular block (BlockTable Record) with the Name
                Dim btr As New BlockTableRecord With {
                    .Name = Me.BlockName,
                    .Origin = New Point3d(0.0, 0.0, 0.0)}
                ' The block table was opened for read and must be upgraded before a record can be
                ' added.
                bt.UpgradeOpen()
                bt.Add(btr)
                ' Add the new block to the transaction
                tr.AddNewlyCreatedDBObject(btr, True)
                Dim blockEntites As New DBObjectCollection

                Dim c As New Circle With {
                        .Center = New Point3d(0.0, 0.0, 0.0),
                        .Radius = DefaultBlockCircleRadius}
                blockEntites.Add(c)

                Dim ad As New AttributeDefinition() With {
                    .Tag = Me.AttributeTag,
                    .Height = ATTRIBUTE_HEIGHT,
                    .Position = New Point3d(ATTRIBUTE_HEIGHT, 0.0, 0.0),
                    .Justify = AttachmentPoint.MiddleCenter
                }

                blockEntites.Add(ad)

                ' Entities are appended only after the record is in the database, so each new
                ' object joins the same transaction.
                For Each ent As Entity In blockEntites
                    btr.AppendEntity(ent)
                    tr.AddNewlyCreatedDBObject(ent, True)
                Next
                tr.Commit()
                Return btr.ObjectId
            End If
        End Using
    End Function

End Class
