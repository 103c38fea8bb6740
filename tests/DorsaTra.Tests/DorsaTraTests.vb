''' <summary>
''' DorsaTra on drawings of the CAD host stand-in: an original with the texts A, B and C is saved,
''' marked and saved again; the tests change a copy of it and compare.
''' </summary>
Public Class DorsaTraTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temporary folder, and Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly pDir As String = IO.Path.Combine(IO.Path.GetTempPath, "DorsaTraTests_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly pOrigFile As String = IO.Path.Combine(pDir, "orig.dwg")
    ''' <summary>
    ''' The colours are used in order for new, modified and erased entities: D comes out 0,128,0
    ''' (Color.Green), B2 yellow and C red.
    ''' </summary>
    Private ReadOnly pColors As System.Drawing.Color() = {System.Drawing.Color.Green, System.Drawing.Color.Yellow, System.Drawing.Color.Red}

    Public Sub New()
        IO.Directory.CreateDirectory(pDir)
        Dim db As New Database(True, True)
        Edit(db, Sub(tr, ms)
                     For Each S As String In {"A", "B", "C"}
                         ' Y is the character code, so A sits at (0,65,0), B at 66 and C at 67;
                         ' the move of A is reported from (0,65,0).
                         ms.AppendEntity(New DBText With {.TextString = S, .Position = New Point3d(0, Asc(S), 0)})
                     Next
                 End Sub)
        ' The drawing is saved once before marking and once after, so the original on disk carries
        ' the marks.
        db.SaveAs(pOrigFile)
        Assert.True(TORTERIO.DorsaTra.markEntitiesMS(db, ""))
        db.SaveAs(pOrigFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(pDir, True)
    End Sub

    ''' <summary>copy of the marked original, opened as the current drawing</summary>
    Private Function OpenCopy(ByVal db As Database) As Database
        Dim CurrFile As String = IO.Path.Combine(pDir, "curr.dwg")
        ' The third argument overwrites curr.dwg, so every test edits a fresh copy and the
        ' original stays untouched.
        IO.File.Copy(pOrigFile, CurrFile, True)
        db.ReadDwgFile(CurrFile, IO.FileShare.Read, True, "")
        Return db
    End Function

    Private Shared Sub Edit(ByVal db As Database, ByVal Work As Action(Of Transaction, BlockTableRecord))
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Work(tr, CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord))
            tr.Commit()
        End Using
    End Sub

    Private Shared Function TextOf(ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal S As String) As DBText
        ' Every entity in model space is cast to DBText. First throws if no text has the given
        ' string.
        Return ms.Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForWrite), DBText)).First(Function(t) t.TextString = S)
    End Function

    Private Function Compare(ByVal Curr As Database, ByVal Diff As Database, ByVal Colors As System.Drawing.Color(), ByRef Report As String) As Boolean
        ' The original is read anew on each call, so Compare always sees the marked file as saved.
        Dim Orig As New Database(False, True)
        Orig.ReadDwgFile(pOrigFile, IO.FileShare.Read, True, "")
        Return TORTERIO.DorsaTra.compareWithMarkedEntities(Curr, Orig, Diff, Colors, {True, True, True}, True, Report)
    End Function

    ''' <summary>text, "r,g,b" and hyperlink descriptions of each entity in the diff drawing's model space</summary>
    Private Shared Function DiffEnts(ByVal Diff As Database) As List(Of String())
        Dim RetVal As New List(Of String())
        Using tr As Transaction = Diff.TransactionManager.StartTransaction
            For Each id As ObjectId In CType(tr.GetObject(Diff.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                Dim t As DBText = CType(tr.GetObject(id, OpenMode.ForRead), DBText)
                ' Colours become "r,g,b". Hyperlink descriptions are joined with "|", and this is
                ' where a modified entity lists its changed properties.
                RetVal.Add({t.TextString, t.Color.Red & "," & t.Color.Green & "," & t.Color.Blue, String.Join("|", t.Hyperlinks.Select(Function(h) h.Description))})
            Next
        End Using
        Return RetVal
    End Function

    <Fact>
    Public Sub UnchangedMarkedCopyReportsNothingAndNamesItsOriginal()
        Dim Curr As Database = OpenCopy(New Database(False, True))
        ' The marks name the file they were made for, which is pOrigFile.
        Assert.Equal(pOrigFile, TORTERIO.DorsaTra.getOrigDwgName(Curr))
        ' Marking left no Nothing among A's XData values.
        Edit(Curr, Sub(tr, ms) Assert.DoesNotContain(Nothing, TextOf(tr, ms, "A").XData.AsArray.Select(Function(tv) tv.Value)))
        Dim Diff As New Database(True, True)
        Dim Report As String = Nothing
        Assert.True(Compare(Curr, Diff, pColors, Report))
        ' With nothing changed, the report holds only its three headings, and the diff drawing
        ' stays empty.
        Assert.Equal("New Entites" & vbCrLf & "Modified Entites" & vbCrLf & "Erased Entites" & vbCrLf, Report)
        Assert.Empty(DiffEnts(Diff))
    End Sub

    <Fact>
    Public Sub NewModifiedAndErasedLandInTheDiffInTheirColours()
        Dim Curr As Database = OpenCopy(New Database(False, True))
        Edit(Curr, Sub(tr, ms)
                       ' A moves 5 in X, B gets new text, C is erased, and D is added without a
                       ' mark.
                       TextOf(tr, ms, "A").TransformBy(Matrix3d.Displacement(New Vector3d(5, 0, 0)))
                       TextOf(tr, ms, "B").TextString = "B2"
                       TextOf(tr, ms, "C").Erase()
                       ms.AppendEntity(New DBText With {.TextString = "D"})
                   End Sub)
        Dim Diff As New Database(True, True)
        Dim Report As String = Nothing
        Assert.True(Compare(Curr, Diff, pColors, Report))
        Dim Ents As List(Of String()) = DiffEnts(Diff)
        ' Four entries are expected: D new, C erased, and B2 and A modified.
        Assert.Equal(4, Ents.Count)
        Assert.Equal({"D", "0,128,0", ""}, Ents.Single(Function(e) e(0) = "D"))
        Assert.Equal("255,0,0", Ents.Single(Function(e) e(0) = "C")(1))
        Dim Modified As String() = Ents.Single(Function(e) e(0) = "B2")
        Assert.Equal("255,255,0", Modified(1))
        ' Each modified entity describes only its changed properties, with the old value followed
        ' by " ... " and then the new one.
        Assert.Contains(";TextString;B ... ", Modified(2))
        Assert.Contains(";TextString;B2-------", Modified(2))
        Assert.DoesNotContain(";Position;", Modified(2))
        Dim Moved As String() = Ents.Single(Function(e) e(0) = "A")
        Assert.Equal("255,255,0", Moved(1))
        Assert.Contains(";Position;(0,65,0) ... ", Moved(2))
        Assert.DoesNotContain(";TextString;", Moved(2))
        ' The new text also appears in the report.
        Assert.Contains(";TextString;B2" & vbCrLf, Report)
    End Sub

    <Fact>
    Public Sub EntityMarkedForAnotherDrawingCountsAsNew()
        Dim Curr As Database = OpenCopy(New Database(False, True))
        Edit(Curr, Sub(tr, ms)
                       Dim A As DBText = TextOf(tr, ms, "A")
                       ' The mark has the same layout as the original's, using the XData codes for
                       ' application name, integer, handle and string, but its last string names
                       ' other.dwg; the entity is then expected to count as new, in green.
                       A.XData = New ResultBuffer(New TypedValue(1001, "TORTERIO_DwgCompare"), New TypedValue(1070, 1),
                                                  New TypedValue(1005, Hex(A.Handle.Value)), New TypedValue(1000, "001.00"),
                                                  New TypedValue(1000, "|||"), New TypedValue(1000, "00|||" & IO.Path.Combine(pDir, "other.dwg")))
                   End Sub)
        Dim Diff As New Database(True, True)
        Dim Report As String = Nothing
        Assert.True(Compare(Curr, Diff, pColors, Report))
        Assert.Contains({"A", "0,128,0", ""}, DiffEnts(Diff))
    End Sub

    <Fact>
    Public Sub OrigDwgNameIsEmptyWithoutMarks()
        Dim db As New Database(True, True)
        Edit(db, Sub(tr, ms) ms.AppendEntity(New DBText With {.TextString = "A"}))
        ' A drawing that was never marked gives no original name.
        Assert.Equal("", TORTERIO.DorsaTra.getOrigDwgName(db))
    End Sub

    <Fact>
    Public Sub FailureInsideTheComparisonCommitsNothing()
        Dim Curr As Database = OpenCopy(New Database(False, True))
        Edit(Curr, Sub(tr, ms)
                       TextOf(tr, ms, "B").TextString = "B2"
                       ms.AppendEntity(New DBText With {.TextString = "D"})
                   End Sub)
        Dim Diff As New Database(True, True)
        Dim Report As String = Nothing
        ' one colour only: the new entity is copied, then the colour for modified ones is missing
        Assert.False(Compare(Curr, Diff, {System.Drawing.Color.Green}, Report))
        ' Compare returns False and the diff stays empty, even though the new entity had already
        ' been copied before the failure.
        Assert.Empty(DiffEnts(Diff))
    End Sub

End Class
