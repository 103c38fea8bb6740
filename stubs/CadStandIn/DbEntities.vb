' Stand-in for the CAD host (AutoCAD / BricsCAD .NET API, DatabaseServices): entities with layer,
' colour and hyperlinks; lines, single-line and multi-line texts, block references with attributes
' and attribute definitions. TransformBy moves, turns and scales them; GeometricExtents of a text
' is its box of about 0.7 x height per character. Not the maker's library.
#If BRX Then
Namespace Teigha.DatabaseServices
#Else
Namespace Autodesk.AutoCAD.DatabaseServices
#End If

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    Public Structure Extents3d
        Public ReadOnly Property MinPoint As Point3d
        Public ReadOnly Property MaxPoint As Point3d
        Public Sub New(ByVal min As Point3d, ByVal max As Point3d)
            MinPoint = min : MaxPoint = max
        End Sub
        Friend Shared Function FromPoints(ByVal pts As IEnumerable(Of Point3d)) As Extents3d
            Return New Extents3d(New Point3d(pts.Min(Function(p) p.X), pts.Min(Function(p) p.Y), pts.Min(Function(p) p.Z)),
                                 New Point3d(pts.Max(Function(p) p.X), pts.Max(Function(p) p.Y), pts.Max(Function(p) p.Z)))
        End Function
        Friend Function Corners() As Point3d()
            Return {MinPoint, New Point3d(MaxPoint.X, MinPoint.Y, MinPoint.Z), New Point3d(MinPoint.X, MaxPoint.Y, MinPoint.Z), MaxPoint}
        End Function
        Public Overrides Function ToString() As String
            Return "(" & MinPoint.ToString & "," & MaxPoint.ToString & ")"
        End Function
    End Structure

    Partial Public Class HyperLink
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Overrides Function ToString() As String
            Return If(Description <> "", Description, Name)
        End Function
    End Class

    Public Class HyperLinkCollection
        Implements IEnumerable(Of HyperLink)
        Private ReadOnly pEnt As Entity
        Friend Sub New(ByVal ent As Entity)
            pEnt = ent
        End Sub
        Public Sub Add(ByVal value As HyperLink)
            pEnt.Touch()
            pEnt.pLinks.Add(value)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return pEnt.pLinks.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As HyperLink
            Get
                Return pEnt.pLinks(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of HyperLink) Implements IEnumerable(Of HyperLink).GetEnumerator
            Return pEnt.pLinks.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Partial Public MustInherit Class Entity
        Inherits DBObject
        Friend pLayer As String = ""
        Friend pLinks As New List(Of HyperLink)
        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        Public Property Layer As String
            Get
                Return pLayer
            End Get
            Set(ByVal value As String)
                If pDb IsNot Nothing AndAlso Not CType(pDb.LayerTableId.Resolve, SymbolTable).Has(value) Then Throw New InvalidOperationException("eKeyNotFound: " & value)
                pLayer = value
            End Set
        End Property
        Public Property LayerId As ObjectId
            Get
                If pDb Is Nothing Then Return ObjectId.Null
                Return CType(pDb.LayerTableId.Resolve, SymbolTable)(pLayer)
            End Get
            Set(ByVal value As ObjectId)
                pLayer = CType(value.Resolve, SymbolTableRecord).Name
            End Set
        End Property
        Public ReadOnly Property Hyperlinks As HyperLinkCollection
            Get
                Return New HyperLinkCollection(Me)
            End Get
        End Property
        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Return Extents3d.FromPoints(BoxPoints)
            End Get
        End Property
        Friend MustOverride Function BoxPoints() As IEnumerable(Of Point3d)
        Public Sub TransformBy(ByVal transformation As Matrix3d)
            Touch()
            Transform(transformation)
        End Sub
        Friend MustOverride Sub Transform(ByVal m As Matrix3d)
        Public Overridable Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
        End Sub
        ''' <summary>the cloned entity's layer is found in the other drawing by name, or cloned there</summary>
        Friend Overrides Sub AfterClone(ByVal c As DBObject, ByVal map As IdMapping, ByVal drc As DuplicateRecordCloning)
            c.pDb.MapRecord(LayerId, map, drc)
        End Sub
        ''' <summary>new angle and length factors of the X and Y directions of angle a under m</summary>
        Friend Shared Function TurnAngle(ByVal a As Double, ByVal m As Matrix3d, ByRef fx As Double, ByRef fy As Double) As Double
            Dim xd As Vector3d = New Vector3d(Math.Cos(a), Math.Sin(a), 0).TransformBy(m)
            fx = xd.Length
            fy = New Vector3d(-Math.Sin(a), Math.Cos(a), 0).TransformBy(m).Length
            Return xd.AngleXY
        End Function
        ''' <summary>corners of a box w x h, from dy below to h - dy above p, turned by a about p</summary>
        Friend Shared Function Box(ByVal p As Point3d, ByVal a As Double, ByVal w As Double, ByVal h As Double, ByVal dy As Double) As IEnumerable(Of Point3d)
            Dim r As Matrix3d = Matrix3d.Rotation(a, Vector3d.ZAxis, p)
            Return {New Point3d(p.X, p.Y - dy, p.Z), New Point3d(p.X + w, p.Y - dy, p.Z), New Point3d(p.X + w, p.Y + h - dy, p.Z), New Point3d(p.X, p.Y + h - dy, p.Z)}.Select(Function(q) q.TransformBy(r))
        End Function
    End Class

    Partial Public MustInherit Class Curve
        Inherits Entity
    End Class

    Partial Public Class Line
        Inherits Curve
        Public Property StartPoint As Point3d
        Public Property EndPoint As Point3d
        Public Sub New()
        End Sub
        Public Sub New(ByVal pointer1 As Point3d, ByVal pointer2 As Point3d)
            StartPoint = pointer1 : EndPoint = pointer2
        End Sub
        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return {StartPoint, EndPoint}
        End Function
        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            StartPoint = StartPoint.TransformBy(m) : EndPoint = EndPoint.TransformBy(m)
        End Sub
        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(StartPoint) : stretchPoints.Add(EndPoint)
        End Sub
    End Class

    ''' <summary>single-line text; its box starts at Position (left, base line)</summary>
    Partial Public Class DBText
        Inherits Entity
        Public Property TextString As String = ""
        Public Property Position As Point3d
        Public Property AlignmentPoint As Point3d
        Public Property Rotation As Double
        Public Property Height As Double = 2.5
        Public Property WidthFactor As Double = 1.0
        Public Property HorizontalMode As TextHorizontalMode
        Public Property VerticalMode As TextVerticalMode
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "TEXT"
            End Get
        End Property
        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return Box(Position, Rotation, Math.Max(TextString.Length, 1) * Height * WidthFactor * 0.7, Height, 0)
        End Function
        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Dim fx As Double, fy As Double
            Rotation = TurnAngle(Rotation, m, fx, fy)
            Position = Position.TransformBy(m) : AlignmentPoint = AlignmentPoint.TransformBy(m)
            Height *= fy : WidthFactor *= fx / fy
        End Sub
        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(Position)
        End Sub
    End Class

    Partial Public Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String = ""
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTDEF"
            End Get
        End Property
    End Class

    ''' <summary>attribute of a block reference; a multi-line one carries its MText</summary>
    Partial Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String = ""
        Friend pMText As MText
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTRIB"
            End Get
        End Property
        Public ReadOnly Property IsMTextAttribute As Boolean
            Get
                Return pMText IsNot Nothing
            End Get
        End Property
        Public Property MTextAttribute As MText
            Get
                Return pMText
            End Get
            Set(ByVal value As MText)
                pMText = value
            End Set
        End Property
        ''' <summary>takes tag, value and text properties from the definition, placed by the block transform</summary>
        Public Sub SetAttributeFromBlock(ByVal attDef As AttributeDefinition, ByVal blockTransform As Matrix3d)
            Tag = attDef.Tag : TextString = attDef.TextString
            Position = attDef.Position : AlignmentPoint = attDef.AlignmentPoint : Rotation = attDef.Rotation
            Height = attDef.Height : WidthFactor = attDef.WidthFactor
            HorizontalMode = attDef.HorizontalMode : VerticalMode = attDef.VerticalMode
            pLayer = attDef.pLayer : Color = attDef.Color
            Transform(blockTransform)
        End Sub
        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            If pMText IsNot Nothing Then Return pMText.BoxPoints
            Return MyBase.BoxPoints
        End Function
        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            MyBase.Transform(m)
            If pMText IsNot Nothing Then pMText.Transform(m)
        End Sub
    End Class

    ''' <summary>multi-line text; its box hangs from Location (top left)</summary>
    Partial Public Class MText
        Inherits Entity
        Public Property Contents As String = ""
        Public Property Location As Point3d
        Public Property Rotation As Double
        Public Property TextHeight As Double = 2.5
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "MTEXT"
            End Get
        End Property
        ''' <summary>Contents without format codes, paragraphs as line breaks</summary>
        Public ReadOnly Property Text As String
            Get
                Dim RetVal As String = Contents.Replace("\P", vbCrLf)
                Return Text_Codes.Replace(RetVal, "")
            End Get
        End Property
        Private Shared ReadOnly Text_Codes As New System.Text.RegularExpressions.Regex("\\[ACFHQTW][^;]*;|\\[LlOoKk]|[{}]")
        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Dim lines() As String = Text.Split({vbCrLf}, StringSplitOptions.None)
            Dim w As Double = Math.Max(lines.Max(Function(l) l.Length), 1) * TextHeight * 0.7
            Dim h As Double = lines.Length * TextHeight * 5 / 3
            Return Box(Location, Rotation, w, h, h)
        End Function
        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Dim fx As Double, fy As Double
            Rotation = TurnAngle(Rotation, m, fx, fy)
            Location = Location.TransformBy(m)
            TextHeight *= fy
        End Sub
        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(Location)
        End Sub
    End Class

    Public Class AttributeCollection
        Implements IEnumerable(Of ObjectId)
        Private ReadOnly pRef As BlockReference
        Friend Sub New(ByVal ref As BlockReference)
            pRef = ref
        End Sub
        Private Function Live() As List(Of ObjectId)
            Return pRef.pAtts.Where(Function(i) i.IsValid AndAlso Not i.IsErased).ToList
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return Live.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As ObjectId
            Get
                Return Live()(index)
            End Get
        End Property
        ''' <summary>adds the attribute to the drawing, owned by the reference</summary>
        Public Function AppendAttribute(ByVal attributeToAdd As AttributeReference) As ObjectId
            pRef.Touch()
            Dim RetVal As ObjectId = pRef.pDb.AddObject(attributeToAdd, pRef.ObjectId)
            pRef.pAtts.Add(RetVal)
            Return RetVal
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Live.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>insert of a block definition; TransformBy takes its attributes along</summary>
    Partial Public Class BlockReference
        Inherits Entity
        Friend pBlock As ObjectId
        Friend pAtts As New List(Of ObjectId)
        Public Property Position As Point3d
        Public Property Rotation As Double
        Public Property ScaleFactors As Scale3d = New Scale3d(1)
        Public Sub New(ByVal position As Point3d, ByVal blockTableRecord As ObjectId)
            Me.Position = position : pBlock = blockTableRecord
        End Sub
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "INSERT"
            End Get
        End Property
        Public Property BlockTableRecord As ObjectId
            Get
                Return pBlock
            End Get
            Set(ByVal value As ObjectId)
                pBlock = value
            End Set
        End Property
        Public ReadOnly Property Name As String
            Get
                Return CType(pBlock.Resolve, SymbolTableRecord).Name
            End Get
        End Property
        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Return Matrix3d.Displacement(Point3d.Origin.GetVectorTo(Position)) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) *
                    Matrix3d.Scaling(ScaleFactors, Point3d.Origin)
            End Get
        End Property
        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Dim RetVal As New List(Of Point3d) From {Position}
            Dim m As Matrix3d = BlockTransform
            For Each id As ObjectId In CType(pBlock.Resolve, BlockTableRecord)
                Dim e As Entity = TryCast(id.Resolve, Entity)
                If e IsNot Nothing AndAlso Not TypeOf e Is AttributeDefinition Then RetVal.AddRange(e.GeometricExtents.Corners.Select(Function(p) p.TransformBy(m)))
            Next
            For Each id As ObjectId In AttributeCollection
                RetVal.AddRange(CType(id.Resolve, Entity).BoxPoints)
            Next
            Return RetVal
        End Function
        Friend Overrides Sub Transform(ByVal m As Matrix3d)
            Dim fx As Double, fy As Double
            Rotation = TurnAngle(Rotation, m, fx, fy)
            Position = Position.TransformBy(m)
            ScaleFactors = New Scale3d(ScaleFactors.X * fx, ScaleFactors.Y * fy, ScaleFactors.Z)
            For Each id As ObjectId In AttributeCollection
                CType(id.Resolve, Entity).TransformBy(m)
            Next
        End Sub
        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(Position)
        End Sub
    End Class

End Namespace
