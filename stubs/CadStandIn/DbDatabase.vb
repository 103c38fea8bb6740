' Stand-in for the CAD host (AutoCAD / BricsCAD .NET API, DatabaseServices): the drawing database
' with its symbol tables (blocks with model space first, layers, registered applications), handles,
' cloning between drawings and a plain XML drawing file of the stand-in's own. Not the maker's library.
#If BRX Then
Namespace Teigha.DatabaseServices
#Else
Namespace Autodesk.AutoCAD.DatabaseServices
#End If

    Partial Public Class Database
        Implements IDisposable
        Friend ReadOnly pObjects As New Dictionary(Of Long, DBObject)
        Private pHandSeed As Long = 1
        Private ReadOnly pTm As New TransactionManager
        Private pFilename As String = ""
        Private pTables(2) As ObjectId
        Private pClayer As ObjectId
        Private pTduupdate As DateTime = DateTime.UtcNow
        Friend pViewTwist As Double
        Public Property Insunits As UnitsValue = UnitsValue.Millimeters

        ''' <summary>buildDefaultDrawing: block table with *Model_Space and *Paper_Space, layer "0", regapp "ACAD"</summary>
        Public Sub New(ByVal buildDefaultDrawing As Boolean, ByVal noDocument As Boolean)
            If buildDefaultDrawing Then
                pTables(0) = AddObject(New BlockTable, ObjectId.Null)
                pTables(1) = AddObject(New LayerTable, ObjectId.Null)
                pTables(2) = AddObject(New RegAppTable, ObjectId.Null)
                pClayer = Table(1).Add(New LayerTableRecord With {.Name = "0"})
                Table(2).Add(New RegAppTableRecord With {.Name = "ACAD"})
                Table(0).Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
                Table(0).Add(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
            End If
        End Sub
        Private Function Table(ByVal i As Integer) As SymbolTable
            Return CType(pTables(i).Resolve, SymbolTable)
        End Function
        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return pTables(0)
            End Get
        End Property
        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return pTables(1)
            End Get
        End Property
        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return pTables(2)
            End Get
        End Property
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Return Table(0)(BlockTableRecord.ModelSpace)
            End Get
        End Property
        Public ReadOnly Property Filename As String
            Get
                Return pFilename
            End Get
        End Property
        ''' <summary>time of the last save (UTC)</summary>
        Public ReadOnly Property Tduupdate As DateTime
            Get
                Return pTduupdate
            End Get
        End Property
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return pTm
            End Get
        End Property
        Friend Sub SetFilename(ByVal name As String)
            pFilename = name
        End Sub

        ''' <summary>makes the object resident: gives it the next handle and its owner</summary>
        Friend Function AddObject(ByVal obj As DBObject, ByVal owner As ObjectId) As ObjectId
            If obj.pDb IsNot Nothing Then Throw New InvalidOperationException("eAlreadyInDb")
            obj.pDb = Me : obj.pH = pHandSeed : obj.pOwner = owner
            pHandSeed += 1
            pObjects(obj.pH) = obj
            If TypeOf obj Is Entity AndAlso CType(obj, Entity).Layer = "" Then CType(obj, Entity).Layer = CType(pClayer.Resolve, SymbolTableRecord).Name
            If pTm.TopTransaction IsNot Nothing Then pTm.TopTransaction.Added(obj)
            Return obj.ObjectId
        End Function

        Public Function TryGetObjectId(ByVal objHandle As Handle, ByRef id As ObjectId) As Boolean
            id = If(pObjects.ContainsKey(objHandle.Value), New ObjectId(Me, objHandle.Value), ObjectId.Null)
            Return Not id.IsNull
        End Function

        ''' <summary>
        ''' copies the entities into the block table record ownerId of this database; idMap gets a
        ''' primary pair for each given id and a further pair for each object cloned or mapped with it
        ''' </summary>
        Public Sub WblockCloneObjects(ByVal identifiers As ObjectIdCollection, ByVal id As ObjectId, ByVal mapping As IdMapping, ByVal cloning As DuplicateRecordCloning, ByVal deferTranslation As Boolean)
            Dim owner As BlockTableRecord = CType(id.Resolve, BlockTableRecord)
            owner.Touch()
            For Each srcId As ObjectId In identifiers
                owner.pEntities.Add(srcId.Resolve.CloneInto(Me, id, mapping, True, cloning).ObjectId)
            Next
        End Sub
        ''' <summary>id in this database of a record that srcId references: found by name or cloned</summary>
        Friend Function MapRecord(ByVal srcId As ObjectId, ByVal map As IdMapping, ByVal drc As DuplicateRecordCloning) As ObjectId
            If srcId.IsNull OrElse Not srcId.IsValid Then Return ObjectId.Null
            If srcId.pDb Is Me Then Return srcId
            If map.Contains(srcId) Then Return map(srcId).Value
            Dim rec As SymbolTableRecord = TryCast(srcId.Resolve, SymbolTableRecord)
            If rec Is Nothing Then Return ObjectId.Null
            Dim t As SymbolTable = pTables.Select(Function(i) CType(i.Resolve, SymbolTable)).First(Function(x) x.GetType Is rec.pOwner.Resolve.GetType)
            If t.Has(rec.Name) Then
                map.Add(New IdPair(srcId, t(rec.Name), False))
                Return t(rec.Name)
            End If
            t.Touch()
            Dim c As DBObject = rec.CloneInto(Me, t.ObjectId, map, False, drc)
            t.pItems.Add(c.ObjectId)
            Return c.ObjectId
        End Function

        ''' <summary>writes the drawing in the stand-in's XML format</summary>
        Public Sub SaveAs(ByVal fileName As String, Optional ByVal version As DwgVersion = DwgVersion.Current)
            pTduupdate = DateTime.UtcNow
            Dim x As New XElement("CadStandInDrawing",
                New XAttribute("handseed", Hex(pHandSeed)), New XAttribute("tables", String.Join(" ", pTables.Select(Function(i) Hex(i.pH)))),
                New XAttribute("clayer", Hex(pClayer.pH)), New XAttribute("insunits", Insunits.ToString),
                New XAttribute("viewtwist", pViewTwist.ToString("R", Inv)), New XAttribute("tduupdate", pTduupdate.ToString("o", Inv)))
            For Each o As DBObject In pObjects.Values
                If Not o.pErased Then
                    Dim e As XElement = Enc(o, GetType(Object))
                    e.Name = "o"
                    e.SetAttributeValue("h", Hex(o.pH))
                    x.Add(e)
                End If
            Next
            x.Save(fileName)
            pFilename = fileName
        End Sub
        Public Sub ReadDwgFile(ByVal fileName As String, ByVal sharing As IO.FileShare, ByVal allowCPConversion As Boolean, ByVal password As String)
            Dim x As XElement = XElement.Load(fileName)
            pObjects.Clear()
            pHandSeed = Convert.ToInt64(x.@handseed, 16)
            pTables = x.@tables.Split(" "c).Select(Function(s) New ObjectId(Me, Convert.ToInt64(s, 16))).ToArray
            pClayer = New ObjectId(Me, Convert.ToInt64(x.@clayer, 16))
            Insunits = CType([Enum].Parse(GetType(UnitsValue), x.@insunits), UnitsValue)
            pViewTwist = Double.Parse(x.@viewtwist, Inv)
            pTduupdate = DateTime.Parse(x.@tduupdate, Inv, Globalization.DateTimeStyles.RoundtripKind)
            For Each e As XElement In x.Elements("o")
                Dim o As DBObject = CType(Dec(e, GetType(Object)), DBObject)
                o.pDb = Me : o.pH = Convert.ToInt64(e.@h, 16)
                pObjects(o.pH) = o
            Next
            pFilename = fileName
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Private Shared Function IsSimple(ByVal t As Type) As Boolean
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(DateTime) OrElse t Is GetType(Decimal)
        End Function
        Private Shared Function Enc(ByVal v As Object, ByVal declared As Type) As XElement
            Dim e As New XElement("v")
            If v Is Nothing Then
                e.SetAttributeValue("null", 1)
                Return e
            End If
            Dim t As Type = v.GetType
            If t IsNot declared Then e.SetAttributeValue("t", t.Name)
            If TypeOf v Is ObjectId Then
                e.Value = If(CType(v, ObjectId).IsNull, "", Hex(CType(v, ObjectId).pH))
            ElseIf TypeOf v Is DateTime Then
                e.Value = CDate(v).ToString("o", Inv)
            ElseIf IsSimple(t) Then
                e.Value = Convert.ToString(v, Inv)
            ElseIf TypeOf v Is IList Then
                Dim et As Type = t.GetGenericArguments(0)
                For Each i As Object In CType(v, IList)
                    If Not (TypeOf i Is ObjectId AndAlso (Not CType(i, ObjectId).IsValid OrElse CType(i, ObjectId).IsErased)) Then e.Add(Enc(i, et))
                Next
            Else
                For Each f As Reflection.FieldInfo In DBObject.Fields(t)
                    Dim c As XElement = Enc(f.GetValue(v), f.FieldType)
                    c.Name = f.Name
                    e.Add(c)
                Next
            End If
            Return e
        End Function
        Private Shared pTypes As Dictionary(Of String, Type)
        Private Function Dec(ByVal e As XElement, ByVal declared As Type) As Object
            If e.@null IsNot Nothing Then Return Nothing
            Dim t As Type = declared
            If e.@t IsNot Nothing Then
                If pTypes Is Nothing Then pTypes = GetType(Database).Assembly.GetTypes.GroupBy(Function(y) y.Name).ToDictionary(Function(g) g.Key, Function(g) g.First)
                If Not pTypes.TryGetValue(e.@t, t) Then t = Type.GetType("System." & e.@t)
            End If
            If t Is GetType(ObjectId) Then Return If(e.Value = "", ObjectId.Null, New ObjectId(Me, Convert.ToInt64(e.Value, 16)))
            If t Is GetType(DateTime) Then Return DateTime.Parse(e.Value, Inv, Globalization.DateTimeStyles.RoundtripKind)
            If t.IsEnum Then Return [Enum].Parse(t, e.Value)
            If IsSimple(t) Then Return Convert.ChangeType(e.Value, t, Inv)
            If GetType(IList).IsAssignableFrom(t) Then
                Dim l As IList = CType(Activator.CreateInstance(t), IList)
                For Each c As XElement In e.Elements
                    l.Add(Dec(c, t.GetGenericArguments(0)))
                Next
                Return l
            End If
            ' A boxed structure is held As ValueType: VB would copy it when held As Object.
            Dim vo As ValueType = Nothing, o As Object = Nothing
            If t.IsValueType Then vo = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(t), ValueType) Else o = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(t)
            For Each f As Reflection.FieldInfo In DBObject.Fields(t)
                Dim c As XElement = e.Element(f.Name)
                If c Is Nothing Then Continue For
                If t.IsValueType Then f.SetValue(vo, Dec(c, f.FieldType)) Else f.SetValue(o, Dec(c, f.FieldType))
            Next
            Return If(t.IsValueType, vo, o)
        End Function
    End Class

    ''' <summary>named records in insertion order; enumeration skips erased ones</summary>
    Partial Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Friend pItems As New List(Of ObjectId)
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "TABLE"
            End Get
        End Property
        Public Function Has(ByVal name As String) As Boolean
            Return Not Find(name).IsNull
        End Function
        Default Public ReadOnly Property Item(ByVal name As String) As ObjectId
            Get
                Dim RetVal As ObjectId = Find(name)
                If RetVal.IsNull Then Throw New InvalidOperationException("eKeyNotFound: " & name)
                Return RetVal
            End Get
        End Property
        Private Function Find(ByVal name As String) As ObjectId
            Return Me.FirstOrDefault(Function(i) String.Equals(CType(i.Resolve, SymbolTableRecord).Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function Add(ByVal value As SymbolTableRecord) As ObjectId
            If Has(value.Name) Then Throw New InvalidOperationException("eDuplicateRecordName: " & value.Name)
            Touch()
            Dim RetVal As ObjectId = pDb.AddObject(value, ObjectId)
            pItems.Add(RetVal)
            Return RetVal
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return pItems.Where(Function(i) i.IsValid AndAlso Not i.IsErased).ToList.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
    Public Class BlockTable
        Inherits SymbolTable
    End Class
    Public Class LayerTable
        Inherits SymbolTable
    End Class
    Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Partial Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String = ""
    End Class
    Partial Public Class RegAppTableRecord
        Inherits SymbolTableRecord
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "APPID"
            End Get
        End Property
    End Class
    Partial Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByAci, 7)
        Public Property IsOff As Boolean
        Public Property IsFrozen As Boolean
        Public Property IsLocked As Boolean
        Public Property IsPlottable As Boolean = True
        Public Property Description As String = ""
        ''' <summary>line weight in 1/100 mm, -3 = default</summary>
        Public Property LineWeight As Integer = -3
        ''' <summary>transparency in percent</summary>
        Public Property Transparency As Integer
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LAYER"
            End Get
        End Property
    End Class

    ''' <summary>block definition; the layouts *Model_Space and *Paper_Space are block table records too</summary>
    Partial Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)
        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"
        Friend pEntities As New List(Of ObjectId)
        Public Property Units As UnitsValue
        ''' <summary>file of an external reference ("" for a block of this drawing)</summary>
        Public Property PathName As String = ""
        Public Property IsFromOverlayReference As Boolean
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "BLOCK_RECORD"
            End Get
        End Property
        Public ReadOnly Property IsLayout As Boolean
            Get
                Return Name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) OrElse Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
        Public ReadOnly Property IsAnonymous As Boolean
            Get
                Return Name.StartsWith("*") AndAlso Not IsLayout
            End Get
        End Property
        Public ReadOnly Property IsFromExternalReference As Boolean
            Get
                Return PathName <> ""
            End Get
        End Property
        Public Function AppendEntity(ByVal entity As Entity) As ObjectId
            Touch()
            Dim RetVal As ObjectId = pDb.AddObject(entity, ObjectId)
            pEntities.Add(RetVal)
            Return RetVal
        End Function
        ''' <summary>references of this block anywhere in the drawing</summary>
        Public Function GetBlockReferenceIds(ByVal directOnly As Boolean, ByVal forceValidity As Boolean) As ObjectIdCollection
            Dim RetVal As New ObjectIdCollection
            For Each o As DBObject In pDb.pObjects.Values
                Dim br As BlockReference = TryCast(o, BlockReference)
                If br IsNot Nothing AndAlso Not br.pErased AndAlso br.pBlock = ObjectId AndAlso Not br.pOwner.IsErased Then RetVal.Add(br.ObjectId)
            Next
            Return RetVal
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return pEntities.Where(Function(i) i.IsValid AndAlso Not i.IsErased).ToList.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>the current view of a document (see Editor.GetCurrentView)</summary>
    Public Class ViewTableRecord
        Public Property ViewTwist As Double
    End Class

End Namespace
