''' <summary>
''' Plays BricsCAD (CAD stand-in in stubs/CadStandIn): builds a drawing with upside-down attributes
''' and texts and a view twist, writes a TextLesbar config file, runs
''' TORTERIOAcadTextLesbar.TextLesbar(cfg, False, True) and prints rotations and positions before and after.
''' </summary>
Module Program

    Sub Main()
        Dim Cfg As String = IO.Path.Combine(IO.Path.GetTempPath, "TextLesbarExample.cfg")
        ' Rules "block name;type", first match wins, * and ? as wild chars, ";" starts a comment line.
        IO.File.WriteAllText(Cfg, String.Join(vbCrLf, {"; TextLesbar example rules", "VALVE;1", "PUMP;2", "SIGN;9", "tag*;1"}) & vbCrLf)
        Dim AcadDoc As Document = Application.DocumentManager.Add("")
        ' A view turned by 20°: a text at 80° then counts as upside down as well.
        AcadDoc.Editor.SetCurrentView(New ViewTableRecord With {.ViewTwist = 20 * Math.PI / 180})
        BuildDrawing(AcadDoc.Database)
        Console.WriteLine("Config: " & String.Join(" | ", IO.File.ReadAllLines(Cfg)) & "   view twist 20°")
        Console.WriteLine("--- before ---")
        PrintDrawing(AcadDoc.Database)
        TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(Cfg, False, True)
        Console.WriteLine("--- after ---")
        PrintDrawing(AcadDoc.Database)
    End Sub

    ''' <summary>
    ''' blocks VALVE (type 1), PUMP (2), SIGN (9), TAG_01 (wildcard tag*, 1), FLANGE (no rule: 0),
    ''' each inserted at 180° so its attribute is upside down; TEXT at 180° and 80°, MTEXT at 200°
    ''' </summary>
    Private Sub BuildDrawing(ByVal Db As Database)
        Using Tr As Transaction = Db.TransactionManager.StartTransaction
            Dim Bt As BlockTable = CType(Tr.GetObject(Db.BlockTableId, OpenMode.ForWrite), BlockTable)
            Dim Ms As BlockTableRecord = CType(Tr.GetObject(Bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            Dim X As Double = 0
            For Each BlName As String In {"VALVE", "PUMP", "SIGN", "TAG_01", "FLANGE"}
                Dim Btr As New BlockTableRecord With {.Name = BlName}
                Dim BtrId As ObjectId = Bt.Add(Btr)
                Tr.AddNewlyCreatedDBObject(Btr, True)
                Dim Frame As New Line(New Point3d(-5, -5, 0), New Point3d(5, 5, 0))
                Btr.AppendEntity(Frame)
                Tr.AddNewlyCreatedDBObject(Frame, True)
                Dim AttDef As New AttributeDefinition With {.Tag = "NAME", .TextString = BlName & "-1", .Position = New Point3d(6, 2, 0), .Height = 2}
                Btr.AppendEntity(AttDef)
                Tr.AddNewlyCreatedDBObject(AttDef, True)
                Dim BlRef As New BlockReference(New Point3d(X, 0, 0), BtrId) With {.Rotation = Math.PI}
                Ms.AppendEntity(BlRef)
                Tr.AddNewlyCreatedDBObject(BlRef, True)
                Dim AttRef As New AttributeReference
                AttRef.SetAttributeFromBlock(AttDef, BlRef.BlockTransform)
                BlRef.AttributeCollection.AppendAttribute(AttRef)
                Tr.AddNewlyCreatedDBObject(AttRef, True)
                X += 50
            Next
            For Each Txt As DBText In {New DBText With {.TextString = "Upside down", .Position = New Point3d(0, 50, 0), .Rotation = Math.PI},
                                       New DBText With {.TextString = "Steep", .Position = New Point3d(50, 50, 0), .Rotation = 80 * Math.PI / 180}}
                Ms.AppendEntity(Txt)
                Tr.AddNewlyCreatedDBObject(Txt, True)
            Next
            Dim MTxt As New MText With {.Contents = "Multi\Pline", .Location = New Point3d(100, 50, 0), .Rotation = 200 * Math.PI / 180}
            Ms.AppendEntity(MTxt)
            Tr.AddNewlyCreatedDBObject(MTxt, True)
            Tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' one line per attribute, text and multi-line text of model space: rotation in degrees and position
    ''' </summary>
    Private Sub PrintDrawing(ByVal Db As Database)
        Using Tr As Transaction = Db.TransactionManager.StartTransaction
            Dim Bt As BlockTable = CType(Tr.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)
            For Each EntId As ObjectId In CType(Tr.GetObject(Bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                Dim Ent As DBObject = Tr.GetObject(EntId, OpenMode.ForRead)
                If TypeOf Ent Is BlockReference Then
                    Dim BlRef As BlockReference = CType(Ent, BlockReference)
                    For Each AttId As ObjectId In BlRef.AttributeCollection
                        Dim Att As AttributeReference = CType(Tr.GetObject(AttId, OpenMode.ForRead), AttributeReference)
                        Console.WriteLine(Line("INSERT " & BlRef.Name & " (block " & Deg(BlRef.Rotation) & "°) " & Att.Tag, Att.Rotation, Att.Position))
                    Next
                ElseIf TypeOf Ent Is DBText Then
                    Console.WriteLine(Line("TEXT '" & CType(Ent, DBText).TextString & "'", CType(Ent, DBText).Rotation, CType(Ent, DBText).Position))
                ElseIf TypeOf Ent Is MText Then
                    Console.WriteLine(Line("MTEXT '" & CType(Ent, MText).Text.Replace(vbCrLf, "/") & "'", CType(Ent, MText).Rotation, CType(Ent, MText).Location))
                End If
            Next
        End Using
    End Sub

    Private Function Line(ByVal What As String, ByVal Rotation As Double, ByVal Pos As Point3d) As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0,-40} rotation {1,6:0.#}°  position ({2:0.##}, {3:0.##})", What, Deg(Rotation), Pos.X, Pos.Y)
    End Function

    Private Function Deg(ByVal Rad As Double) As Double
        Return Math.Round(Rad * 180 / Math.PI, 1)
    End Function

End Module
