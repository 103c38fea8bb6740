''' <summary>
''' Plays AutoCAD (the CAD stand-in of stubs/CadStandIn) for the plug-in TORTERIO.BlockDefUpdate:
''' writes a block folder with newer block drawings, opens two drawings, loads the plug-in and runs
''' its command TORTERIO_BlockDefUpdate. A person fills the dialog and presses S T A R T; then each
''' drawing's block definitions, references, attributes and layers are printed.
''' Argument: working folder (default: BlockDefUpdateExample in the temp folder).
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        Dim WorkDir As String = If(args.Length > 0, args(0), IO.Path.Combine(IO.Path.GetTempPath, "BlockDefUpdateExample"))
        Dim BlockDir As String = IO.Path.Combine(WorkDir, "blocks")
        ' CreateDirectory also creates every missing parent, so this one call makes both the block
        ' folder and its subfolder before VALVE.DWG and sub\FLANGE.DWG are saved into them.
        IO.Directory.CreateDirectory(IO.Path.Combine(BlockDir, "sub"))

        ' newer VALVE: taller NAME, SIZE without the _OMV suffix, a new attribute TYPE; newer FLANGE in a subfolder
        SaveDrawing(IO.Path.Combine(BlockDir, "VALVE.DWG"), Sub(tr, db, ms)
                                                                 ' Each drawing's block has NAME at (0,1) and
                                                                 ' SIZE_OMV01 at (0,-1), both of height 2.5. The
                                                                 ' newer VALVE file instead puts NAME at (0,3) and
                                                                 ' SIZE at (0,-3), both of height 5, and adds TYPE at
                                                                 ' (0,-6) with the default value T1.
                                                                 ms.AppendEntity(New Line(Point3d.Origin, New Point3d(8, 8, 0)))
                                                                 ms.AppendEntity(AttDef("NAME", "?", 3, 5))
                                                                 ms.AppendEntity(AttDef("SIZE", "?", -3, 5))
                                                                 ms.AppendEntity(AttDef("TYPE", "T1", -6, 5))
                                                             End Sub)
        SaveDrawing(IO.Path.Combine(BlockDir, "sub", "FLANGE.DWG"), Sub(tr, db, ms)
                                                                       ms.AppendEntity(New Line(Point3d.Origin, New Point3d(0, 6, 0)))
                                                                       ms.AppendEntity(AttDef("DN", "?", 1, 4))
                                                                   End Sub)
        ' two drawings with VALVE (NAME, SIZE_OMV01), FLANGE (DN) and PUMP (NAME, no newer file)
        For Each Name As String In {"A", "B"}
            ' The lambda runs inside SaveDrawing before the loop moves on, so A.dwg and B.dwg each
            ' get attribute values prefixed with their own name.
            SaveDrawing(IO.Path.Combine(WorkDir, Name & ".dwg"), Sub(tr, db, ms)
                                                                     ' The block table is opened for write because
                                                                     ' AddBlock adds new records to it.
                                                                     Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                                                                     Dim Valve As BlockTableRecord = AddBlock(bt, "Valve", New Line(Point3d.Origin, New Point3d(4, 4, 0)), AttDef("NAME", "", 1, 2.5), AttDef("SIZE_OMV01", "", -1, 2.5))
                                                                     Dim Flange As BlockTableRecord = AddBlock(bt, "FLANGE", New Line(Point3d.Origin, New Point3d(0, 3, 0)), AttDef("DN", "", 1, 2.5))
                                                                     Dim Pump As BlockTableRecord = AddBlock(bt, "PUMP", AttDef("NAME", "", 1, 2.5))
                                                                     ' The first Valve is at X=10, rotated by π/6
                                                                     ' (printed later as 0.524). Its values pair in
                                                                     ' definition order, NAME="A-V1" and
                                                                     ' SIZE_OMV01="DN50" in A.dwg. The second Valve
                                                                     ' passes no values and so gets no attribute
                                                                     ' references at all.
                                                                     AddRef(tr, ms, Valve, 10, Math.PI / 6, Name & "-V1", "DN50")
                                                                     AddRef(tr, ms, Valve, 20, 0)
                                                                     AddRef(tr, ms, Flange, 30, 0, "100")
                                                                     AddRef(tr, ms, Pump, 40, 0, Name & "-P1")
                                                                 End Sub)
        Next

        ' Opening A first and then B leaves B as the MdiActiveDocument, which is the document the
        ' command is sent to below.
        For Each Name As String In {"A", "B"}
            Application.DocumentManager.Open(IO.Path.Combine(WorkDir, Name & ".dwg"))
        Next
        Console.WriteLine("Open drawings: A.dwg, B.dwg (current). Block folder for the dialog: " & BlockDir)

        ' as AutoCAD: load the plug-in (IExtensionApplication, commands) and run the command
        Dim PlugIn As Reflection.Assembly = Reflection.Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TORTERIO.BlockDefUpdate.dll"))
        Application.NetLoad(PlugIn)
        Application.DocumentManager.MdiActiveDocument.SendStringToExecute("TORTERIO_BlockDefUpdate", True, False, True)
        Console.WriteLine()

        ' Every open document is printed, so A.dwg shows up as well as B.dwg, the one the command
        ' ran in.
        For Each Doc As Document In Application.DocumentManager
            PrintDrawing(Doc)
        Next
    End Sub

    Private Function AttDef(ByVal Tag As String, ByVal Value As String, ByVal Y As Double, ByVal Height As Double) As AttributeDefinition
        Return New AttributeDefinition With {.Tag = Tag, .TextString = Value, .Position = New Point3d(0, Y, 0), .Height = Height}
    End Function

    ''' <summary>
    ''' Database(True, True) builds a default drawing, so CurrentSpaceId is the model space. The
    ''' fill action adds entities to it, and the transaction is committed before SaveAs writes the
    ''' file.
    ''' </summary>
    Private Sub SaveDrawing(ByVal FileName As String, ByVal Fill As Action(Of Transaction, Database, BlockTableRecord))
        Dim db As New Database(True, True)
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Fill(tr, db, CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord))
            tr.Commit()
        End Using
        db.SaveAs(FileName)
    End Sub

    ''' <summary>
    ''' The record joins the table before its entities are appended. Entities are appended in
    ''' ParamArray order, and AddRef later walks that order to pair values with attribute
    ''' definitions.
    ''' </summary>
    Private Function AddBlock(ByVal bt As BlockTable, ByVal Name As String, ByVal ParamArray Ents() As Entity) As BlockTableRecord
        Dim RetVal As New BlockTableRecord With {.Name = Name}
        bt.Add(RetVal)
        For Each e As Entity In Ents
            RetVal.AppendEntity(e)
        Next
        Return RetVal
    End Function

    ''' <summary>reference with attributes from the definition, one value each in order; none without values</summary>
    Private Sub AddRef(ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal Def As BlockTableRecord, ByVal X As Double, ByVal Rotation As Double, ByVal ParamArray Values() As String)
        ' The reference is appended to the model space before any attribute is appended to its
        ' collection.
        Dim br As New BlockReference(New Point3d(X, 0, 0), Def.ObjectId) With {.Rotation = Rotation}
        ms.AppendEntity(br)
        Dim i As Integer = 0
        ' Only attribute definitions advance i; other entities, such as the Line, are skipped.
        ' Definitions beyond the given values get no reference. For example, FLANGE with ("100")
        ' yields DN="100", and Valve with no values yields nothing.
        For Each id As ObjectId In Def
            Dim d As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
            If d IsNot Nothing AndAlso i < Values.Length Then
                Dim ar As New AttributeReference
                ' SetAttributeFromBlock copies the definition's tag, height and position,
                ' transformed by the reference's placement and rotation. This is why TextString is
                ' set afterwards, replacing the copied default.
                ar.SetAttributeFromBlock(d, br.BlockTransform)
                ar.TextString = Values(i)
                br.AttributeCollection.AppendAttribute(ar)
                i += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Invariant culture and "0.##" give at most two decimals with a dot separator. For example,
    ''' (3.14159, -1) prints as "(3.14,-1)".
    ''' </summary>
    Private Function Pt(ByVal p As Point3d) As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.##},{1:0.##})", p.X, p.Y)
    End Function

    ''' <summary>
    ''' Everything is opened for read only and the transaction is never committed. Layout records
    ''' print as "space", and only lines, attribute definitions and block references are listed.
    ''' </summary>
    Private Sub PrintDrawing(ByVal Doc As Document)
        Dim db As Database = Doc.Database
        Console.WriteLine("Drawing " & IO.Path.GetFileName(db.Filename))
        Using tr As Transaction = db.TransactionManager.StartTransaction
            For Each btrId As ObjectId In CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim btr As BlockTableRecord = CType(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
                Console.WriteLine("  " & If(btr.IsLayout, "space ", "block ") & btr.Name & ":")
                For Each id As ObjectId In btr
                    Dim o As DBObject = tr.GetObject(id, OpenMode.ForRead)
                    If TypeOf o Is Line Then
                        Console.WriteLine("    LINE " & Pt(CType(o, Line).StartPoint) & "-" & Pt(CType(o, Line).EndPoint))
                    ElseIf TypeOf o Is AttributeDefinition Then
                        Dim d As AttributeDefinition = CType(o, AttributeDefinition)
                        Console.WriteLine("    ATTDEF " & d.Tag & " height " & d.Height & " at " & Pt(d.Position))
                    ElseIf TypeOf o Is BlockReference Then
                        Dim br As BlockReference = CType(o, BlockReference)
                        Console.WriteLine("    INSERT " & br.Name & " at " & Pt(br.Position) & " on layer " & br.Layer)
                        For Each aid As ObjectId In br.AttributeCollection
                            Dim a As AttributeReference = CType(tr.GetObject(aid, OpenMode.ForRead), AttributeReference)
                            ' For each attribute, height, width factor, rotation and position are
                            ' printed, so the plug-in's changes to size and placement can be
                            ' checked against the values set above.
                            Console.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "      {0} = ""{1}"" height {2} width {3} rotation {4:0.###} at {5}",
                                                            a.Tag, a.TextString, a.Height, a.WidthFactor, a.Rotation, Pt(a.Position)))
                        Next
                    End If
                Next
            Next
            ' Layers are listed after all blocks with their colour index, which shows any layers
            ' the command created.
            For Each lid As ObjectId In CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                Dim l As LayerTableRecord = CType(tr.GetObject(lid, OpenMode.ForRead), LayerTableRecord)
                Console.WriteLine("  layer " & l.Name & " colour " & l.Color.ColorIndex)
            Next
        End Using
    End Sub

End Module
