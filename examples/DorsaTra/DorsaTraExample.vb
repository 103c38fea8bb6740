''' <summary>
''' Example for 001 DorsaTra: plays BricsCAD with the CAD host stand-in. It makes a drawing, saves
''' and marks it as the original, changes a copy (moves one text, changes another, erases the line,
''' adds a text), finds the original's name from the marks and compares into a diff drawing.
''' </summary>
Module DorsaTraExample

    Sub Main(ByVal Args As String())

        ' The first command-line argument chooses the drawing folder; without one, a folder under
        ' the temp path is used, and CreateDirectory does nothing when it already exists.
        Dim DwgDir As String = If(Args.Length > 0, Args(0), IO.Path.Combine(IO.Path.GetTempPath, "DorsaTraExample"))
        IO.Directory.CreateDirectory(DwgDir)
        Dim OrigFile As String = IO.Path.Combine(DwgDir, "plan.dwg")
        Dim CurrFile As String = IO.Path.Combine(DwgDir, "plan_modified.dwg")
        Dim DiffFile As String = IO.Path.Combine(DwgDir, "plan_diff.dwg")

        'original drawing: three texts, a line and a block reference
        Dim OrigDoc As Document = Application.DocumentManager.Add("")
        Dim db As Database = OrigDoc.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
            Dim Door As New BlockTableRecord With {.Name = "DOOR"}
            Dim DoorId As ObjectId = bt.Add(Door)
            Door.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(0, 9, 0)))
            Dim ms As BlockTableRecord = CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            For i As Integer = 1 To 3
                ' Gives three texts in a column at x = 0: for i = 2, "Room 102" sits at (0, 20).
                ms.AppendEntity(New DBText With {.TextString = "Room 10" & i, .Position = New Point3d(0, 10 * i, 0)})
            Next
            ms.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(40, 0, 0)))
            ms.AppendEntity(New BlockReference(New Point3d(50, 0, 0), DoorId))
            tr.Commit()
        End Using
        db.SaveAs(OrigFile)
        Dim Marked As Boolean = TORTERIO.DorsaTra.markEntitiesMS(db, "example")
        Console.WriteLine()
        Console.WriteLine("marked: " & Marked)
        ' The second save writes the marked state into plan.dwg, and that file is what gets copied
        ' to make the modified drawing.
        db.SaveAs(OrigFile)
        ' Removing the document makes the last remaining open document the active one, if there is
        ' one.
        OrigDoc.CloseAndDiscard()

        'modified copy
        IO.File.Copy(OrigFile, CurrFile, True)
        ' Opening the copy registers it as the active document.
        Dim CurrDoc As Document = Application.DocumentManager.Open(CurrFile)
        Dim CurrDB As Database = CurrDoc.Database
        Using tr As Transaction = CurrDB.TransactionManager.StartTransaction
            Dim ms As BlockTableRecord = CType(tr.GetObject(CurrDB.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            ' Each model-space entity is opened for write so the transaction can save its state
            ' before the changes below.
            For Each id As ObjectId In ms
                Dim ent As Entity = CType(tr.GetObject(id, OpenMode.ForWrite), Entity)
                If TypeOf ent Is DBText AndAlso CType(ent, DBText).TextString = "Room 101" Then
                    ' Moves "Room 101" from (0, 10) to (5, 10).
                    ent.TransformBy(Matrix3d.Displacement(New Vector3d(5, 0, 0)))
                ElseIf TypeOf ent Is DBText AndAlso CType(ent, DBText).TextString = "Room 102" Then
                    CType(ent, DBText).TextString = "Room 102 (Lab)"
                ElseIf TypeOf ent Is Line Then
                    ' Only model-space lines are erased, so the line inside the DOOR block record
                    ' stays, and the block reference and "Room 103" keep their state.
                    ent.Erase()
                End If
            Next
            ' This text is added after the marking, so only the copy holds it.
            ms.AppendEntity(New DBText With {.TextString = "Store", .Position = New Point3d(20, 40, 0)})
            tr.Commit()
        End Using
        CurrDB.SaveAs(CurrFile)

        'original name from the marks, then compare into a new diff drawing
        Dim OrigName As String = TORTERIO.DorsaTra.getOrigDwgName(CurrDB)
        Console.WriteLine("original drawing: " & OrigName)
        ' An empty database that ReadDwgFile then fills from the file named by getOrigDwgName.
        Dim OrigDB As New Database(False, True)
        OrigDB.ReadDwgFile(OrigName, IO.FileShare.Read, True, "")
        ' A default drawing that the comparison writes into.
        Dim DiffDB As New Database(True, True)
        Dim Report As String = ""
        ' The colours and flags are passed as two arrays of three; Report starts empty and is
        ' printed after the call.
        Dim Ok As Boolean = TORTERIO.DorsaTra.compareWithMarkedEntities(CurrDB, OrigDB, DiffDB, _
            {Color.Green, Color.Yellow, Color.Red}, {True, True, True}, True, Report)
        Console.WriteLine()
        Console.WriteLine("compare: " & Ok)
        Console.WriteLine(Report)

        Console.WriteLine("diff drawing:")
        ' Nothing is changed here, so no Commit is needed; disposing the transaction only puts
        ' back the state it saved when each object was opened.
        Using tr As Transaction = DiffDB.TransactionManager.StartTransaction
            For Each id As ObjectId In CType(tr.GetObject(DiffDB.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                Dim ent As Entity = CType(tr.GetObject(id, OpenMode.ForRead), Entity)
                Dim Txt As String = If(TypeOf ent Is DBText, " """ & CType(ent, DBText).TextString & """", "")
                Console.WriteLine(ent.GetType.Name & Txt & " colour " & ent.Color.ToString)
                For Each hl As HyperLink In ent.Hyperlinks
                    Console.WriteLine("    " & hl.Description)
                Next
            Next
        End Using
        ' The diff goes to its own file, so the saved original and modified drawings stay as they
        ' are.
        DiffDB.SaveAs(DiffFile)
        Console.WriteLine("saved: " & DiffFile)

    End Sub

End Module
