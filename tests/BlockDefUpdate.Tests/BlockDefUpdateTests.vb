''' <summary>
''' BlockDefUpdate behind its dialog: drawings are built in the CAD stand-in, the block folder holds
''' newer definitions of VALVE (none of PUMP). One class, so the tests share settings and documents
''' one after the other.
''' </summary>
Public Class BlockDefUpdateTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temporary folder, because xUnit creates a new instance of the class
    ''' for every test; Dispose deletes the folder with everything in it.
    ''' </summary>
    Private ReadOnly pDir As String = IO.Path.Combine(IO.Path.GetTempPath, "BlockDefUpdateTests_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' pSet is the shared default settings object, so every value written here or in a test stays
    ''' in force for later code in the process until the next constructor writes the baseline again.
    ''' </summary>
    Private ReadOnly pSet As TORTERIO.My.MySettings = TORTERIO.My.MySettings.Default

    Public Sub New()
        ' CreateDirectory also creates missing parent folders, so this one call makes both pDir
        ' and its blocks subfolder.
        IO.Directory.CreateDirectory(IO.Path.Combine(pDir, "blocks"))
        ' newer VALVE: NAME taller, moved and turned, SIZE without the _OMV suffix, a new TYPE
        Dim db As New Database(True, True)
        ' The newer VALVE is a whole drawing whose model space holds the definition; every part
        ' differs from the drawing's VALVE, so each update option shows in the asserts.
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim ms As BlockTableRecord = CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            ' The end point (8,8) differs from the old (4,4), and LineEnd uses this difference to
            ' tell whether the block was redefined.
            ms.AppendEntity(New Line(Point3d.Origin, New Point3d(8, 8, 0)))
            ' Compared with the drawing's NAME, Y moves from 1 to 3, height from 2.5 to 5, width
            ' factor from 1 to 0.8, and rotation from 0 to 0.2.
            Dim NameDef As AttributeDefinition = AttDef("NAME", "?", 3, 5, 0.8)
            NameDef.Rotation = 0.2
            ms.AppendEntity(NameDef)
            ' The drawing's definition calls this tag SIZE_OMV01, and the first test expects the
            ' value DN50 to move over to SIZE.
            ms.AppendEntity(AttDef("SIZE", "?", -3, 5, 0.8))
            ' TYPE has no counterpart in the old definition, so the tests expect every VALVE
            ' reference with attributes to get its default T1.
            ms.AppendEntity(AttDef("TYPE", "T1", -6, 5, 0.8))
            tr.Commit()
        End Using
        ' The drawing names its block "Valve" while this file is VALVE.DWG; the first test expects
        ' the block to be redefined all the same.
        db.SaveAs(IO.Path.Combine(pDir, "blocks", "VALVE.DWG"))
        ' This is the baseline for each test: only text height is updated, and subfolders are not
        ' searched. Tests change these values without restoring them.
        pSet.AppForm_BlockBaseDir = IO.Path.Combine(pDir, "blocks")
        pSet.AppForm_BlockSubDirSearch = False
        pSet.AppForm_UpdateAllDrawings = False
        pSet.AppForm_AttUpdateValue = False
        pSet.AppForm_AttUpdateTextHeight = True
        pSet.AppForm_AttUpdateTextScale = False
        pSet.AppForm_AttUpdatePosition = False
        pSet.AppForm_AttUpdateRotation = False
        ' The first test checks that a reference without attributes lands on WARN and that the
        ' layer has colour index 3.
        pSet.AppForm_WarningLayerName = "WARN"
        pSet.AppForm_WarningLayerColorIndex = 3
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The documents' files live in pDir, so they are closed before the folder is deleted.
        Application.DocumentManager.CloseAll()
        BlockDefUpdateMain.myFinalize()
        IO.Directory.Delete(pDir, True)
    End Sub

    ''' <summary>
    ''' X is always 0. Value becomes the definition's default text, which is how TYPE carries T1.
    ''' </summary>
    Private Shared Function AttDef(ByVal Tag As String, ByVal Value As String, ByVal Y As Double, ByVal Height As Double, ByVal Width As Double) As AttributeDefinition
        Return New AttributeDefinition With {.Tag = Tag, .TextString = Value, .Position = New Point3d(0, Y, 0), .Height = Height, .WidthFactor = Width}
    End Function

    ''' <summary>
    ''' open drawing with blocks VALVE (NAME, SIZE_OMV01) and PUMP (NAME); references: VALVE "V1"/"DN50"
    ''' turned by 0.5, VALVE without attributes, PUMP "P1"
    ''' </summary>
    Private Function OpenDrawing(ByVal Name As String) As Document
        ' The document starts without a template. Its file name comes from the SaveAs below, and
        ' the tests pass that name to doUpdate.
        Dim doc As Document = Application.DocumentManager.Add("")
        Dim db As Database = doc.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
            ' The mixed-case name is kept on purpose against the upper-case file and the "VALVE"
            ' lookups in LineEnd.
            Dim valve As New BlockTableRecord With {.Name = "Valve"}
            bt.Add(valve)
            valve.AppendEntity(New Line(Point3d.Origin, New Point3d(4, 4, 0)))
            valve.AppendEntity(AttDef("NAME", "", 1, 2.5, 1))
            valve.AppendEntity(AttDef("SIZE_OMV01", "", -1, 2.5, 1))
            ' PUMP has only NAME. The blocks folder holds no PUMP.DWG unless the first test writes
            ' one.
            Dim pump As New BlockTableRecord With {.Name = "PUMP"}
            bt.Add(pump)
            pump.AppendEntity(AttDef("NAME", "", 1, 2.5, 1))
            ' The order of these calls fixes the indexes the tests use: r(0) is VALVE at x=10
            ' turned by 0.5 with V1/DN50, r(1) is VALVE without values, and r(2) is PUMP with P1.
            AddRef(tr, db, valve, 10, 0.5, "V1", "DN50")
            AddRef(tr, db, valve, 20, 0)
            AddRef(tr, db, pump, 30, 0, "P1")
            tr.Commit()
        End Using
        db.SaveAs(IO.Path.Combine(pDir, Name))
        Return doc
    End Function

    Private Shared Sub AddRef(ByVal tr As Transaction, ByVal db As Database, ByVal Def As BlockTableRecord, ByVal X As Double, ByVal Rotation As Double, ByVal ParamArray Values() As String)
        ' Rotation is set before the attributes are made, so BlockTransform already includes it;
        ' NAME at (0,1) lands at about (10 − 0.479, 0.878).
        Dim br As New BlockReference(New Point3d(X, 0, 0), Def.ObjectId) With {.Rotation = Rotation}
        CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(br)
        ' i counts only attribute definitions, so values pair with definitions in the order they
        ' sit in the record. Without values no AttributeReference is added at all, which gives
        ' r(1) no attributes.
        Dim i As Integer = 0
        For Each id As ObjectId In Def
            Dim d As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
            ' Definitions beyond the given values are skipped, and surplus values are ignored.
            If d IsNot Nothing AndAlso i < Values.Length Then
                Dim ar As New AttributeReference
                ' The attribute takes tag, height and position from the definition placed by the
                ' reference; TextString then replaces the default.
                ar.SetAttributeFromBlock(d, br.BlockTransform)
                ar.TextString = Values(i)
                br.AttributeCollection.AppendAttribute(ar)
                i += 1
            End If
        Next
    End Sub

    ''' <summary>references of model space in order, each with its attributes by tag</summary>
    Private Shared Function Refs(ByVal doc As Document) As List(Of Tuple(Of BlockReference, Dictionary(Of String, AttributeReference)))
        Dim RetVal As New List(Of Tuple(Of BlockReference, Dictionary(Of String, AttributeReference)))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            ' Results follow the order of the current space, which is the order AddRef appended
            ' them.
            For Each id As ObjectId In CType(tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                ' The cast requires model space to hold only block references, as OpenDrawing
                ' builds it; any other entity would throw InvalidCastException.
                Dim br As BlockReference = CType(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                Dim atts As New Dictionary(Of String, AttributeReference)
                For Each aid As ObjectId In br.AttributeCollection
                    Dim ar As AttributeReference = CType(tr.GetObject(aid, OpenMode.ForRead), AttributeReference)
                    ' Dictionary.Add throws on a duplicate tag, so a reference with two equal tags
                    ' fails the test here.
                    atts.Add(ar.Tag, ar)
                Next
                RetVal.Add(Tuple.Create(br, atts))
            Next
        End Using
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the end of the first Line in the named block, or Origin if it has none: (4,4) for
    ''' the old VALVE, (8,8) and (6,6) for the new VALVE and PUMP.
    ''' </summary>
    Private Shared Function LineEnd(ByVal doc As Document, ByVal Block As String) As Point3d
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            Dim bt As BlockTable = CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            For Each id As ObjectId In CType(tr.GetObject(bt(Block), OpenMode.ForRead), BlockTableRecord)
                If TypeOf tr.GetObject(id, OpenMode.ForRead) Is Line Then Return CType(tr.GetObject(id, OpenMode.ForRead), Line).EndPoint
            Next
        End Using
        Return Point3d.Origin
    End Function

    <Fact>
    Public Sub DoUpdate_RedefinesFiledBlocks_UpdatesAttributes_WarnsRefsWithoutAttributes()
        Dim doc As Document = OpenDrawing("A.dwg")
        Dim before As List(Of Tuple(Of BlockReference, Dictionary(Of String, AttributeReference))) = Refs(doc)
        ' NAME's position is taken before the update, to show it stays put while position updating
        ' is off.
        Dim oldPos As Point3d = before(0).Item2("NAME").Position
        ' a newer PUMP without attribute definitions
        Dim pump As New Database(True, True)
        ' This PUMP is written only in this test's own folder, so the other tests find no
        ' PUMP.DWG.
        Using tr As Transaction = pump.TransactionManager.StartTransaction
            CType(tr.GetObject(pump.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(New Line(Point3d.Origin, New Point3d(6, 6, 0)))
            tr.Commit()
        End Using
        pump.SaveAs(IO.Path.Combine(pDir, "blocks", "PUMP.DWG"))

        Assert.True(BlockDefUpdateMain.doUpdate(doc.Database.Filename))

        Assert.Equal(New Point3d(8, 8, 0), LineEnd(doc, "VALVE"))
        Assert.Equal(New Point3d(6, 6, 0), LineEnd(doc, "PUMP"))
        Dim r As List(Of Tuple(Of BlockReference, Dictionary(Of String, AttributeReference))) = Refs(doc)
        Assert.Equal(3, r.Count)
        ' values survive; the chosen height comes from the new definition, position, rotation and width stay
        Dim name As AttributeReference = r(0).Item2("NAME")
        Assert.Equal("V1", name.TextString)
        ' With only text height on, the height 5 comes from the new definition, while width 1 and
        ' rotation 0.5 keep the reference's values.
        Assert.Equal(5, name.Height)
        Assert.Equal(1, name.WidthFactor)
        Assert.Equal(0.5, name.Rotation, 9)
        Assert.True(name.Position.IsEqualTo(oldPos))
        ' SIZE_OMV01 matches SIZE of the new definition; TYPE is new and gets its default
        Assert.Equal("DN50", r(0).Item2("SIZE").TextString)
        Assert.False(r(0).Item2.ContainsKey("SIZE_OMV01"))
        Assert.Equal("T1", r(0).Item2("TYPE").TextString)
        ' A reference that has attributes stays on layer 0.
        Assert.Equal("0", r(0).Item1.Layer)
        ' the reference without attributes goes to the warning layer in its colour
        Assert.Equal("WARN", r(1).Item1.Layer)
        ' The layer is read back through its id to check colour index 3; the S suffix makes it a
        ' Short.
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            Assert.Equal(3S, CType(tr.GetObject(r(1).Item1.LayerId, OpenMode.ForRead), LayerTableRecord).Color.ColorIndex)
        End Using
        ' PUMP has no attribute definitions left: its reference is not warned and keeps its attribute
        Assert.Equal("0", r(2).Item1.Layer)
        ' The NAME attribute survives even though the new PUMP defines none.
        Assert.Equal(New String() {"NAME"}, r(2).Item2.Keys.ToArray)
        Assert.Equal("P1", r(2).Item2("NAME").TextString)
    End Sub

    <Fact>
    Public Sub DoUpdate_WithoutChosenProperties_KeepsAttributes_AndPositionComesFromDefinitionWhenChosen()
        ' With height also off, every attribute option is off, yet values are kept and the new
        ' TYPE still gets T1.
        pSet.AppForm_AttUpdateTextHeight = False
        Dim doc As Document = OpenDrawing("A.dwg")
        Assert.True(BlockDefUpdateMain.doUpdate(doc.Database.Filename))
        Dim name As AttributeReference = Refs(doc)(0).Item2("NAME")
        Assert.Equal("V1", name.TextString)
        Assert.Equal(2.5, name.Height)
        Assert.Equal("T1", Refs(doc)(0).Item2("TYPE").TextString)

        ' myFinalize runs between the two doUpdate calls. B.dwg gives the second document its own
        ' file name while A stays open.
        BlockDefUpdateMain.myFinalize()
        pSet.AppForm_AttUpdatePosition = True
        pSet.AppForm_AttUpdateRotation = True
        pSet.AppForm_AttUpdateTextScale = True
        doc = OpenDrawing("B.dwg")
        Assert.True(BlockDefUpdateMain.doUpdate(doc.Database.Filename))
        name = Refs(doc)(0).Item2("NAME")
        Assert.Equal("V1", name.TextString)
        Assert.Equal(2.5, name.Height)
        ' With text scale on, the width factor 0.8 comes from the new definition, while height
        ' stays 2.5 because the height option is still off.
        Assert.Equal(0.8, name.WidthFactor, 9)
        ' 0.7 is the definition's 0.2 plus the reference's 0.5. The expected position works out to
        ' about (10 − 1.438, 2.633) = (8.562, 2.633).
        Assert.Equal(0.7, name.Rotation, 9)
        ' new definition's (0,3) placed by the reference at (10,0) turned by 0.5
        Assert.True(name.Position.IsEqualTo(New Point3d(10 - 3 * Math.Sin(0.5), 3 * Math.Cos(0.5), 0)))
    End Sub

    <Fact>
    Public Sub Command_UpdatesAllOpenDrawings_OrOnlyTheCurrentOne()
        Dim a As Document = OpenDrawing("A.dwg")
        Dim b As Document = OpenDrawing("B.dwg")
        ' Loading the assembly registers its command, so the string sent below can run it.
        Application.NetLoad(GetType(BlockDefUpdateMain).Assembly)
        ' The timer ticks through the message loop while the command waits in its dialog; every
        ' 200 ms it presses Start or closes any other open form.
        Using t As New Windows.Forms.Timer With {.Interval = 200}
            ' plays the person: presses Start in the dialog, closes any message box shown at the end
            AddHandler t.Tick, Sub()
                                   For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList
                                       If TypeOf f Is F_Main Then CType(f, F_Main).CMD_Start.PerformClick() Else f.Close()
                                   Next
                               End Sub
            t.Start()
            ' The asserts right after the call expect the command to have finished. With
            ' UpdateAllDrawings off, only B changes and A keeps (4,4).
            b.SendStringToExecute("TORTERIO_BlockDefUpdate", True, False, False)
            Assert.Equal(New Point3d(8, 8, 0), LineEnd(b, "VALVE"))
            Assert.Equal(New Point3d(4, 4, 0), LineEnd(a, "VALVE"))

            ' With all drawings on, A is updated too, and C, open twice under one file name, still
            ' gets its new VALVE.
            pSet.AppForm_UpdateAllDrawings = True
            Dim c As Document = OpenDrawing("C.dwg")
            ' a second open drawing of the same file name
            OpenDrawing("C.dwg")
            b.SendStringToExecute("TORTERIO_BlockDefUpdate", True, False, False)
            Assert.Equal(New Point3d(8, 8, 0), LineEnd(a, "VALVE"))
            Assert.Equal(New Point3d(8, 8, 0), LineEnd(c, "VALVE"))
        End Using
    End Sub

    <Fact>
    Public Sub F_Main_KeepsChoices_ChecksColourIndex_AndDataIsOKOnlyAfterStartOnExistingFolder()
        Using f As New F_Main
            f.Show()
            Assert.Equal(pSet.AppForm_BlockBaseDir, f.TXT_BlockBaseDir.Text)
            Assert.Equal({"WARN", "3"}, {f.TXT_WarningLayer_Name.Text, f.TXT_WarningLayer_ColorIndex.Text})
            ' Each box flips from the baseline, giving the expected
            ' True,True,True,False,True,True,True. Reload re-reads the stored settings, so the
            ' asserts show the dialog saved on each change.
            For Each c As Windows.Forms.CheckBox In {f.CHK_SearchDir_IncludeSubDirs, f.CHK_UpdateAllDrawings, f.CHK_AttUpdate_Value, f.CHK_AttUpdate_TextHeight,
                                                   f.CHK_AttUpdate_TextScale, f.CHK_AttUpdate_TextPosition, f.CHK_AttUpdate_TextRotation}
                c.Checked = Not c.Checked
            Next
            ' The trailing space is expected to be trimmed before saving.
            f.TXT_WarningLayer_Name.Text = "CHECK "
            f.TXT_WarningLayer_ColorIndex.Text = "12"
            ' 300 is expected to be refused, so the stored colour index stays 12.
            f.TXT_WarningLayer_ColorIndex.Text = "300"
            pSet.Reload()
            Assert.Equal({True, True, True, False, True, True, True},
                         {pSet.AppForm_BlockSubDirSearch, pSet.AppForm_UpdateAllDrawings, pSet.AppForm_AttUpdateValue, pSet.AppForm_AttUpdateTextHeight,
                          pSet.AppForm_AttUpdateTextScale, pSet.AppForm_AttUpdatePosition, pSet.AppForm_AttUpdateRotation})
            Assert.Equal("CHECK", pSet.AppForm_WarningLayerName)
            Assert.Equal(12S, pSet.AppForm_WarningLayerColorIndex)

            ' OnKeyPress is protected, so it is called through reflection to raise KeyPress as
            ' typing would. Of "a-5" and backspace, only 'a' and '-' are expected to be swallowed.
            Dim OnKeyPress As Reflection.MethodInfo = GetType(Windows.Forms.Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            For Each k As Char In "a-5" & vbBack
                Dim e As New Windows.Forms.KeyPressEventArgs(k)
                OnKeyPress.Invoke(f.TXT_WarningLayer_ColorIndex, {e})
                Assert.Equal(Not Char.IsDigit(k) AndAlso k <> vbBack, e.Handled)
            Next

            Assert.False(f.DataIsOK)
            ' A missing folder leaves DataIsOK false and the stored folder unchanged; the
            ' unreloaded pSet still shows the constructor's blocks path.
            f.TXT_BlockBaseDir.Text = IO.Path.Combine(pDir, "missing")
            f.CMD_Start.PerformClick()
            Assert.False(f.DataIsOK)
            Assert.Equal(IO.Path.Combine(pDir, "blocks"), pSet.AppForm_BlockBaseDir)
            ' An existing folder makes Start succeed and save the path, which Reload then shows.
            f.TXT_BlockBaseDir.Text = pDir
            f.CMD_Start.PerformClick()
            Assert.True(f.DataIsOK)
            pSet.Reload()
            Assert.Equal(pDir, pSet.AppForm_BlockBaseDir)
        End Using

        ' The run after a run with the defaults, whose save left the unchanged name blank (Mono): a
        ' failing reference still goes to the warning layer the dialog shows.
        pSet.AppForm_WarningLayerName = ""
        ' The dialog is expected to show TORTERIO_BlockDefUpdate_Warning for the blank name and to
        ' save it on Start, so doUpdate puts r(1) on that layer.
        Using f As New F_Main
            f.Show()
            f.CMD_Start.PerformClick()
        End Using
        Dim doc As Document = OpenDrawing("A.dwg")
        Assert.True(BlockDefUpdateMain.doUpdate(doc.Database.Filename))
        Assert.Equal("TORTERIO_BlockDefUpdate_Warning", Refs(doc)(1).Item1.Layer)
    End Sub

End Class
