''' <summary>
''' TORTERIOAcadTextLesbar.TextLesbar on drawings built here in the CAD stand-in's document manager.
''' </summary>
Public Class TextLesbarTests
    Implements IDisposable

    Private Const HalfPi As Double = Math.PI / 2
    ''' <summary>
    ''' Every config file written by Cfg is listed here so that Dispose can delete them all.
    ''' </summary>
    Private ReadOnly pCfgFiles As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        pCfgFiles.ForEach(AddressOf IO.File.Delete)
    End Sub

    ''' <summary>new active drawing with the given view twist</summary>
    Private Shared Function NewDoc(Optional ByVal Twist As Double = 0) As Document
        ' Each call opens a new empty drawing and sets its view twist, which TextLesbar adds to
        ' text rotations.
        Dim RetVal As Document = Application.DocumentManager.Add("")
        RetVal.Editor.SetCurrentView(New ViewTableRecord With {.ViewTwist = Twist})
        Return RetVal
    End Function

    ''' <summary>config file with the lines, CR LF separated</summary>
    Private Function Cfg(ByVal ParamArray Lines() As String) As String
        ' GetTempFileName creates the file. The lines are joined with CR LF, and the last line
        ' also ends in CR LF.
        Dim RetVal As String = IO.Path.GetTempFileName
        pCfgFiles.Add(RetVal)
        IO.File.WriteAllText(RetVal, String.Join(vbCrLf, Lines) & vbCrLf)
        Return RetVal
    End Function

    ''' <summary>
    ''' block with AttCount attribute definitions at (6,2), (6,5)..., inserted at Pos turned by RefRot;
    ''' returns the id of the reference's first attribute
    ''' </summary>
    Private Shared Function AddRef(ByVal Doc As Document, ByVal BlName As String, ByVal Pos As Point3d, ByVal RefRot As Double, Optional ByVal PathName As String = "", Optional ByVal AttCount As Integer = 1) As ObjectId
        Dim RetVal As ObjectId
        Using Tr As Transaction = Doc.Database.TransactionManager.StartTransaction
            Dim Bt As BlockTable = CType(Tr.GetObject(Doc.Database.BlockTableId, OpenMode.ForWrite), BlockTable)
            Dim BtrId As ObjectId
            ' A block name already in the table reuses its record, and the new attribute
            ' definitions are added to it.
            If Bt.Has(BlName) Then
                BtrId = Bt(BlName)
            Else
                BtrId = Bt.Add(New BlockTableRecord With {.Name = BlName, .PathName = PathName})
            End If
            Dim Btr As BlockTableRecord = CType(Tr.GetObject(BtrId, OpenMode.ForWrite), BlockTableRecord)
            Dim BlRef As New BlockReference(Pos, BtrId) With {.Rotation = RefRot}
            CType(Tr.GetObject(Doc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(BlRef)
            ' The loop runs downwards, so its last pass is i = 0. RetVal therefore ends as the
            ' attribute T0 at (6,2).
            For i As Integer = AttCount - 1 To 0 Step -1
                Dim AttDef As New AttributeDefinition With {.Tag = "T" & i, .TextString = "VALUE", .Position = New Point3d(6, 2 + 3 * i, 0), .Height = 2}
                Btr.AppendEntity(AttDef)
                Dim AttRef As New AttributeReference
                ' SetAttributeFromBlock applies the reference's transform. With RefRot = π at Pos
                ' (100,0), the point (6,2) lands at (94,-2), rotated by π.
                AttRef.SetAttributeFromBlock(AttDef, BlRef.BlockTransform)
                RetVal = BlRef.AttributeCollection.AppendAttribute(AttRef)
            Next
            Tr.Commit()
        End Using
        Return RetVal
    End Function

    Private Shared Function AddText(ByVal Doc As Document, ByVal Ent As Entity) As ObjectId
        Using Tr As Transaction = Doc.Database.TransactionManager.StartTransaction
            ' The entity is appended to the current space and committed, so TextLesbar finds it in
            ' the drawing.
            Dim RetVal As ObjectId = CType(Tr.GetObject(Doc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(Ent)
            Tr.Commit()
            Return RetVal
        End Using
    End Function

    Private Shared Function Obj(ByVal Id As ObjectId) As DBObject
        Using Tr As Transaction = Id.Database.TransactionManager.StartTransaction
            ' The object is only read, so the transaction is disposed without a commit.
            Return Tr.GetObject(Id, OpenMode.ForRead)
        End Using
    End Function

    Private Shared Function Rot(ByVal Id As ObjectId) As Double
        Dim o As DBObject = Obj(Id)
        ' Attribute references are DBText objects too, so this branch covers them as well as plain
        ' texts.
        If TypeOf o Is DBText Then Return CType(o, DBText).Rotation
        Return CType(o, MText).Rotation
    End Function

    Private Shared Function Centre(ByVal Id As ObjectId) As Point3d
        ' The centre is the middle of the geometric extents in X and Y, with Z set to 0.
        Dim Bb As Extents3d = CType(Obj(Id), Entity).GeometricExtents
        Return New Point3d((Bb.MinPoint.X + Bb.MaxPoint.X) / 2, (Bb.MinPoint.Y + Bb.MaxPoint.Y) / 2, 0)
    End Function

    Private Shared Sub AssertPoint(ByVal Expected As Point3d, ByVal Actual As Point3d)
        ' Points count as equal within 1e-6 of each other.
        Assert.True(Expected.DistanceTo(Actual) < 0.000001, "expected " & Expected.ToString & ", got " & Actual.ToString)
    End Sub

    <Fact>
    Public Sub RotationTypesFromConfig()
        Dim Doc As Document = NewDoc()
        Dim A0 As ObjectId = AddRef(Doc, "FREE", New Point3d(0, 0, 0), Math.PI)
        Dim A1 As ObjectId = AddRef(Doc, "VALVE", New Point3d(100, 0, 0), Math.PI)
        Dim A2 As ObjectId = AddRef(Doc, "PUMP", New Point3d(200, 0, 0), Math.PI, "", 2)
        Dim A9 As ObjectId = AddRef(Doc, "SIGN", New Point3d(300, 0, 0), Math.PI)
        Dim U9 As ObjectId = AddRef(Doc, "MÜHLE", New Point3d(400, 0, 0), Math.PI)
        Dim C0 As Point3d = Centre(A0)
        ' FREE matches no rule and falls to type 0. The second argument is False and the third is
        ' True, so texts are included.
        TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(Cfg("VALVE;1", "PUMP;2", "SIGN;9", "MÜHLE;9"), False, True)
        ' type 0: flipped about its own box centre
        Assert.Equal(0, Rot(A0), 6)
        AssertPoint(C0, Centre(A0))
        ' type 1: flipped about the insertion point, (-6,-2) from it goes to (6,2)
        Assert.Equal(0, Rot(A1), 6)
        ' The attribute lies at (-6,-2) from the insertion point (100,0). Flipping it about that
        ' point puts it at (106,2).
        AssertPoint(New Point3d(106, 2, 0), CType(Obj(A1), DBText).Position)
        ' type 2: the whole reference turned once, though both of its attributes were upside down
        Assert.Equal(0, CType(Obj(Obj(A2).OwnerId), BlockReference).Rotation, 6)
        Assert.Equal(0, Rot(A2), 6)
        AssertPoint(New Point3d(206, 2, 0), CType(Obj(A2), DBText).Position)
        ' type 9: left as it is, also for a name with an umlaut
        Assert.Equal(Math.PI, Rot(A9), 6)
        Assert.Equal(Math.PI, Rot(U9), 6)
        ' Type 9 keeps the position (294,-2) that the π rotation gave.
        AssertPoint(New Point3d(294, -2, 0), CType(Obj(A9), DBText).Position)
    End Sub

    <Fact>
    Public Sub FirstMatchingRuleWinsAndWildcardsIgnoreCase()
        Dim Doc As Document = NewDoc()
        Dim Pump As ObjectId = AddRef(Doc, "PUMP_A", New Point3d(0, 0, 0), Math.PI)
        Dim Valve As ObjectId = AddRef(Doc, "Valve_B", New Point3d(100, 0, 0), Math.PI)
        ' The comment line is skipped. pu* is listed before PUMP_A and matches it regardless of
        ' case, so type 9 wins. Valve_B matches v?LVE_* regardless of case and gets type 1.
        TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(Cfg("; comment", "pu*;9", "PUMP_A;1", "v?LVE_*;1"), False, False)
        Assert.Equal(Math.PI, Rot(Pump), 6)
        AssertPoint(New Point3d(106, 2, 0), CType(Obj(Valve), DBText).Position)
    End Sub

    <Fact>
    Public Sub TextsChangeOnlyWithIncludeTextObjects()
        Dim Doc As Document = NewDoc()
        Dim Txt As ObjectId = AddText(Doc, New DBText With {.TextString = "ABC", .Position = New Point3d(10, 10, 0), .Rotation = Math.PI})
        Dim MTxt As ObjectId = AddText(Doc, New MText With {.Contents = "ABC", .Location = New Point3d(50, 10, 0), .Rotation = 3.5})
        ' The rule X;1 matches no block. Only the third argument decides whether the text objects
        ' are changed.
        Dim File As String = Cfg("X;1")
        Dim C As Point3d = Centre(Txt)
        TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(File, False, False)
        Assert.Equal(Math.PI, Rot(Txt), 6)
        Assert.Equal(3.5, Rot(MTxt), 6)
        TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(File, False, True)
        Assert.Equal(0, Rot(Txt), 6)
        AssertPoint(C, Centre(Txt))
        ' The MText turns by π back from 3.5, and the DBText turns about its own centre.
        Assert.Equal(3.5 - Math.PI, Rot(MTxt), 6)
    End Sub

    <Fact>
    Public Sub UpsideDownBandWithViewTwist()
        Dim Doc As Document = NewDoc()
        ' The band of upside-down angles is above π/2 and up to 3π/2. A turn adds π, and the
        ' result is kept within 0 to 2π.
        Dim Ids As ObjectId() = {HalfPi, 3 * HalfPi, 3.0, 5.0}.Select(Function(r) AddText(Doc, New DBText With {.TextString = "A", .Rotation = r})).ToArray
        TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(Cfg("X;1"), False, True)
        ' π/2 stays, 3π/2 turns (to 5π/2 = π/2), 3.0 turns, 5.0 (above 3π/2) stays
        Dim Expected() As Double = {HalfPi, HalfPi, 3.0 + Math.PI, 5.0}
        For i As Integer = 0 To 3
            Assert.Equal(Expected(i), Rot(Ids(i)), 6)
        Next
        ' the view twist is added: 1.2 + 0.5 lies in the band, 4.5 + 0.5 does not
        Doc = NewDoc(0.5)
        ' Twist 0.5 moves 1.2 to 1.7, inside the band, so that text turns. 4.5 moves to 5.0, above
        ' 3π/2, so it stays.
        Ids = {1.2, 4.5}.Select(Function(r) AddText(Doc, New DBText With {.TextString = "A", .Rotation = r})).ToArray
        TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(Cfg("X;1"), False, True)
        Assert.Equal(1.2 + Math.PI, Rot(Ids(0)), 6)
        Assert.Equal(4.5, Rot(Ids(1)), 6)
    End Sub

    <Fact>
    Public Sub XrefAnonymousAndLayoutBlocksUntouched()
        Dim Doc As Document = NewDoc()
        ' An anonymous *U block, a block with a PathName and the paper space block must keep π
        ' even without any rule. NORMAL falls to type 0 and is turned.
        Dim Untouched As ObjectId() = {AddRef(Doc, "*U7", New Point3d(0, 0, 0), Math.PI),
                                       AddRef(Doc, "XREF1", New Point3d(100, 0, 0), Math.PI, "C:\plans\xref1.dwg"),
                                       AddRef(Doc, BlockTableRecord.PaperSpace, New Point3d(200, 0, 0), Math.PI)}
        Dim Normal As ObjectId = AddRef(Doc, "NORMAL", New Point3d(300, 0, 0), Math.PI)
        TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(Cfg("; no rules"), False, False)
        For Each Id As ObjectId In Untouched
            Assert.Equal(Math.PI, Rot(Id), 6)
        Next
        Assert.Equal(0, Rot(Normal), 6)
    End Sub

    <Fact>
    Public Sub MissingOrEmptyConfigNameGivesMessageAndChangesNothing()
        Dim Doc As Document = NewDoc()
        Dim Att As ObjectId = AddRef(Doc, "FREE", New Point3d(0, 0, 0), Math.PI)
        Dim Log As New IO.StringWriter
        ' Messages reach the test through a Trace listener. It is removed in Finally so later
        ' tests do not write into this log.
        Dim Listener As New TextWriterTraceListener(Log)
        Trace.Listeners.Add(Listener)
        Try
            ' An empty name and a missing file each give their own message, and the attribute is
            ' left at π.
            TORTERIO.TORTERIOAcadTextLesbar.TextLesbar("", False, True)
            TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(IO.Path.Combine(IO.Path.GetTempPath, "no_such_TextLesbar.cfg"), False, True)
            Trace.Flush()
        Finally
            Trace.Listeners.Remove(Listener)
        End Try
        Assert.Contains("ConfigFile not defined", Log.ToString)
        Assert.Contains("ConfigFile does not exist", Log.ToString)
        Assert.Equal(Math.PI, Rot(Att), 6)
    End Sub

End Class
