' Compares a current drawing with the original drawing it is checked against, and writes the
' differences into a third database. markEntitiesMS first stamps each model-space entity of a
' drawing with XData that holds its own handle and the drawing's file name.
' compareWithMarkedEntities reads those marks back through readEntityMark and getMarkDetail1, and
' an entity whose mark still names its own handle and the original file counts as carried over.
' getNewEnts reports the other current entities as new, getModifiedEnts compares carried-over
' pairs property by property through TORTERIODwgCompEnt and TORTERIODwgCompProp, and getErasedEnts
' reports original entities that have no carried-over partner. copyEntsToDiffDB then clones each
' group into the diff drawing in its own color, inside the transactions the caller has open.
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class DorsaTra

    'Points to automation applieed
    '- Property IsErased is not comparible. So it is excluded if TRUE is returned by the eraseStatus property

#Region "Definitions"
    ''' <summary>
    ''' Registered application name under which every mark is stored and read back. regEEDAppName
    ''' must add it to a drawing before setEntityMark can attach XData under it.
    ''' </summary>
    Private Const EEDAppName As String = "TORTERIO_DwgCompare"
    ''' <summary>
    ''' Written as the first string item of each mark, right after the stored handle.
    ''' </summary>
    Private Const EEDSyntaxVersion As String = "001.00"
    ''' <summary>
    ''' Separator between a field code and its value in the mark strings, as in "00|||" before the
    ''' file name. compareWithMarkedEntities also uses it to split modified-entity reports into
    ''' lines.
    ''' </summary>
    Private Const EEDFieldNameSep As String = "|||"
    Private Const BlNameCompare As String = "DorsaTraTemp"
    ''' <summary>
    ''' Progress interval: the loops print their running count to the command line every 1000
    ''' entities, and once more when they finish.
    ''' </summary>
    Private Const LoopOutput As Integer = 1000

    'seperator for string contuct for list (like ;GUARD;)
    Private Const pSep As String = ";"

#End Region


#Region "Public Functions"


    ''' <summary>
    ''' main-function to compare two dwgs
    ''' </summary>
    ''' <param name="CurrentDB">acad-db of the current (modified) dwg</param>
    ''' <param name="OrigDB">acad-db of the original dwg</param>
    ''' <param name="DiffDB">acad-db of the diff dwg</param>
    ''' <param name="EntColors">array with colors for new, changed and erased ents</param>
    ''' <param name="ChecksToDo">array with check to do: 0 = new, 1=modified, 2=erased</param>
    ''' <param name="ModelSpaceOnly">true = only search modelspace </param>
    ''' <param name="RetMessages">result-string</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function compareWithMarkedEntities( _
                            ByRef CurrentDB As Teigha.DatabaseServices.Database, _
                            ByRef OrigDB As Teigha.DatabaseServices.Database, _
                            ByRef DiffDB As Teigha.DatabaseServices.Database, _
                            ByVal EntColors() As System.Drawing.Color, _
                            ByVal ChecksToDo() As Boolean, _
                            ByVal ModelSpaceOnly As Boolean, _
                            ByRef RetMessages As String) As Boolean

        ' The result stays False when any database is Nothing, when a step throws, or when a copy
        ' into DiffDB fails. Only a run that reaches the commit returns True.
        Dim RetVal As Boolean = False
        RetMessages = ""

        If Not CurrentDB Is Nothing AndAlso _
            Not OrigDB Is Nothing AndAlso _
            Not DiffDB Is Nothing Then

            Dim NewObjList As New DBObjectCollection
            Dim IgnoreChagesObjList As New DBObjectCollection

            Dim TrActCurrent As Teigha.DatabaseServices.Transaction = Nothing
            Dim TrActOrig As Teigha.DatabaseServices.Transaction = Nothing
            Dim TrActOut As Teigha.DatabaseServices.Transaction = Nothing

            'copy new entities marked as new to DiffDB
            Try


                ' One transaction per database stays open for the whole comparison, because
                ' getModifiedEnts, getErasedEnts and copyEntsToDiffDB take each database's
                ' TopTransaction instead of starting their own. Only TrActOut is committed; the
                ' other two are disposed in Finally without a commit, so the source drawings are
                ' only read.
                TrActCurrent = CurrentDB.TransactionManager.StartTransaction
                TrActOrig = OrigDB.TransactionManager.StartTransaction
                TrActOut = DiffDB.TransactionManager.StartTransaction

                Dim ResIDs As ObjectIdCollection = Nothing
                Dim ResEnts As Collection = Nothing

                'get new
                If ChecksToDo(0) Then

                    ' ChecksToDo and EntColors are indexed 0 to 2 (new, modified, erased), so both
                    ' arrays need at least three elements.
                    AcSendMessage(vbCrLf & "Check for new objects", True, False, True)

                    Dim MS As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActCurrent, CurrentDB, OpenMode.ForRead)

                    Dim MSOut As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActOut, DiffDB, OpenMode.ForRead)


                    ' OrigDB.Filename is the name a carried-over entity's mark must hold. Current
                    ' entities with no mark, or with a mark naming another handle or file, come
                    ' back as new, each with a "&h<handle>;<type>" line in ResEnts.
                    ResIDs = getNewEnts(TrActCurrent, MS, OrigDB.Filename, ResEnts)
                    RetMessages &= "New Entites" & vbCrLf

                    If Not ResEnts Is Nothing Then
                        For Each S As String In ResEnts
                            RetMessages &= S & vbCrLf
                        Next


                    End If

                End If

                'get modified
                Dim ResIDsMod As ObjectIdCollection = Nothing
                Dim ResEntsMod As Collection = Nothing
                If ChecksToDo(1) Then

                    AcSendMessage(vbCrLf & "Check for modified objects", True, False, True)

                    Dim MSCurrent As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActCurrent, CurrentDB, OpenMode.ForRead)
                    Dim MSOrig As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActOrig, OrigDB, OpenMode.ForRead)
                    ' Pairs are matched by handle, so each model space is opened through its own
                    ' database's transaction. ResEntsMod holds one difference string per returned
                    ' id, in the same order, and copyEntsToDiffDB later turns these strings into
                    ' hyperlinks.
                    ResIDsMod = getModifiedEnts(MSOrig, MSCurrent, OrigDB.Filename, ResEntsMod)
                    RetMessages &= "Modified Entites" & vbCrLf
                    If Not ResEntsMod Is Nothing Then
                        For Each tm As String In ResEntsMod
                            ' Each difference is stored as "orig ... curr-------"; swapping both
                            ' markers for the separator turns it into lines. For example, "X ...
                            ' Y-------" becomes "X|||Y||||||", which splits into "X", "Y", "", "",
                            ' so each changed pair prints as two lines followed by two blank
                            ' lines.
                            Dim tms As String() = Split(tm.Replace(" ... ", EEDFieldNameSep).Replace("-------", "||||||"), EEDFieldNameSep)
                            For Each tmbs As String In tms
                                RetMessages &=
                                    tmbs & vbCrLf
                            Next

                        Next





                    End If


                End If

                'get erased
                Dim ResIDsErased As ObjectIdCollection = Nothing
                Dim ResEntsErased As Collection = Nothing
                If ChecksToDo(2) Then

                    AcSendMessage(vbCrLf & "Check for erased objects", True, False, True)

                    Dim MSCurrent As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActCurrent, CurrentDB, OpenMode.ForRead)
                    Dim MSOrig As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActOrig, OrigDB, OpenMode.ForRead)
                    ' Erased ids belong to OrigDB, not to the current drawing, so the third copy
                    ' below clones these entities out of the original drawing.
                    ResIDsErased = getErasedEnts(MSOrig, MSCurrent, OrigDB.Filename, ResEntsErased)
                    RetMessages &= "Erased Entites" & vbCrLf
                    If Not ResEntsErased Is Nothing Then
                        For Each S As String In ResEntsErased
                            RetMessages &= S & vbCrLf
                        Next
                    End If


                End If

                'write new items to deff
                If Not ResIDs Is Nothing AndAlso ResIDs.Count > 0 Then

                    ' DiffDB's model space is opened for write within TrActOut for each group,
                    ' because WblockCloneObjects in copyEntsToDiffDB appends to it.
                    Dim tMS As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActOut, DiffDB, OpenMode.ForWrite)

                    Dim tr As Boolean = copyEntsToDiffDB(ResIDs, tMS, EntColors(0), Nothing)
                    ' A failed copy leaves the Try before the commit. TrActOut is then disposed
                    ' uncommitted and nothing cloned in this run stays in DiffDB, while
                    ' RetMessages keeps the text already built.
                    If Not tr Then Exit Try

                End If

                'write modified items to deff
                If Not ResIDsMod Is Nothing AndAlso ResIDsMod.Count > 0 Then

                    Dim tMS As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActOut, DiffDB, OpenMode.ForWrite)

                    ' Passing ResEntsMod attaches each entity's difference text to it as
                    ' hyperlinks; the new and erased groups pass Nothing and are only recolored.
                    Dim tr As Boolean = copyEntsToDiffDB(ResIDsMod, tMS, EntColors(1), ResEntsMod)
                    If Not tr Then Exit Try

                End If

                'write erased items to deff
                If Not ResIDsErased Is Nothing AndAlso ResIDsErased.Count > 0 Then

                    Dim tMS As Teigha.DatabaseServices.BlockTableRecord = _
                        getModelSpace(TrActOut, DiffDB, OpenMode.ForWrite)

                    Dim tr As Boolean = copyEntsToDiffDB(ResIDsErased, tMS, EntColors(2), Nothing)
                    If Not tr Then Exit Try

                End If

                ' Commits all three groups at once; this line is reached only when each copy
                ' returned True.
                TrActOut.Commit()

                RetVal = True

            Catch ex As Exception
                ' Errors are logged and not rethrown, so the caller sees only the False result and
                ' whatever text RetMessages already holds.
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error", "TORTERIO.DorsaTra.compareWithMarkedEntities", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)

            Finally
                ' Disposing a transaction that was not committed aborts it, which for the two
                ' source drawings just releases the objects opened for read.
                If Not TrActCurrent Is Nothing Then
                    TrActCurrent.Dispose()
                    TrActCurrent = Nothing
                End If
                If Not TrActOrig Is Nothing Then
                    TrActOrig.Dispose()
                    TrActOrig = Nothing
                End If
                If Not TrActOut Is Nothing Then
                    TrActOut.Dispose()
                    TrActOut = Nothing
                End If
            End Try
        End If

        Return RetVal

    End Function


    ''' <summary>
    ''' copys an arry of object-ids to a diff-db
    ''' </summary>
    ''' <param name="ObjIDs">ObjectIds to copy</param>
    ''' <param name="DestSpace">modelspace of diff-dwg as destination</param>
    ''' <param name="EntColor">color for the entities in the new diff-db</param>
    ''' <returns>success als boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function copyEntsToDiffDB( _
                ByRef ObjIDs As ObjectIdCollection, _
                ByRef DestSpace As Teigha.DatabaseServices.BlockTableRecord, _
                ByVal EntColor As System.Drawing.Color, _
                ByRef HyperLinkMarkColl As Collection) As Boolean

        ' Starts True, so an empty or Nothing ObjIDs counts as success with nothing copied.
        Dim RetVal As Boolean = True
        Dim TrCurrDwg As Transaction = Nothing
        Dim TrDiffDwg As Transaction = Nothing
        Dim HyperIsSet As Boolean = False

        Try
            If Not ObjIDs Is Nothing AndAlso _
                ObjIDs.Count > 0 Then

                TrCurrDwg = ObjIDs(0).Database.TransactionManager.TopTransaction
                ' Both transactions must already be open in the caller. Clones are opened for
                ' write in the diff drawing's top transaction and are saved only when the caller
                ' commits it.
                TrDiffDwg = DestSpace.Database.TransactionManager.TopTransaction

                ' Hyperlink text is applied only when the collection has exactly one entry per id,
                ' because entries are matched to ids by position.
                If Not HyperLinkMarkColl Is Nothing AndAlso HyperLinkMarkColl.Count = ObjIDs.Count Then HyperIsSet = True

                Dim idMap As New Teigha.DatabaseServices.IdMapping
                ' Copies the entities, together with the records they reference, from their own
                ' database into DestSpace. With Ignore, a same-named record already in the diff
                ' drawing, such as a layer, is reused rather than overwritten. idMap pairs each
                ' source id with its clone.
                DestSpace.Database.WblockCloneObjects( _
                    ObjIDs, _
                    DestSpace.ObjectId, _
                    idMap, _
                    Teigha.DatabaseServices.DuplicateRecordCloning.Ignore, _
                    False)

                'Set Markcolor and Hyperlinks...
                ' Each primary pair gets the message at the position of its source ID in ObjIDs
                ' (the Collection is 1-based), whatever order the map yields the pairs in.
                For Each dbObjPair As Teigha.DatabaseServices.IdPair In idMap


                    ' Only primary pairs are the entities asked for. Referenced objects cloned
                    ' along with them (layers, linetypes and so on) are neither recolored nor
                    ' given a message.
                    If dbObjPair.IsPrimary Then

                        ' dbObjPair.Value is the clone in the diff drawing; dbObjPair.Key is the
                        ' source id, which is used below to find the message.
                        Dim ent As Teigha.DatabaseServices.Entity = _
                            getObjectByObjectID(TrDiffDwg, dbObjPair.Value, OpenMode.ForWrite)

                        ' Only the RGB channels are used, so the alpha of EntColor is dropped; for
                        ' example, Color.FromArgb(128, 255, 0, 0) marks the entity opaque red.
                        ent.Color = Teigha.Colors.Color.FromColor(System.Drawing.Color.FromArgb(EntColor.R, EntColor.G, EntColor.B))

                        If HyperIsSet Then
                            'set hyperlinks for display list in pallet
                            Dim strTemp As String = HyperLinkMarkColl(ObjIDs.IndexOf(dbObjPair.Key) + 1)
                            ' The text is split on the two-character sequence backslash-n, not on
                            ' a line break. Each non-blank piece becomes the description of one
                            ' hyperlink on the entity.
                            For Each S As String In Split(strTemp, "\n")
                                If S.Trim.Length > 0 Then
                                    Dim hyperLink1 As New HyperLink()
                                    hyperLink1.Description = S
                                    ent.Hyperlinks.Add(hyperLink1)
                                End If
                            Next
                        End If

                    End If

                Next

                If Not idMap Is Nothing Then
                    idMap.Dispose()
                    idMap = Nothing
                End If

            End If


        Catch ex As Exception
            ' On any failure the result becomes False, which makes compareWithMarkedEntities skip
            ' its commit.
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error", "TORTERIO.DorsaTra.copyEntsToDiffDB", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
            RetVal = False
        End Try

        Return RetVal

    End Function
    
    ''' <summary>
    ''' 1st step: loops thru modelspace and return all element not TorteRio-marked
    ''' </summary>
    ''' <param name="TrAct">current transaction</param>
    ''' <param name="Space">current space</param>
    ''' <param name="SourceDwgName">source dwg-name to ensure right handling of borrowed objects</param>
    ''' <param name="RetMessages">result array</param>
    ''' <returns>list of all new elements</returns>
    ''' <remarks></remarks>
    Public Shared Function getNewEnts(ByRef TrAct As Transaction _
                                      , ByRef Space As BlockTableRecord _
                                      , ByVal SourceDwgName As String _
                                      , ByRef RetMessages As Collection) As ObjectIdCollection

        ' If checkIfNewEnt throws for an id, it keeps its False result, so that id is counted as
        ' new as well.
        Dim RetVal As New ObjectIdCollection
        RetMessages = New Microsoft.VisualBasic.Collection

        Try

            For Each elementId As ObjectId In Space

                Dim EntName As String = ""
                If Not checkIfNewEnt(TrAct, elementId, SourceDwgName, EntName) Then
                    ' Each report line is "&h" plus the uppercase hex handle, a semicolon and the
                    ' full type name; handle value 42, for example, gives "&h2A;" followed by the
                    ' type.
                    RetMessages.Add("&h" & Hex(elementId.Handle.Value) & ";" & EntName)
                    RetVal.Add(elementId)
                End If

            Next

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error", "TORTERIO.DorsaTra.getNewEnts", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' 2nd step: loops thru modelspace of current file and check for modified objects.
    ''' Creates strings for chenged properties of objects and returns a list of objectsIDs
    ''' of modified objects
    ''' </summary>
    ''' <param name="ModSpOrig">origin modelplace to look for data</param>
    ''' <param name="ModSpCurrent">current modelspace to look for objects</param>
    ''' <param name="OrigFileName">origin filename to access right objects</param>
    ''' <param name="RetMessages">output as string array</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getModifiedEnts(ByRef ModSpOrig As Teigha.DatabaseServices.BlockTableRecord, _
                                          ByRef ModSpCurrent As Teigha.DatabaseServices.BlockTableRecord, _
                                           ByVal OrigFileName As String, _
                                          ByRef RetMessages As Microsoft.VisualBasic.Collection) As ObjectIdCollection

        ' RetObjIDs and RetStrings grow together, one difference string per modified id of the
        ' current drawing, so their positions stay aligned for copyEntsToDiffDB.
        Dim RetObjIDs As New ObjectIdCollection
        Dim RetStrings As New Microsoft.VisualBasic.Collection
        Dim LoopCount As Integer
        Try
            LoopCount = 0
            Dim dbCurr As Teigha.DatabaseServices.Database = ModSpCurrent.Database
            Dim TrOrig As Teigha.DatabaseServices.Transaction = ModSpOrig.Database.TransactionManager.TopTransaction
            Dim TrCurrent As Teigha.DatabaseServices.Transaction = ModSpCurrent.Database.TransactionManager.TopTransaction

            'create a list of all valid entities in current dwg
            Dim ValIDStrColl As New Microsoft.VisualBasic.Collection
            ' Handles of live current-drawing entities are stored as keys so that each original
            ' entity can be looked up by handle. Handles are unique within one database, so Add
            ' never meets a duplicate key.
            For Each elementId As ObjectId In ModSpCurrent
                If elementId.IsValid AndAlso Not elementId.IsErased Then
                    Dim IDHx As String = Hex(elementId.Handle.Value).ToUpper
                    ValIDStrColl.Add(IDHx, IDHx)

                End If
            Next


            ' Walks the original model space, so an entity that exists only in the current drawing
            ' is never compared here; getNewEnts covers those entities.
            For Each elementId As ObjectId In ModSpOrig
                If elementId.IsValid AndAlso Not elementId.IsErased Then

                    Dim HStr As String = Hex(elementId.Handle.Value).ToUpper

                    ' An original entity whose handle is gone from the current drawing is skipped
                    ' here and left to getErasedEnts.
                    If ValIDStrColl.Contains(HStr) Then

                        'Get acad-entities
                        Dim entCurr As Teigha.DatabaseServices.DBObject = _
                            getObjectByHandle(TrCurrent, dbCurr, HStr, OpenMode.ForRead)
                        ' entCurr is the entity with this handle in the current drawing; its mark
                        ' decides whether the pair is compared.
                        Dim RBuff As Teigha.DatabaseServices.ResultBuffer = readEntityMark(entCurr)

                        ' A current entity that has the same handle but no mark is not compared;
                        ' getNewEnts reports it as new.
                        If Not RBuff Is Nothing Then
                            Dim MarkFileName As String = ""


                            ' getMarkDetail1 overwrites HStr with the handle stored in the mark
                            ' and puts the stored file name into MarkFileName. So the test below
                            ' requires the mark's handle to equal this entity's handle and its
                            ' file name to equal OrigFileName.
                            If getMarkDetail1(RBuff, HStr, MarkFileName) Then

                                If Hex(elementId.Handle.Value).ToUpper = HStr.ToUpper _
                                    AndAlso MarkFileName.ToUpper = OrigFileName.ToUpper Then

                                    'ok, do compare stuff...

                                    Dim entOrigComp As TORTERIODwgCompEnt = _
                                        New TORTERIODwgCompEnt(TrOrig, _
                                                           elementId, _
                                                           False)
                                    ' The current side is looked up by the same handle text in the
                                    ' current drawing, so both objects describe one entity before
                                    ' and after editing.
                                    Dim entCurrComp As TORTERIODwgCompEnt = _
                                        New TORTERIODwgCompEnt(TrCurrent, _
                                                           getObjectIDByHandle(dbCurr, Hex(elementId.Handle.Value)), _
                                                           False)

                                    'Now compare...

                                    Dim OrigASStr As String = entOrigComp.getOutStrShort("ModelSpace")
                                    Dim CurrASStr As String = entCurrComp.getOutStrShort("ModelSpace")

                                    ' The full property texts are compared first; a line-by-line
                                    ' report is built only when they differ.
                                    If OrigASStr = CurrASStr Then
                                        'identical, nothing to report

                                    Else
                                        Dim AA1 As String() = Split(OrigASStr, vbCrLf)
                                        Dim AA2 As String() = Split(CurrASStr, vbCrLf)

                                        Dim DiffStr As String = ""
                                        Dim aa1ub As Integer = AA1.GetUpperBound(0)
                                        Dim aa2ub As Integer = AA2.GetUpperBound(0)

                                        ' Lines are paired by position, not by property name:
                                        ' element n of the original array is compared with element
                                        ' n of the current array. Original elements past the end
                                        ' get "<not found>", while extra current elements are not
                                        ' reported. For example, arrays {A, B, C} and {A, X} give
                                        ' "B ... X-------C ... <not found>-------".
                                        Dim aa2Lp As Integer = 0

                                        For Each aa1Str As String In AA1
                                            If aa2Lp <= aa2ub Then
                                                Dim aa2Str As String = AA2(aa2Lp)
                                                If aa1Str <> aa2Str Then
                                                    DiffStr &= aa1Str & " ... " & aa2Str & "-------"
                                                End If
                                            Else
                                                DiffStr &= aa1Str & " ... <not found>" & "-------"
                                            End If

                                            aa2Lp += 1
                                        Next

                                        ' The stored id is the current drawing's, so the modified
                                        ' group is cloned from the current drawing in its edited
                                        ' state.
                                        RetObjIDs.Add(getObjectIDByHandle(dbCurr, Hex(elementId.Handle.Value)))
                                        RetStrings.Add(DiffStr)

                                    End If
                                End If

                            End If

                        End If

                    End If


                End If

                ' Counts each original id visited, compared or not, so the progress figure is the
                ' number of entities walked.
                LoopCount += 1
                If LoopCount Mod LoopOutput = 0 Then _
                    AcSendMessage(vbCr & LoopCount.ToString, False, False, True)

            Next


            AcSendMessage(vbCr & LoopCount.ToString, False, False, True)


        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error", "TORTERIO.DorsaTra.getErasedEnts", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End Try

        'Result-Strings
        RetMessages = RetStrings

        Return RetObjIDs

    End Function


    ''' <summary>
    ''' 3rd step: loops thru modelspace of current file and check for modified objects.
    ''' Looks up for New elements in current modelspace from loop 1 and tries to find the original.
    ''' Creates in specific cases a new element based on the original ones for the diff-db
    ''' </summary>
    ''' <param name="ModSpOrig">origin modelplace to look for data</param>
    ''' <param name="ModSpCurrent">current modelspace to look for objects</param>
    ''' <param name="OrigFileName">origin filename to access right objects</param>
    ''' <param name="RetMessages">output</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getErasedEnts(ByRef ModSpOrig As Teigha.DatabaseServices.BlockTableRecord, _
                                          ByRef ModSpCurrent As Teigha.DatabaseServices.BlockTableRecord, _
                                           ByVal OrigFileName As String, _
                                          ByRef RetMessages As Microsoft.VisualBasic.Collection) As ObjectIdCollection
        ' Reports each live original entity that has no carried-over partner. Either its handle is
        ' missing from the current drawing, or the current entity with that handle has no mark, or
        ' its mark holds another handle or file name.
        Dim RetVal As New ObjectIdCollection
        RetMessages = New Microsoft.VisualBasic.Collection
        Dim LoopCount As Integer
        Try
            LoopCount = 0
            Dim dbCurr As Teigha.DatabaseServices.Database = ModSpCurrent.Database
            Dim TrOrig As Teigha.DatabaseServices.Transaction = ModSpOrig.Database.TransactionManager.TopTransaction
            Dim TrCurrent As Teigha.DatabaseServices.Transaction = ModSpCurrent.Database.TransactionManager.TopTransaction

            'create a list of all valid entities in current dwg
            Dim ValIDStrColl As New Microsoft.VisualBasic.Collection
            For Each elementId As ObjectId In ModSpCurrent
                If elementId.IsValid AndAlso Not elementId.IsErased Then
                    Dim IDHx As String = Hex(elementId.Handle.Value).ToUpper
                    ValIDStrColl.Add(IDHx, IDHx)

                End If
            Next


            For Each elementId As ObjectId In ModSpOrig
                If elementId.IsValid AndAlso Not elementId.IsErased Then

                    Dim DoesExists As Boolean = False
                    Dim CouldBeNew As Boolean = False
                    Dim HStr As String = Hex(elementId.Handle.Value).ToUpper
                    ' Same handle lookup as in getModifiedEnts; CouldBeNew becomes True only when
                    ' the current entity's mark holds this handle and OrigFileName.
                    If ValIDStrColl.Contains(HStr) Then

                        DoesExists = True

                        'Get acad-entities
                        Dim entCurr As Teigha.DatabaseServices.DBObject = _
                            getObjectByHandle(TrCurrent, dbCurr, HStr, OpenMode.ForRead)
                        Dim RBuff As Teigha.DatabaseServices.ResultBuffer = readEntityMark(entCurr)

                        If Not RBuff Is Nothing Then
                            Dim MarkFileName As String = ""


                            If getMarkDetail1(RBuff, HStr, MarkFileName) Then

                                If Hex(elementId.Handle.Value).ToUpper = HStr.ToUpper _
                                    AndAlso MarkFileName.ToUpper = OrigFileName.ToUpper Then


                                    CouldBeNew = True

                                End If

                            End If

                        End If

                    Else
                        DoesExists = False


                    End If

                    If Not CouldBeNew Then
                        ' The type name is read from the original drawing, since the entity may no
                        ' longer exist in the current one. The id added is the original's, ready
                        ' to be cloned from OrigDB.
                        RetMessages.Add("&h" & Hex(elementId.Handle.Value) & ";" & _
                                        getEntityByObjectID(TrOrig, elementId, OpenMode.ForRead).GetType.ToString)
                        RetVal.Add(elementId)
                    End If


                End If

                LoopCount += 1
                If LoopCount Mod LoopOutput = 0 Then _
                    AcSendMessage(vbCr & LoopCount.ToString, False, False, True)

            Next


            AcSendMessage(vbCr & LoopCount.ToString, False, False, True)


        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error", "TORTERIO.DorsaTra.getErasedEnts", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End Try

        Return RetVal

    End Function


    ''' <summary>
    ''' checks if an ent is new meaning created bei TORTERIO or not
    ''' </summary>
    ''' <param name="TrAct">current tansaction</param>
    ''' <param name="ObjID">current object-id to check</param>
    ''' <param name="SourceDwgName">name of current dwg to test if a dedicated borrowed object etc.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function checkIfNewEnt(ByRef TrAct As Transaction, ByRef ObjID As ObjectId, ByVal SourceDwgName As String, ByRef RetEntName As String) As Boolean

        ' The result is also False when the object has no mark, when the mark has fewer than six
        ' items, or when reading throws, so getNewEnts reports all of these as new.
        Dim RetVal As Boolean = False

        Try

            Dim ent As DBObject = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)

            RetEntName = ent.GetType.ToString
            Dim RBuff As Teigha.DatabaseServices.ResultBuffer = readEntityMark(ent)

            If Not RBuff Is Nothing Then

                Dim Handle As String = ""
                Dim OrigFileName As String = ""

                If getMarkDetail1(RBuff, Handle, OrigFileName) Then

                    ' Both comparisons ignore case; a mark holding "PLAN.DWG" still matches a
                    ' source name of "plan.dwg".
                    RetVal = Hex(ObjID.Handle.Value).ToUpper = Handle.ToUpper _
                        AndAlso OrigFileName.ToUpper = SourceDwgName.ToUpper
                End If

            End If

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error", "TORTERIO.DorsaTra.checkIfNewEnt", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' trys to find the original Dwg name for all changed and erased elements
    ''' </summary>
    ''' <param name="AcadDocDB">current dwg to check</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getOrigDwgName(ByRef AcadDocDB As Teigha.DatabaseServices.Database) As String

        ' Returns "" when the database is Nothing, when no entity carries a readable mark, or when
        ' an error occurs.
        Dim RetVal As String = ""

        Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing

        If Not AcadDocDB Is Nothing Then
            Try
                TrAct = AcadDocDB.TransactionManager.StartTransaction()

                Dim Modelspace As BlockTableRecord = _
                    getModelSpace(TrAct, AcadDocDB, OpenMode.ForRead)

                For Each elementId As ObjectId In Modelspace

                    Dim entOrig As Teigha.DatabaseServices.DBObject = _
                        getObjectByObjectID(TrAct, elementId, OpenMode.ForRead)


                    Dim RBuff As Teigha.DatabaseServices.ResultBuffer = readEntityMark(entOrig)

                    If Not RBuff Is Nothing Then

                        Dim OrigHandStr As String = ""
                        Dim OrigFNSt As String = ""

                        ' The file name from the first entity with a readable mark is returned,
                        ' and the loop stops there.
                        If getMarkDetail1(RBuff, OrigHandStr, OrigFNSt) Then
                            RetVal = OrigFNSt
                            Exit For
                        End If

                    End If

                Next


            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown rror reading modelspace (" & AcadDocDB.Filename & ")", _
                                                 "TORTERIO.DorsaTra.getOrigDwgName", _
                                                 ex, _
                                                 TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, _
                                                 False, _
                                                 Nothing)
            Finally
                If Not TrAct Is Nothing Then
                    ' The transaction is disposed without a commit, because nothing was changed.
                    TrAct.Dispose()
                    TrAct = Nothing
                End If
            End Try

        End If

        Return RetVal

    End Function


    ''' <summary>
    ''' markes all entites in ModelSpace with TORTERIO marks
    ''' </summary>
    ''' <param name="AcadDocDB">database to work with</param>
    ''' <param name="OptionalString">optional string</param>
    ''' <returns>boolean for success</returns>
    ''' <remarks></remarks>
    Public Shared Function markEntitiesMS(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByVal OptionalString As String) As Boolean

        ' Marking is all or nothing: every entity is written in one transaction, which is
        ' committed only if each mark succeeds.
        Dim RetVal As Boolean = True

        Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing

        Try
            TrAct = AcadDocDB.TransactionManager.StartTransaction()

            'first register the EEDAppName
            If regEEDAppName(TrAct, AcadDocDB) Then

                ' The strings are built once and shared by every entity, so all marks of one run
                ' carry the same file name, update time and computer name.
                Dim EEDStrings As String() = _
                    getEEDGlobals(AcadDocDB, OptionalString)

                Dim Modelspace As BlockTableRecord = _
                    TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDocDB, OpenMode.ForRead)


                'second mark all entities in modelspace
                Dim ModSpEnts As System.Collections.IEnumerator = _
                    Modelspace.GetEnumerator

                Dim EntCount As Integer = 0

                While ModSpEnts.MoveNext

                    Dim elementId As ObjectId = _
                        CType(ModSpEnts.Current, ObjectId)

                    ' Each entity is opened for write, although model space itself is open only
                    ' for read, because only the entities' XData changes.
                    Dim ent As DBObject = _
                        TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, elementId, OpenMode.ForWrite)

                    ' On the first failure the loop stops and RetVal False prevents the commit, so
                    ' disposing TrAct discards every mark already set in this run.
                    If Not setEntityMark(TrAct, ent, EEDStrings) Then
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Error marking Element for DorsaTra", "TORTERIO.DorsaTra.markEntitiesMS", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                        RetVal = False
                        Exit While
                    End If


                    EntCount += 1

                    If EntCount Mod LoopOutput = 0 Then _
                        AcSendMessage(vbCr & EntCount.ToString, False, False, True)

                End While
                AcSendMessage(vbCr & EntCount.ToString, False, False, True)

                If RetVal Then
                    'if everthing worked, commit transaction, else dispose
                    TrAct.Commit()

                End If
            Else
                RetVal = False
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("unknown Error", _
                                             "TORTERIO.DorsaTra.markEntitiesMS", _
                                             ex, _
                                             TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, _
                                             False, _
                                             Nothing)
            RetVal = False

        Finally
            If Not TrAct Is Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
        End Try

        Return RetVal

    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' sets the Ishmark for the object
    ''' </summary>
    ''' <param name="TrAct">current transaction to work in</param>
    ''' <param name="DBObj">current db-obj to add the mark</param>
    ''' <returns>if setting the mark was successful</returns>
    ''' <remarks></remarks>
    Private Shared Function setEntityMark(ByRef TrAct As Teigha.DatabaseServices.Transaction, _
                                          ByRef DBObj As Teigha.DatabaseServices.DBObject, _
                                          ByVal AddStrings As String()) As Boolean

        ' The XData layout is fixed: item 0 is the application name, item 1 the value 1, item 2
        ' the handle as hex text, and items 3 onward the strings from getEEDGlobals.
        ' getMarkDetail1 reads items 2 and 5 by position, so this order must not change.
        Dim retVal As Boolean = False

        Try

            'set fixed start-string with version
            Dim rb As New Teigha.DatabaseServices.ResultBuffer
            rb.Add(New Teigha.DatabaseServices.TypedValue(1001, EEDAppName))
            'Added to be able to return as string
            rb.Add(New Teigha.DatabaseServices.TypedValue(1070, 1))

            ' Stores the entity's own handle so that a later reader can tell whether the entity
            ' still has the handle it was marked with; handle value 42 is written as "2A".
            rb.Add(New Teigha.DatabaseServices.TypedValue(1005, Hex(DBObj.Handle.Value)))
            If Not AddStrings Is Nothing AndAlso Not AddStrings.GetUpperBound(0) < 0 Then
                For Each fStr As String In AddStrings
                    rb.Add(New Teigha.DatabaseServices.TypedValue(1000, fStr))
                Next

            End If

            ' Assigning XData replaces whatever this application had stored on the object before,
            ' so marking a drawing again overwrites the earlier handle and file name.
            DBObj.XData = rb
            rb = Nothing

            retVal = True

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("OOCObjectData (GeomInfo) could not be saved to entity", "TORTERIO.DorsaTra.markEntity", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End Try

        Return retVal

    End Function


    ''' <summary>
    ''' reads the entity-mark
    ''' </summary>
    ''' <param name="DBObj">dbmodject to get the mark</param>
    ''' <returns>result buff. or nothing</returns>
    ''' <remarks></remarks>
    Private Shared Function readEntityMark(ByRef DBObj As Teigha.DatabaseServices.DBObject) As Teigha.DatabaseServices.ResultBuffer
        ' Returns Nothing for a Nothing object, for an object with no XData at all, and for one
        ' whose XData belongs only to other applications.
        Dim RetVal As Teigha.DatabaseServices.ResultBuffer = Nothing

        If Not DBObj Is Nothing AndAlso Not DBObj.XData Is Nothing Then

            Dim rBuff As Teigha.DatabaseServices.ResultBuffer = _
                DBObj.GetXDataForApplication(DorsaTra.EEDAppName)

            If Not rBuff Is Nothing Then
                RetVal = rBuff
            End If

        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' regular EEDAppName
    ''' </summary>
    ''' <param name="TrAct">current transaction to work in</param>
    ''' <param name="AcadDocDB">current dwg-db to process</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function regEEDAppName(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef AcadDocDB As Teigha.DatabaseServices.Database) As Boolean
        ' Succeeds both when the name is newly added and when it already exists; only an exception
        ' gives False.
        Dim RetVal As Boolean = False

        Try
            Dim acRegAppTbl As RegAppTable = TrAct.GetObject(AcadDocDB.RegAppTableId, OpenMode.ForWrite, False)

            If Not acRegAppTbl.Has(EEDAppName) Then
                Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                acRegAppTblRec.Name = EEDAppName
                acRegAppTbl.Add(acRegAppTblRec)
                ' The new record is registered with the transaction, so it is written on commit
                ' and dropped on abort, together with the marks.
                TrAct.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                RetVal = True

            Else
                RetVal = True

            End If

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("unknown Error", _
                                            "TORTERIO.DorsaTra.regEEDAppName", _
                                            ex, _
                                            TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, _
                                            False, _
                                            Nothing)
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' returns the string array for EED globals
    ''' </summary>
    ''' <param name="AcadDocDB">actual dwg</param>
    ''' <param name="OptionalString">optional string</param>
    ''' <returns>array of strings to attach to xdata</returns>
    ''' <remarks></remarks>
    Private Shared Function getEEDGlobals( _
                                ByRef AcadDocDB As Teigha.DatabaseServices.Database, _
                                ByVal OptionalString As String) As String()

        ' Order matters: entry 2, "00" plus the separator plus the file name, becomes XData item
        ' 5, the item getMarkDetail1 reads the file name from.
        Dim retVal(5) As String

        retVal(0) = EEDSyntaxVersion
        retVal(1) = EEDFieldNameSep
        retVal(2) = "00" & EEDFieldNameSep & AcadDocDB.Filename
        retVal(3) = EEDFieldNameSep
        ' The drawing's last-update time is stored as an OLE Automation date number in text form.
        retVal(4) = "01" & EEDFieldNameSep & AcadDocDB.Tduupdate.ToOADate.ToString
        retVal(5) = "02" & EEDFieldNameSep & My.Computer.Name


        ' A non-empty optional string is appended as a seventh entry with code "99"; Nothing or ""
        ' adds nothing.
        If Not OptionalString Is Nothing AndAlso OptionalString.Length > 0 Then
            ReDim Preserve retVal(retVal.GetUpperBound(0) + 1)
            retVal(retVal.GetUpperBound(0)) = "99" & EEDFieldNameSep & OptionalString

        End If

        Return retVal

    End Function

    ''' <summary>
    ''' gets the start-mark detail 1 = handle and original drawing-name
    ''' </summary>
    ''' <param name="RB">result-array to check</param>
    ''' <param name="RetHandle">rturn of handle as hex</param>
    ''' <param name="RetOrigDwgName">return of original dwg-name</param>
    ''' <returns>succsess as boolean</returns>
    ''' <remarks></remarks>
    Private Shared Function getMarkDetail1( _
                ByRef RB As Teigha.DatabaseServices.ResultBuffer, _
                ByRef RetHandle As String, _
                ByRef RetOrigDwgName As String) As Boolean

        ' Both outputs are cleared first, so callers get "" whenever the buffer is Nothing or too
        ' short.
        Dim RetVal As Boolean = False

        RetHandle = ""
        RetOrigDwgName = ""

        If Not RB Is Nothing Then

            Dim RBArr As Teigha.DatabaseServices.TypedValue() = RB.AsArray

            ' At least six items are required, because item 5 holds the file name.
            If Not RBArr.GetUpperBound(0) < 5 Then
                RetHandle = RBArr(2).Value.ToString
                ' Mid counts from 1, so starting at position 6 skips the five characters "00|||";
                ' for "00|||plan.dwg" the result is "plan.dwg".
                RetOrigDwgName = Mid(RBArr(5).Value.ToString, 6)
                RetVal = True
            End If

        End If

        Return RetVal

    End Function

#End Region


#Region "Classes"

    Partial Private Class TORTERIODwgCompEnt

#Region "Private Properties"

        ''' <summary>
        ''' One entity's properties as TORTERIODwgCompProp items. Its text forms are what
        ''' getModifiedEnts compares.
        ''' </summary>
        Private pObjID As ObjectId


        ''' <summary>
        ''' pObjType supplies the type name that starts every output line after the handle.
        ''' </summary>
        Private pObjType As System.Type
        Private pPropColl As Microsoft.VisualBasic.Collection


#End Region

#Region " Public poperties"

        ''' <summary>
        ''' Uses the same "&amp;h" hex form as the report lines of getNewEnts and getErasedEnts.
        ''' </summary>
        Public ReadOnly Property EntHandle As String
            Get
                Return "&h" & Hex(pObjID.Handle.Value).ToUpper
            End Get
        End Property

        Public ReadOnly Property EntTypeStr As String
            Get
                Return pObjType.ToString
            End Get
        End Property

        Public ReadOnly Property EntProps As Microsoft.VisualBasic.Collection
            Get
                Return pPropColl
            End Get
        End Property

#End Region

#Region "Public Functions"

        'returns a string of all property-strings
        Public Function getOutStr(ByVal ParentHandle As String) As String

            ' Each property with a readable value gives one line, "handle;parent
            ' handle;type;name;type;value", ended by a line break. Sub-entities follow recursively
            ' with this entity's handle as their parent, and vertex lists are appended as text.
            Dim RetVal As String = ""

            If Not pPropColl Is Nothing AndAlso pPropColl.Count > 0 Then


                For Each iChgComp As TORTERIODwgCompProp In pPropColl

                    Dim ResStr As String = iChgComp.getOutStr
                    ' ResStr only tests for the unhandled marker; the appended line calls
                    ' getOutStr again for its text.
                    If ResStr.Length > 0 Then RetVal &= EntHandle & ";" & ParentHandle & ";" & EntTypeStr & ";" & iChgComp.getOutStr & vbCrLf

                    If iChgComp.hasSubEnts Then
                        For Each iEnt As TORTERIODwgCompEnt In iChgComp.SubEnts
                            RetVal &= iEnt.getOutStr(EntHandle)
                        Next
                    Else
                        If iChgComp.hasVertizes Then
                            RetVal &= iChgComp.Vertizes.ToString

                        End If
                    End If
                Next


            End If

            Return RetVal

        End Function

        ''' <summary>
        ''' Short form used by getModifiedEnts for comparison. Each line is
        ''' "handle;type;name;value", leaving out the parent handle and the property's type, so two
        ''' entities are compared on values only.
        ''' </summary>
        Public Function getOutStrShort(ByVal ParentHandle As String) As String

            Dim RetVal As String = ""

            If Not pPropColl Is Nothing AndAlso pPropColl.Count > 0 Then


                For Each iChgComp As TORTERIODwgCompProp In pPropColl

                    Dim ResStr As String = iChgComp.getOutStr
                    ' The type name loses the "Autodesk.AutoCAD.DatabaseServices." prefix when it
                    ' carries one; a layer property of handle 2A gives a line such as
                    ' "&h2A;<type>;Layer;0".
                    If ResStr.Length > 0 Then RetVal &= EntHandle & ";" & Replace(EntTypeStr, "Autodesk.AutoCAD.DatabaseServices.", "") & ";" & iChgComp.getOutStrShort & vbCrLf

                    If iChgComp.hasSubEnts Then
                        For Each iEnt As TORTERIODwgCompEnt In iChgComp.SubEnts
                            RetVal &= iEnt.getOutStrShort(EntHandle)
                        Next
                    Else
                        If iChgComp.hasVertizes Then
                            RetVal &= iChgComp.Vertizes.ToString

                        End If
                    End If
                Next


            End If

            Return RetVal

        End Function


#End Region


    End Class


    ''' <summary>
    ''' Holds one property of an entity as text, so that two entities can be compared through their
    ''' text forms. The vertex constructor stores a point list; the reflection constructor stores
    ''' one property value it has read.
    ''' </summary>
    Private Class TORTERIODwgCompProp
        'Class that compres properties after getInfo was executed

#Region "Definitions"

        ''' <summary>
        ''' Names are wrapped in semicolons and searched as ";Name;", so only whole names match:
        ''' "LayerId" is excluded while "Layer" is still compared. The list holds mostly ids and
        ''' open-state or edit-state flags.
        ''' </summary>
        Private Const ExcludePropNames As String = ";BackgroundScaleFactor;BlockId;ClassID;CompoundObjectTransform;Database;Drawable;EntityColor;Id;IsCancelling;IsDisposed;IsErased;IsEraseStatusToggled;IsModified;IsModifiedGraphics;IsModifiedXData;IsNewObject;IsNotifyEnabled;IsNotifying;IsObjectIdsInFlux;IsPersistent;IsReadEnabled;IsReallyClosing;IsTransactionResident;IsUndoing;IsWriteEnabled;LayerId;LinetypeId;MaterialId;MaterialMapper;ObjectId;OwnerId;PlotStyleNameId;UndoFiler;UnmanagedObject;XData;"
        ''' <summary>
        ''' With this set to True, every non-null ObjectId is shown as the name of what it points
        ''' to, and every other reference value as its ToString text.
        ''' </summary>
        Private Const EvalSubObj_NameOnly As Boolean = True
        ''' <summary>
        ''' While this is False, a property that throws keeps the "...unhandeled..." marker and is
        ''' left out of both output forms.
        ''' </summary>
        Private Const OutputUnhandled As Boolean = False

#End Region

#Region "Private Properties"

        Private pParent As TORTERIODwgCompEnt = Nothing

        Private pSubEntColl As Microsoft.VisualBasic.Collection = Nothing
        Private pName As String = "" 'Name of property
        Private pValue As String = "" 'String-evaluation of property
        Private pType As System.Type = Nothing
        Private pIsClass As Boolean = True
        Private pIsPublic As Boolean = True
        Private pIsSealed As Boolean = True
        Private pIsVisible As Boolean = True
        Private pIsValueType As Boolean = False 'means, value-filed is used for compare
        Private pIsVertizes As Boolean = False 'Get property for all Vertizes from 3dPoint or 2dPoint collection sub- and curve-entities...
        ''' <summary>
        ''' Set only by the vertex constructor; hasVertizes and Vertizes expose it to the entity's
        ''' output methods.
        ''' </summary>
        Private pVertizes As Teigha.Geometry.Point3dCollection = Nothing

#End Region


#Region "Constructors / Instantiators"


        ''' <summary>
        ''' Builds the vertex entry of an entity, with the name "Vertizes", the points as text, and
        ''' the point list itself kept for output.
        ''' </summary>
        Public Sub New(ByRef ParentEnt As TORTERIODwgCompEnt, _
                       ByRef TrAct As Transaction, _
                       ByRef DBObj As DBObject, _
                       ByRef CurveStretchPnts As Teigha.Geometry.Point3dCollection)

            'Create Vertizes-Data

            pParent = ParentEnt


            'set vertizes
            pIsSealed = True
            ' pValue becomes "(", then each point's text with no separator, then ")". Two point
            ' lists therefore give equal text only when they hold the same points in the same
            ' order.
            pIsVertizes = True

            pName = "Vertizes"
            pType = CurveStretchPnts.GetType
            pVertizes = CurveStretchPnts

            pValue = "("
            If Not CurveStretchPnts Is Nothing Then
                For Each pnt As Teigha.Geometry.Point3d In CurveStretchPnts

                    pValue &= pnt.ToString
                Next
            End If
            pValue &= ")"

        End Sub

        ''' <summary>
        ''' Reads one property of DBObj and renders its value as text: value types and strings by
        ''' value, objects by name only, ids by the name of the object they point to. Excluded
        ''' names and values that can't be read get the "...unhandeled..." marker.
        ''' </summary>
        Public Sub New(ByRef ParentEnt As TORTERIODwgCompEnt, _
                       ByRef TrAct As Transaction, _
                       ByRef DBObj As DBObject, _
                       ByRef PropInf As System.Reflection.PropertyInfo, _
                       ByVal EvalSubEnts As Boolean)

            ' pValue starts as the marker, so excluded names keep it, and getOutStr and
            ' getOutStrShort return "" for them.
            pParent = ParentEnt

            pName = PropInf.Name
            pType = PropInf.PropertyType
            pIsClass = pType.IsClass
            pIsPublic = pType.IsPublic
            pIsSealed = pType.IsSealed
            pIsVisible = pType.IsVisible
            ' Strings are treated as value types here, so their text is compared directly.
            pIsValueType = pType.IsValueType OrElse pType Is GetType(String)

            pValue = "...unhandeled..."
            ' InStr returns 0 when the wrapped name is absent, so only properties outside the list
            ' are read.
            If InStr(ExcludePropNames, ";" & pName & ";") = 0 Then
                Try
                    Dim PropVal As Object = PropInf.GetValue(DBObj, Nothing)

                    ' A Nothing value and a null id both give "", which still produces an output
                    ' line "Name;" rather than dropping the property.
                    If PropVal Is Nothing Then
                        pValue = ""
                    ElseIf TypeOf PropVal Is ObjectId Then
                        Dim SubID As ObjectId = CType(PropVal, ObjectId)
                        If SubID.IsNull Then
                            pValue = ""
                        ElseIf EvalSubObj_NameOnly OrElse Not EvalSubEnts Then
                            ' Ids differ between drawings, the name of the object they point to not.
                            Dim SubObj As DBObject = TrAct.GetObject(SubID, OpenMode.ForRead)
                            ' Symbol table records such as layers, linetypes or text styles are
                            ' shown by name, so both drawings produce the same text for them; any
                            ' other target gives only its type name.
                            If TypeOf SubObj Is SymbolTableRecord Then
                                pValue = CType(SubObj, SymbolTableRecord).Name
                            Else
                                pValue = SubObj.GetType.ToString
                            End If
                        Else
                            ' Reached only when EvalSubObj_NameOnly is False and EvalSubEnts is
                            ' True. The sub-entity's lines then follow this property, with this
                            ' entity's handle as their parent.
                            AddSubEnt(New TORTERIODwgCompEnt(TrAct, SubID, False))
                            pValue = ""
                        End If
                    ElseIf pIsValueType Then
                        pValue = PropVal.ToString
                    ElseIf EvalSubObj_NameOnly Then
                        pValue = PropVal.ToString
                    End If

                Catch ex As Exception
                    ' A property that throws for this object stays unhandled.
                    If OutputUnhandled Then pValue = "...unhandeled: " & ex.Message
                End Try
            End If

        End Sub


#End Region

#Region "Private Functions"

        ''' <summary>
        ''' adds a subent to list
        ''' </summary>
        ''' <param name="DwgCompEnt"></param>
        ''' <remarks></remarks>    
        Private Sub AddSubEnt(ByRef DwgCompEnt As TORTERIODwgCompEnt)

            ' The collection is created on first use, so hasSubEnts stays False until a sub-entity
            ' is added.
            If pSubEntColl Is Nothing Then pSubEntColl = New Microsoft.VisualBasic.Collection
            pSubEntColl.Add(DwgCompEnt)

        End Sub


#End Region

#Region "Properties"

        Public ReadOnly Property hasSubEnts As Boolean
            Get
                Return Not pSubEntColl Is Nothing AndAlso pSubEntColl.Count > 0
            End Get
        End Property

        Public ReadOnly Property SubEnts As Microsoft.VisualBasic.Collection

            Get
                Return pSubEntColl
            End Get
        End Property

        Public ReadOnly Property hasVertizes As Boolean
            Get
                Return Not pVertizes Is Nothing AndAlso pVertizes.Count > 0
            End Get
        End Property

        Public ReadOnly Property Vertizes As Teigha.Geometry.Point3dCollection
            Get
                Return pVertizes
            End Get
        End Property

#End Region

#Region "Functions"

        ''' <summary>
        ''' Full form "Name;Type;Value"; it returns "" for the marker text, which the entity uses to
        ''' skip the line.
        ''' </summary>
        Public Function getOutStr() As String

            Dim RetVal As String = ""

            ' Compares against the exact marker text; a value that carries an error message after
            ' "...unhandeled: " differs from it and would still be output.
            If pValue <> "...unhandeled..." Then
                RetVal = pName & pSep & pType.ToString & pSep & pValue
            End If

            Return RetVal

        End Function

        Public Function getOutStrShort() As String

            Dim RetVal As String = ""

            If pValue <> "...unhandeled..." Then
                ' Short form "Name;Value", for example "Layer;0", as used by the entity's
                ' getOutStrShort.
                RetVal = pName & pSep & pValue
            End If

            Return RetVal

        End Function

#End Region


    End Class


#End Region

End Class
