' Stand-in for the CAD host's COM automation interface (AcadDocument, Blocks, ModelSpace.InsertBlock),
' reached through Document.GetAcadDocument. Not the maker's library.
#If BRX Then
Namespace BricscadApp
#Else
Namespace Autodesk.AutoCAD.Interop
#End If

    Partial Public Class AcadDocument
        Private ReadOnly pDoc As Document
        Friend Sub New(ByVal doc As Document)
            pDoc = doc
        End Sub
        Public ReadOnly Property Blocks As AcadBlocks
            Get
                Return New AcadBlocks(pDoc.Database)
            End Get
        End Property
        Public ReadOnly Property ModelSpace As AcadModelSpace
            Get
                Return New AcadModelSpace(pDoc.Database.CurrentSpaceId)
            End Get
        End Property
    End Class

End Namespace

#If BRX Then
Namespace BricscadDb
#Else
Namespace Autodesk.AutoCAD.Interop.Common
#End If

    Public Enum AcInsertUnits
        acInsertUnitsUnitless = 0
        acInsertUnitsInches = 1
        acInsertUnitsFeet = 2
        acInsertUnitsMiles = 3
        acInsertUnitsMillimeters = 4
        acInsertUnitsCentimeters = 5
        acInsertUnitsMeters = 6
    End Enum

    Public Class AcadBlocks
        Implements IEnumerable
        Private ReadOnly pDb As Database
        Friend Sub New(ByVal db As Database)
            pDb = db
        End Sub
        Private Function Table() As BlockTable
            Return CType(pDb.BlockTableId.Resolve, BlockTable)
        End Function
        ''' <summary>block by name</summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As AcadBlock
            Get
                Return New AcadBlock(Table()(CStr(index)))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Table.Select(Function(i) New AcadBlock(i)).ToList.GetEnumerator
        End Function
    End Class

    Partial Public Class AcadBlock
        Protected ReadOnly pId As ObjectId
        Friend Sub New(ByVal id As ObjectId)
            pId = id
        End Sub
        Private Function Rec() As BlockTableRecord
            Return CType(pId.Resolve, BlockTableRecord)
        End Function
        Public ReadOnly Property Name As String
            Get
                Return Rec.Name
            End Get
        End Property
        Public ReadOnly Property IsLayout As Boolean
            Get
                Return Rec.IsLayout
            End Get
        End Property
        Public ReadOnly Property IsXRef As Boolean
            Get
                Return Rec.IsFromExternalReference
            End Get
        End Property
        Public Property Units As AcInsertUnits
            Get
                Return CType(Rec.Units, AcInsertUnits)
            End Get
            Set(ByVal value As AcInsertUnits)
                Rec.Touch()
                Rec.Units = CType(value, UnitsValue)
            End Set
        End Property
    End Class

    Partial Public Class AcadModelSpace
        Inherits AcadBlock
        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub
        ''' <summary>
        ''' inserts a block at the point (Double(2)); a Name that is a drawing file defines the block
        ''' named like the file from the file's model space, replacing the entities of an existing
        ''' definition of that name, with the file's units
        ''' </summary>
        Public Function InsertBlock(ByVal InsertionPoint As Object, ByVal Name As String, ByVal Xscale As Double, ByVal Yscale As Double, ByVal Zscale As Double, ByVal Rotation As Double, Optional ByVal Password As Object = Nothing) As AcadBlockReference
            Dim db As Database = pId.Database
            Dim bt As BlockTable = CType(db.BlockTableId.Resolve, BlockTable)
            Dim btrId As ObjectId
            If Name.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) OrElse Name.IndexOfAny({"\"c, "/"c}) >= 0 Then
                Dim src As New Database(False, True)
                src.ReadDwgFile(Name, IO.FileShare.Read, True, "")
                Dim blName As String = IO.Path.GetFileNameWithoutExtension(Name.Replace("\"c, "/"c))
                If bt.Has(blName) Then
                    btrId = bt(blName)
                    For Each id As ObjectId In CType(btrId.Resolve, BlockTableRecord)
                        id.Resolve.Erase()
                    Next
                Else
                    btrId = bt.Add(New BlockTableRecord With {.Name = blName})
                End If
                Dim btr As BlockTableRecord = CType(btrId.Resolve, BlockTableRecord)
                btr.Touch()
                btr.Units = src.Insunits
                Dim map As New IdMapping
                For Each id As ObjectId In CType(src.CurrentSpaceId.Resolve, BlockTableRecord)
                    btr.pEntities.Add(id.Resolve.CloneInto(db, btrId, map, True, DuplicateRecordCloning.Ignore).ObjectId)
                Next
            Else
                btrId = bt(Name)
            End If
            Dim pt() As Double = CType(InsertionPoint, Double())
            Dim br As New BlockReference(New Point3d(pt(0), pt(1), pt(2)), btrId) With {.Rotation = Rotation, .ScaleFactors = New Scale3d(Xscale, Yscale, Zscale)}
            CType(pId.Resolve, BlockTableRecord).AppendEntity(br)
            For Each id As ObjectId In CType(btrId.Resolve, BlockTableRecord)
                Dim def As AttributeDefinition = TryCast(id.Resolve, AttributeDefinition)
                If def IsNot Nothing Then
                    Dim ar As New AttributeReference
                    ar.SetAttributeFromBlock(def, br.BlockTransform)
                    br.AttributeCollection.AppendAttribute(ar)
                End If
            Next
            Return New AcadBlockReference(br.ObjectId)
        End Function
    End Class

    Partial Public Class AcadBlockReference
        Private ReadOnly pId As ObjectId
        Friend Sub New(ByVal id As ObjectId)
            pId = id
        End Sub
        Public Sub Delete()
            pId.Resolve.Erase()
        End Sub
    End Class

End Namespace
