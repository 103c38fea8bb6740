' Stand-in for the CAD host (AutoCAD / BricsCAD .NET API, DatabaseServices core): object ids and
' handles, the base database object with owner, erase flag and XData per registered application,
' transactions (Commit keeps, Dispose without Commit undoes every change and every added object),
' id mapping for cloning. Not the maker's library.
#If BRX Then
Namespace Teigha.DatabaseServices
#Else
Namespace Autodesk.AutoCAD.DatabaseServices
#End If

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum DuplicateRecordCloning
        NotApplicable = 0
        Ignore = 1
        Replace = 2
        MangleName = 4
    End Enum

    Public Enum DwgVersion
        Current = 0
    End Enum

    Public Enum UnitsValue
        Undefined = 0
        Inches = 1
        Feet = 2
        Miles = 3
        Millimeters = 4
        Centimeters = 5
        Meters = 6
    End Enum

    Public Structure Handle
        Public ReadOnly Property Value As Long
        Public Sub New(ByVal value As Long)
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return Hex(Value)
        End Function
    End Structure

    Public Structure ObjectId
        Friend ReadOnly pDb As Database
        Friend ReadOnly pH As Long
        Friend Sub New(ByVal db As Database, ByVal h As Long)
            pDb = db : pH = h
        End Sub
        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId
            End Get
        End Property
        Public ReadOnly Property IsNull As Boolean
            Get
                Return pDb Is Nothing
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return pDb IsNot Nothing AndAlso pDb.pObjects.ContainsKey(pH)
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return IsValid AndAlso Resolve.pErased
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(pH)
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return pDb
            End Get
        End Property
        Public ReadOnly Property ObjectClass As RXClass
            Get
                Dim o As DBObject = Resolve()
                Return New RXClass(o.GetType.Name, o.DxfName)
            End Get
        End Property
        Friend Function Resolve() As DBObject
            Dim RetVal As DBObject = Nothing
            If pDb IsNot Nothing Then pDb.pObjects.TryGetValue(pH, RetVal)
            Return RetVal
        End Function
        Public Shared Operator =(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.pDb Is b.pDb AndAlso a.pH = b.pH
        End Operator
        Public Shared Operator <>(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return Not a = b
        End Operator
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso CType(obj, ObjectId) = Me
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return pH.GetHashCode
        End Function
        Public Overrides Function ToString() As String
            Return "(" & If(IsNull, "0", Hex(pH)) & ")"
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits System.Collections.ObjectModel.Collection(Of ObjectId)
    End Class

    Public Class DBObjectCollection
        Inherits System.Collections.ObjectModel.Collection(Of DBObject)
    End Class

    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object
        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            Me.TypeCode = CShort(typeCode) : Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return "(" & TypeCode & "," & Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture) & ")"
        End Function
    End Structure

    Public Class ResultBuffer
        Implements IEnumerable(Of TypedValue), IDisposable
        Private ReadOnly pList As New List(Of TypedValue)
        Public Sub New(ByVal ParamArray values() As TypedValue)
            pList.AddRange(values)
        End Sub
        Public Sub Add(ByVal value As TypedValue)
            pList.Add(value)
        End Sub
        Public Function AsArray() As TypedValue()
            Return pList.ToArray
        End Function
        Public Function GetEnumerator() As IEnumerator(Of TypedValue) Implements IEnumerable(Of TypedValue).GetEnumerator
            Return pList.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pList.GetEnumerator
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Structure IdPair
        Public ReadOnly Property Key As ObjectId
        Public ReadOnly Property Value As ObjectId
        Public ReadOnly Property IsPrimary As Boolean
        Public Sub New(ByVal key As ObjectId, ByVal value As ObjectId, ByVal isPrimary As Boolean)
            Me.Key = key : Me.Value = value : Me.IsPrimary = isPrimary
        End Sub
    End Structure

    ''' <summary>source id to clone id, in the order the clones were made</summary>
    Public Class IdMapping
        Implements IEnumerable(Of IdPair), IDisposable
        Private ReadOnly pPairs As New List(Of IdPair)
        Public Sub Add(ByVal pair As IdPair)
            pPairs.Add(pair)
        End Sub
        Public Function Contains(ByVal key As ObjectId) As Boolean
            Return pPairs.Any(Function(p) p.Key = key)
        End Function
        Default Public ReadOnly Property Item(ByVal key As ObjectId) As IdPair
            Get
                Return pPairs.First(Function(p) p.Key = key)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of IdPair) Implements IEnumerable(Of IdPair).GetEnumerator
            Return pPairs.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pPairs.GetEnumerator
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Base of every object in a drawing database. Its state is held in plain fields, so a
    ''' transaction can keep a copy and put it back, and a drawing file can hold it.
    ''' </summary>
    <Serializable>
    Partial Public MustInherit Class DBObject
        Implements IDisposable
        <NonSerialized> Friend pDb As Database
        <NonSerialized> Friend pH As Long
        <NonSerialized> Friend pWrite As Boolean
        Friend pOwner As ObjectId
        Friend pErased As Boolean
        Friend pXData As New List(Of TypedValue)

        Friend Overridable ReadOnly Property DxfName As String
            Get
                Return Me.GetType().Name.ToUpper
            End Get
        End Property
        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(pDb Is Nothing, ObjectId.Null, New ObjectId(pDb, pH))
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(pH)
            End Get
        End Property
        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return pOwner
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return pDb
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return pErased
            End Get
        End Property
        Public ReadOnly Property IsWriteEnabled As Boolean
            Get
                Return pWrite
            End Get
        End Property
        ''' <summary>the stand-in holds no proxy objects</summary>
        Public ReadOnly Property IsAProxy As Boolean
            Get
                Return False
            End Get
        End Property
        Public Sub UpgradeOpen()
            Touch()
            pWrite = True
        End Sub
        Public Sub [Erase]()
            [Erase](True)
        End Sub
        ''' <summary>erases (or restores) the object and the objects it owns</summary>
        Public Sub [Erase](ByVal erasing As Boolean)
            Touch()
            pErased = erasing
            For Each f As FieldInfo In Fields(Me.GetType())
                If f.FieldType Is GetType(List(Of ObjectId)) Then
                    For Each child As ObjectId In CType(f.GetValue(Me), List(Of ObjectId))
                        If child.IsValid Then child.Resolve.Erase(erasing)
                    Next
                End If
            Next
        End Sub

        ''' <summary>XData of all applications; setting it replaces the data of the applications in the buffer</summary>
        Public Property XData As ResultBuffer
            Get
                If pXData.Count = 0 Then Return Nothing
                Return New ResultBuffer(pXData.ToArray)
            End Get
            Set(ByVal value As ResultBuffer)
                Touch()
                Dim groups As New List(Of List(Of TypedValue))
                For Each tv As TypedValue In value
                    If tv.TypeCode = 1001 Then
                        If pDb IsNot Nothing Then
                            Dim rat As SymbolTable = CType(pDb.RegAppTableId.Resolve, SymbolTable)
                            If Not rat.Has(CStr(tv.Value)) Then Throw New InvalidOperationException("eRegappIdNotFound: " & CStr(tv.Value))
                        End If
                        groups.Add(New List(Of TypedValue))
                    ElseIf groups.Count = 0 Then
                        Throw New InvalidOperationException("eBadDxfSequence")
                    End If
                    groups(groups.Count - 1).Add(tv)
                Next
                For Each g As List(Of TypedValue) In groups
                    Dim old As List(Of TypedValue) = AppGroup(CStr(g(0).Value))
                    Dim at As Integer = If(old.Count > 0, pXData.IndexOf(old(0)), pXData.Count)
                    pXData.RemoveRange(at, old.Count)
                    If g.Count > 1 Then pXData.InsertRange(at, g)
                Next
            End Set
        End Property
        Private Function AppGroup(ByVal app As String) As List(Of TypedValue)
            Dim RetVal As New List(Of TypedValue)
            Dim inApp As Boolean = False
            For Each tv As TypedValue In pXData
                If tv.TypeCode = 1001 Then inApp = String.Equals(CStr(tv.Value), app, StringComparison.OrdinalIgnoreCase)
                If inApp Then RetVal.Add(tv)
            Next
            Return RetVal
        End Function
        Public Function GetXDataForApplication(ByVal applicationName As String) As ResultBuffer
            Dim g As List(Of TypedValue) = AppGroup(applicationName)
            If g.Count = 0 Then Return Nothing
            Return New ResultBuffer(g.ToArray)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>lets the top transaction of the object's database keep its state before a change</summary>
        Friend Sub Touch()
            If pDb IsNot Nothing AndAlso pDb.TransactionManager.TopTransaction IsNot Nothing Then pDb.TransactionManager.TopTransaction.Track(Me)
        End Sub

        ''' <summary>copy of the object with its own lists and owned sub-objects</summary>
        Friend Function Snapshot() As DBObject
            Dim c As DBObject = CType(MemberwiseClone(), DBObject)
            For Each f As FieldInfo In Fields(Me.GetType())
                Dim v As Object = f.GetValue(Me)
                If TypeOf v Is IList Then
                    f.SetValue(c, Activator.CreateInstance(f.FieldType, v))
                ElseIf TypeOf v Is DBObject Then
                    f.SetValue(c, CType(v, DBObject).Snapshot)
                End If
            Next
            Return c
        End Function
        Friend Sub RestoreFrom(ByVal s As DBObject)
            For Each f As FieldInfo In Fields(Me.GetType())
                f.SetValue(Me, f.GetValue(s))
            Next
        End Sub

        ''' <summary>
        ''' clones the object into another database: owned objects (id lists) are cloned with it,
        ''' referenced symbol table records are found there by name or cloned
        ''' </summary>
        Friend Function CloneInto(ByVal dest As Database, ByVal owner As ObjectId, ByVal map As IdMapping, ByVal primary As Boolean, ByVal drc As DuplicateRecordCloning) As DBObject
            Dim c As DBObject = Snapshot()
            c.pErased = False : c.pWrite = False : c.pDb = Nothing
            dest.AddObject(c, owner)
            map.Add(New IdPair(ObjectId, c.ObjectId, primary))
            For Each f As FieldInfo In Fields(Me.GetType())
                If f.FieldType Is GetType(ObjectId) AndAlso f.Name <> "pOwner" Then
                    f.SetValue(c, dest.MapRecord(CType(f.GetValue(Me), ObjectId), map, drc))
                ElseIf f.FieldType Is GetType(List(Of ObjectId)) Then
                    Dim l As New List(Of ObjectId)
                    For Each child As ObjectId In CType(f.GetValue(Me), List(Of ObjectId))
                        If child.IsValid AndAlso Not child.IsErased Then l.Add(child.Resolve.CloneInto(dest, c.ObjectId, map, False, drc).ObjectId)
                    Next
                    f.SetValue(c, l)
                End If
            Next
            For Each tv As TypedValue In pXData
                If tv.TypeCode = 1001 Then dest.MapRecord(CType(pDb.RegAppTableId.Resolve, SymbolTable)(CStr(tv.Value)), map, drc)
            Next
            AfterClone(c, map, drc)
            Return c
        End Function
        Friend Overridable Sub AfterClone(ByVal c As DBObject, ByVal map As IdMapping, ByVal drc As DuplicateRecordCloning)
        End Sub

        Private Shared ReadOnly pFields As New Dictionary(Of Type, List(Of FieldInfo))
        ''' <summary>instance fields of a type and its bases, without the NonSerialized ones</summary>
        Friend Shared Function Fields(ByVal t As Type) As List(Of FieldInfo)
            SyncLock pFields
                If Not pFields.ContainsKey(t) Then
                    Dim l As New List(Of FieldInfo)
                    Dim x As Type = t
                    While x IsNot Nothing AndAlso x IsNot GetType(Object) AndAlso x IsNot GetType(ValueType)
                        l.AddRange(x.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly).Where(Function(f) Not f.IsNotSerialized))
                        x = x.BaseType
                    End While
                    pFields(t) = l
                End If
                Return pFields(t)
            End SyncLock
        End Function
    End Class

    Public Class TransactionManager
        Friend ReadOnly pStack As New List(Of Transaction)
        Public Function StartTransaction() As Transaction
            Dim RetVal As New Transaction(Me)
            pStack.Add(RetVal)
            Return RetVal
        End Function
        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return If(pStack.Count > 0, pStack(pStack.Count - 1), Nothing)
            End Get
        End Property
        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            TopTransaction.AddNewlyCreatedDBObject(obj, add)
        End Sub
    End Class

    ''' <summary>Commit keeps the changes; Dispose without Commit puts back every object it touched and removes the ones added in it</summary>
    Public Class Transaction
        Implements IDisposable
        Private ReadOnly pTm As TransactionManager
        Private ReadOnly pSnaps As New Dictionary(Of DBObject, DBObject)
        Private ReadOnly pAdded As New List(Of DBObject)
        Private pDone As Boolean
        Friend Sub New(ByVal tm As TransactionManager)
            pTm = tm
        End Sub
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return pTm
            End Get
        End Property
        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            Return GetObject(id, mode, False)
        End Function
        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean, Optional ByVal forceOpenOnLockedLayer As Boolean = False) As DBObject
            If pDone Then Throw New InvalidOperationException("eNotTopTransaction")
            Dim RetVal As DBObject = id.Resolve
            If RetVal Is Nothing Then Throw New InvalidOperationException(If(id.IsNull, "eNullObjectId", "eUnknownHandle"))
            If RetVal.pErased AndAlso Not openErased Then Throw New InvalidOperationException("eWasErased")
            Track(RetVal)
            If mode = OpenMode.ForWrite Then RetVal.pWrite = True
            Return RetVal
        End Function
        Friend Sub Track(ByVal obj As DBObject)
            If Not pSnaps.ContainsKey(obj) AndAlso Not pAdded.Contains(obj) Then pSnaps(obj) = obj.Snapshot
        End Sub
        Friend Sub Added(ByVal obj As DBObject)
            If Not pAdded.Contains(obj) Then pAdded.Add(obj)
        End Sub
        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            If add Then
                Added(obj)
                obj.pWrite = True
            End If
        End Sub
        Public Sub Commit()
            Finish(True)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not pDone Then Finish(False)
        End Sub
        Private Sub Finish(ByVal keep As Boolean)
            If pDone Then Return
            pDone = True
            pTm.pStack.Remove(Me)
            Dim outer As Transaction = pTm.TopTransaction
            If keep Then
                If outer IsNot Nothing Then
                    For Each kv As KeyValuePair(Of DBObject, DBObject) In pSnaps
                        If Not outer.pSnaps.ContainsKey(kv.Key) AndAlso Not outer.pAdded.Contains(kv.Key) Then outer.pSnaps(kv.Key) = kv.Value
                    Next
                    For Each o As DBObject In pAdded
                        outer.Added(o)
                    Next
                End If
            Else
                For Each kv As KeyValuePair(Of DBObject, DBObject) In pSnaps
                    kv.Key.RestoreFrom(kv.Value)
                Next
                For Each o As DBObject In pAdded
                    If o.pDb IsNot Nothing Then o.pDb.pObjects.Remove(o.pH)
                Next
            End If
            If outer Is Nothing Then
                For Each o As DBObject In pSnaps.Keys.Concat(pAdded)
                    o.pWrite = False
                Next
            End If
        End Sub
    End Class

End Namespace
