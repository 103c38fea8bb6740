Imports System.Text

Imports TORTERIO.TORTERIOTools


''' <summary>
''' Turns upside-down attributes and texts by 180° in two passes: a read pass sorts block names
''' by the config rules, then a write pass rotates according to the current view twist.
''' </summary>
Public Class TORTERIOAcadTextLesbar

    ''' <summary>
    ''' rotate (+180°) texts and texts in attributes of blocks, 
    ''' depending on blocknames and rotation types as read from config file
    ''' </summary>
    ''' <param name="CfgFullFileName">full filename of configfile</param>
    ''' <param name="SymbolicaVersion">for compatibility with Symbolica Versions</param>
    Public Shared Sub TextLesbar(ByVal CfgFullFileName As String, Optional ByVal SymbolicaVersion As Boolean = False, Optional ByVal includeTextObjects As Boolean = False)
        ' These lists hold upper-cased block table names. A name lands in at most one list
        ' because the rule loop stops at the first match. Names in none of them are handled as
        ' type 0.
        Dim RotTypeArr1 As New ArrayList
        Dim RotTypeArr2 As New ArrayList
        Dim RotTypeArr9 As New ArrayList
        Try
            'Parameterwerte + Zeileninhalte der Configfile einlesen
            Dim cfgColl As Collection = getCfgColl(CfgFullFileName)
            ' Nothing only for an empty file name or a missing file. A file that fails while
            ' being read still yields a collection, possibly partial or empty, and processing
            ' goes on with it.
            If cfgColl IsNot Nothing Then
                'Zeichnungsdatei lesen und vorhandene Blocknamen entsprechend der Liste sortieren
                Dim AcadDoc As Bricscad.ApplicationServices.Document = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
                'check if at least one item in collection
                If cfgColl.Count > 0 Then
                    ' This transaction only reads and is never committed. Disposing it in
                    ' Finally ends it without changes.
                    Dim DocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
                    Dim Tr As Teigha.DatabaseServices.Transaction = Nothing
                    Try
                        Try
                            'Anwendung sperren (Document lock)
                            DocLock = AcadDoc.LockDocument()

                            'Transaktion (read only) starten um items zu lesen
                            Tr = AcadDoc.Database.TransactionManager.StartTransaction()

                            Dim bt As Teigha.DatabaseServices.BlockTable = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(Tr, AcadDoc.Database.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead)
                            For Each itemId As Teigha.DatabaseServices.ObjectId In bt
                                Try
                                    Dim blo As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(Tr, itemId, Teigha.DatabaseServices.OpenMode.ForRead)
                                    ' Upper-cased because the lists are later searched with
                                    ' ArrayList.Contains, which compares case-sensitively
                                    ' against names upper-cased the same way in the write
                                    ' pass.
                                    Dim bloName As String = blo.Name.ToUpper
                                    'don't process layouts, proxy blocks, anonymous blocks and external references
                                    If Not blo.IsLayout AndAlso
                                        Not blo.IsAProxy AndAlso
                                        Not blo.IsAnonymous AndAlso
                                        Not blo.IsFromExternalReference AndAlso
                                        Not blo.IsFromOverlayReference Then
                                        'compare with filterdefinitions
                                        For Each bloItem As BlockItem In cfgColl
                                            ' Rules are tried in file order and the first match
                                            ' wins, so a wildcard rule placed before a specific
                                            ' name also decides for that name.
                                            If bloItem.NameEquals(bloName) Then
                                                Select Case bloItem.RotType
                                                    ' Type 0 and any unlisted number (e.g. 3) add
                                                    ' nothing here, which in the write pass means the
                                                    ' default box-center rotation, not "no change". Only
                                                    ' type 9 leaves a block's attributes untouched.
                                                    Case 0 'do nothing
                                                    Case 1
                                                        RotTypeArr1.Add(bloName)
                                                    Case 2
                                                        RotTypeArr2.Add(bloName)
                                                    Case 9
                                                        RotTypeArr9.Add(bloName)
                                                End Select
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    ' A failure on one block table record skips only that
                                    ' record. Debug.Print output appears only in debug builds.
                                    Debug.Print("ErrXXX")
                                    'Error by processing block item
                                    'skipp it
                                End Try
                            Next
                        Catch ex As Exception
                            ' After this error the lists stay as far as they were filled, and
                            ' the rotation pass below still runs.
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error accessing AutoCAD / Fehler bei Zugriff auf AutoCAD", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                        End Try
                    Finally
                        ' The transaction is disposed before the document lock is released.
                        If Tr IsNot Nothing Then
                            Tr.Dispose()
                            Tr = Nothing
                        End If
                        If DocLock IsNot Nothing Then
                            DocLock.Dispose()
                            DocLock = Nothing
                        End If
                    End Try
                End If

                ' Runs even with an empty rule collection. Then every qualifying block with
                ' attributes gets type 0.
                TextLesbarNET(AcadDoc, RotTypeArr1, RotTypeArr2, RotTypeArr9, SymbolicaVersion, includeTextObjects)

            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd(
                    "Error reading TextPlanReadable-ConfigFile / Fehler bei Einlesen der Konfigurationsdatei",
                    "TORTERIO.TORTERIOAcadTextLesbar.TextLesbar",
                    Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd(
                "Error starting TextPlanReadable / Fehler bei Start von TextLesbar",
                "TORTERIO.TORTERIOAcadTextLesbar.TextLesbar",
                ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' start Autolisp function textlesbar '(C:TxtLengt T)' after preparing lists
    ''' </summary>
    ''' <param name="AcadDoc"></param>
    ''' <param name="StrList_RotType1"></param>
    ''' <param name="StrList_RotType2"></param>
    ''' <param name="StrList_RotType9"></param>
    ''' <param name="SymbolicaVersion">for compatibility with Symbolica Versions</param>
    ''' <remarks></remarks>
    <Obsolete("replaced with new function TextLesbarNET, to make it working in BricsCAD too")>
    Private Shared Sub TextLesbarLSP(ByRef AcadDoc As Bricscad.ApplicationServices.Document,
                                     StrList_RotType1 As String, StrList_RotType2 As String, StrList_RotType9 As String,
                                     Optional ByVal SymbolicaVersion As Boolean = False)
        TORTERIOTools.TORTERIOMessaging.MessageAdd(
            "Function not supported for BricsCAD 'TextLesbarLSP'",
            "TORTERIO.TORTERIOAcadTextLesbar.TextLesbarLSP", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
    End Sub
    ''' <summary>
    ''' call TextLesbarNET function for each view, that is the attribute texts are rotated as read from
    ''' the view direction.
    ''' </summary>
    ''' <param name="AcadDoc"></param>
    ''' <param name="RotTypeArr1"></param>
    ''' <param name="RotTypeArr2"></param>
    ''' <param name="RotTypeArr9"></param>
    ''' <param name="SymbolicaVersion"></param>
    ''' <remarks></remarks>
    Private Shared Sub TextLesbarNET(ByRef AcadDoc As Bricscad.ApplicationServices.Document,
                                     ByRef RotTypeArr1 As ArrayList, ByRef RotTypeArr2 As ArrayList, ByRef RotTypeArr9 As ArrayList,
                                     Optional ByVal SymbolicaVersion As Boolean = False, Optional ByVal includeTextObjects As Boolean = False)
        ' Uses its own lock and write transaction, separate from the read pass. The view twist
        ' is added to each text angle in needsRotation, so "upside down" is judged relative to
        ' the current view. Changes are committed only when the model space pass returns True;
        ' otherwise disposing the transaction discards every rotation made so far.
        Dim DocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim Tr As Teigha.DatabaseServices.Transaction = Nothing
        Try
            Try
                'Anwendung sperren (Document lock)
                DocLock = AcadDoc.LockDocument()

                'Transaktion starten um items zu schreiben
                Tr = AcadDoc.Database.TransactionManager.StartTransaction()

                'Get view direction
                Dim ViewTwistADeg As Double = AcadDoc.Editor.GetCurrentView().ViewTwist
                'run through , get model ,
                If TextLesbarNET(AcadDoc.Database, Tr, ViewTwistADeg, RotTypeArr1, RotTypeArr2, RotTypeArr9, SymbolicaVersion, includeTextObjects) Then
                    'commit the transaction
                    Tr.Commit()
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unkown Error/unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            End Try
        Finally
            If Tr IsNot Nothing Then
                Tr.Dispose()
                Tr = Nothing
            End If
            If DocLock IsNot Nothing Then
                DocLock.Dispose()
                DocLock = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' go through all items in model space and call selective functions
    ''' </summary>
    ''' <param name="AcadDocDB">current acad drawing database</param>
    ''' <param name="TrAct">current active transaction</param>
    ''' <param name="RotZeroDirectionRad">view direction to turn zero, special for BricsCAD</param>
    ''' <param name="RotTypeArr1"></param>
    ''' <param name="RotTypeArr2"></param>
    ''' <param name="RotTypeArr9"></param>
    ''' <param name="SymbolicaVersion">for compatibility with Symbolica Versions</param>
    Private Shared Function TextLesbarNET(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByVal RotZeroDirectionRad As Double,
                                          ByRef RotTypeArr1 As ArrayList, ByRef RotTypeArr2 As ArrayList, ByRef RotTypeArr9 As ArrayList,
                                          Optional ByVal SymbolicaVersion As Boolean = False, Optional ByVal includeTextObjects As Boolean = False) As Boolean
        ' Any handler's False, or the loop itself throwing, gives False, so the caller commits
        ' either every rotation or none.
        Dim RetVal As Boolean = True
        Try
            ' Only top-level entities of model space are visited. Paper space and entities
            ' nested inside block definitions are not.
            Dim blc As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDocDB, Teigha.DatabaseServices.OpenMode.ForRead)
            For Each objId As Teigha.DatabaseServices.ObjectId In blc
                If objId.IsValid AndAlso Not objId.IsErased Then
                    Select Case objId.ObjectClass.DxfName
                        Case "INSERT"
                            Dim blRef As Teigha.DatabaseServices.BlockReference = TrAct.GetObject(objId, Teigha.DatabaseServices.OpenMode.ForRead)
                            'check and handle attributes in block
                            If blRef.AttributeCollection IsNot Nothing AndAlso blRef.AttributeCollection.Count > 0 Then
                                ' The read pass exclusions are repeated because names missing
                                ' from all three lists fall to type 0. Without this check,
                                ' xref, anonymous, proxy and layout blocks would be rotated by
                                ' default.
                                Dim bdr As Teigha.DatabaseServices.BlockTableRecord = TrAct.GetObject(blRef.BlockTableRecord, Teigha.DatabaseServices.OpenMode.ForRead)
                                'do nothing to external reference blocks, layout blocks, anonymous blocks, proxy blocks
                                If bdr.IsLayout OrElse
                                   bdr.IsAProxy OrElse
                                   bdr.IsAnonymous OrElse
                                   bdr.IsFromExternalReference OrElse
                                   bdr.IsFromOverlayReference Then
                                Else
                                    Dim bloName As String = bdr.Name.ToUpper
                                    'cases selecting a special type rotation
                                    If RotTypeArr1.Contains(bloName) Then
                                        'rotation method 1:
                                        RetVal = TextLesbarNET_Type1(TrAct, blRef, RotZeroDirectionRad) AndAlso RetVal
                                    ElseIf RotTypeArr2.Contains(bloName) Then
                                        'rotation method 2:
                                        RetVal = TextLesbarNET_Type2(TrAct, blRef, RotZeroDirectionRad) AndAlso RetVal
                                    ElseIf RotTypeArr9.Contains(bloName) Then
                                        'rotation method 9:
                                        'skip, no change here
                                    Else
                                        'rotation method 0:
                                        RetVal = TextLesbarNET_Type0(TrAct, blRef, RotZeroDirectionRad) AndAlso RetVal
                                    End If
                                End If
                            End If
                        ' Plain TEXT and MTEXT are changed only when includeTextObjects is
                        ' set. The TextLesbarNET_TEXT overload is chosen by the declared type
                        ' of textObj.
                        Case "TEXT"
                            If includeTextObjects Then
                                Dim textObj As Teigha.DatabaseServices.DBText = TrAct.GetObject(objId, Teigha.DatabaseServices.OpenMode.ForRead)
                                RetVal = TextLesbarNET_TEXT(TrAct, textObj, RotZeroDirectionRad) AndAlso RetVal
                            End If
                        Case "MTEXT"
                            If includeTextObjects Then
                                Dim textObj As Teigha.DatabaseServices.MText = TrAct.GetObject(objId, Teigha.DatabaseServices.OpenMode.ForRead)
                                RetVal = TextLesbarNET_TEXT(TrAct, textObj, RotZeroDirectionRad) AndAlso RetVal
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unkown Error/unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' BoxCenter rotation for blocks
    ''' </summary>
    ''' <param name="TrAct"></param>
    ''' <param name="BlRef"></param>
    ''' <param name="RotZeroDirectionRad">view direction to turn zero, special for BricsCAD</param>
    Public Shared Function TextLesbarNET_Type0(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef BlRef As Teigha.DatabaseServices.BlockReference, ByVal RotZeroDirectionRad As Double) As Boolean
        ' Each upside-down attribute is turned about the center of its own extents, so it
        ' flips in place. Example: extents (10,20)-(30,24) give the pivot (20,22).
        Dim RetVal As Boolean = True
        Try
            'check and handle attributes in block
            If BlRef.AttributeCollection IsNot Nothing AndAlso BlRef.AttributeCollection.Count > 0 Then
                For Each itemid As Teigha.DatabaseServices.ObjectId In BlRef.AttributeCollection
                    If itemid.IsValid AndAlso Not itemid.IsErased Then
                        ' Opened for read and upgraded only when it actually gets rotated.
                        Dim entAtt As Teigha.DatabaseServices.AttributeReference = TrAct.GetObject(itemid, Teigha.DatabaseServices.OpenMode.ForRead)
                        'text rotation
                        If needsRotation((entAtt.Rotation), RotZeroDirectionRad) Then
                            'BoxCenter
                            'Calculate insets with Extend
                            If entAtt.IsMTextAttribute AndAlso entAtt.MTextAttribute.Text.Length > 0 Then
                                'AcDbMText Attributes
                                Dim bb As Teigha.DatabaseServices.Extents3d = entAtt.GeometricExtents
                                ' Z is set to 0; the axis runs along Z, so only the pivot's X
                                ' and Y matter.
                                Dim basePt As New Teigha.Geometry.Point3d(
                                    (bb.MinPoint.X + bb.MaxPoint.X) / 2.0R, (bb.MinPoint.Y + bb.MaxPoint.Y) / 2.0R, 0)
                                'rotate
                                entAtt.UpgradeOpen()
                                ' A half turn about a Z-parallel axis adds π to the angle,
                                ' which moves the text out of the band tested in
                                ' needsRotation.
                                entAtt.TransformBy(Teigha.Geometry.Matrix3d.Rotation(Math.PI, Teigha.Geometry.Vector3d.ZAxis, basePt))
                            ElseIf entAtt.TextString.Length > 0 Then
                                'AcDbText Attributes
                                Dim bb As Teigha.DatabaseServices.Extents3d = entAtt.GeometricExtents
                                ' Attributes with empty text are never rotated, even when
                                ' upside down.
                                Dim basePt As New Teigha.Geometry.Point3d(
                                    (bb.MinPoint.X + bb.MaxPoint.X) / 2.0R, (bb.MinPoint.Y + bb.MaxPoint.Y) / 2.0R, 0)
                                'rotate
                                entAtt.UpgradeOpen()
                                entAtt.TransformBy(Teigha.Geometry.Matrix3d.Rotation(Math.PI, Teigha.Geometry.Vector3d.ZAxis, basePt))
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unkown Error/unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' rotation around the BlockReferencePoint
    ''' </summary>
    ''' <param name="TrAct"></param>
    ''' <param name="BlRef"></param>
    ''' <param name="RotZeroDirectionRad">view direction to turn zero, special for BricsCAD</param>
    Public Shared Function TextLesbarNET_Type1(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef BlRef As Teigha.DatabaseServices.BlockReference, ByVal RotZeroDirectionRad As Double) As Boolean
        Dim RetVal As Boolean = True
        Try
            'check and handle attributes in block
            If BlRef.AttributeCollection IsNot Nothing AndAlso BlRef.AttributeCollection.Count > 0 Then
                For Each itemid As Teigha.DatabaseServices.ObjectId In BlRef.AttributeCollection
                    If itemid.IsValid AndAlso Not itemid.IsErased Then
                        Dim entAtt As Teigha.DatabaseServices.AttributeReference = TrAct.GetObject(itemid, Teigha.DatabaseServices.OpenMode.ForRead)
                        'text rotation
                        If needsRotation((entAtt.Rotation), RotZeroDirectionRad) Then
                            'rotation around BlRefPoint
                            If entAtt.IsMTextAttribute AndAlso entAtt.MTextAttribute.Text.Length > 0 Then
                                'AcDbMText Attributes
                                'rotate
                                entAtt.UpgradeOpen()
                                ' The pivot is the insertion point, so the attribute both
                                ' flips and moves to the opposite side. An attribute 5 right
                                ' and 2 above the point ends up 5 left and 2 below it.
                                entAtt.TransformBy(Teigha.Geometry.Matrix3d.Rotation(Math.PI, Teigha.Geometry.Vector3d.ZAxis, BlRef.Position))
                            ElseIf entAtt.TextString.Length > 0 Then
                                'AcDbText Attributes
                                'rotate
                                entAtt.UpgradeOpen()
                                entAtt.TransformBy(Teigha.Geometry.Matrix3d.Rotation(Math.PI, Teigha.Geometry.Vector3d.ZAxis, BlRef.Position))
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unkown Error/unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' rotate the block itself 180 degree at the block insert point
    ''' </summary>
    ''' <param name="TrAct"></param>
    ''' <param name="BlRef"></param>
    ''' <param name="RotZeroDirectionRad">view direction to turn zero, special for BricsCAD</param>
    Public Shared Function TextLesbarNET_Type2(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef BlRef As Teigha.DatabaseServices.BlockReference, ByVal RotZeroDirectionRad As Double) As Boolean
        ' Rotates the whole block reference instead of single attributes, and only once even
        ' if several attributes are upside down.
        Dim RetVal As Boolean = True
        Try
            Dim needsChange As Boolean = False
            'check and handle attributes in block
            If BlRef.AttributeCollection IsNot Nothing AndAlso BlRef.AttributeCollection.Count > 0 Then
                For Each itemid As Teigha.DatabaseServices.ObjectId In BlRef.AttributeCollection
                    If itemid.IsValid AndAlso Not itemid.IsErased Then
                        Dim entAtt As Teigha.DatabaseServices.AttributeReference = TrAct.GetObject(itemid, Teigha.DatabaseServices.OpenMode.ForRead)
                        'text rotation
                        If needsRotation((entAtt.Rotation), RotZeroDirectionRad) Then needsChange = True
                    End If
                    ' Stops the scan at the first upside-down attribute, since one is enough
                    ' to turn the block.
                    If needsChange Then Exit For
                Next
            End If
            ' The angle passed on is not wrapped into 0..2π: a block at 3.5 rad is given about
            ' 6.64 rad.
            If needsChange Then
                ' BlRef normally arrives open for read from the model space pass. It is
                ' upgraded only when a change follows.
                If Not BlRef.IsWriteEnabled Then BlRef.UpgradeOpen()
                ' for block insert 180 degree will be added to actual rotation
                TORTERIOAcadConn.TORTERIOAcTools.BlockRefRotation(TrAct, BlRef, BlRef.Rotation + Math.PI)
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unkown Error/unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Same box-center flip as type 0, for single-line text. The IsWriteEnabled check allows
    ''' callers to pass an object already open for write.
    ''' </summary>
    Public Shared Function TextLesbarNET_TEXT(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef TextObj As Teigha.DatabaseServices.DBText, ByVal RotZeroDirectionRad As Double) As Boolean
        Dim RetVal As Boolean = True
        Try
            'AcDbText
            If TextObj.TextString.Length > 0 Then
                ' The parentheses pass a copy of Rotation to the ByRef parameter.
                Dim needsChange As Boolean = needsRotation((TextObj.Rotation), RotZeroDirectionRad)
                If needsChange Then
                    Dim bb As Teigha.DatabaseServices.Extents3d = TextObj.GeometricExtents
                    Dim basePt As New Teigha.Geometry.Point3d(
                        (bb.MinPoint.X + bb.MaxPoint.X) / 2.0R, (bb.MinPoint.Y + bb.MaxPoint.Y) / 2.0R, 0)
                    If Not TextObj.IsWriteEnabled Then TextObj.UpgradeOpen()
                    TextObj.TransformBy(Teigha.Geometry.Matrix3d.Rotation(Math.PI, Teigha.Geometry.Vector3d.ZAxis, basePt))
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unkown Error/unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' MText counterpart. Emptiness is judged by Text rather than Contents.
    ''' </summary>
    Public Shared Function TextLesbarNET_TEXT(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef TextObj As Teigha.DatabaseServices.MText, ByVal RotZeroDirectionRad As Double) As Boolean
        Dim RetVal As Boolean = True
        Try
            'AcDbMtext
            If TextObj.Text.Length > 0 Then
                Dim needsChange As Boolean = needsRotation((TextObj.Rotation), RotZeroDirectionRad)
                If needsChange Then
                    Dim bb As Teigha.DatabaseServices.Extents3d = TextObj.GeometricExtents
                    Dim basePt As New Teigha.Geometry.Point3d(
                        (bb.MinPoint.X + bb.MaxPoint.X) / 2.0R, (bb.MinPoint.Y + bb.MaxPoint.Y) / 2.0R, 0)
                    If Not TextObj.IsWriteEnabled Then TextObj.UpgradeOpen()
                    TextObj.TransformBy(Teigha.Geometry.Matrix3d.Rotation(Math.PI, Teigha.Geometry.Vector3d.ZAxis, basePt))
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unkown Error/unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' check, if rotation of text is within area 90-270°
    ''' </summary>
    ''' <param name="AttRotRad"></param>
    ''' <returns></returns>
    Private Shared Function needsRotation(ByRef AttRotRad As Double, ByVal RotZeroDirectionRad As Double) As Boolean
        ' Text angle plus view twist, in radians. The loops bring it into [-2π, 2π]. The test
        ' then accepts (π/2, 3π/2] and [-3π/2, -π/2), the same 90°-270° band seen from both
        ' signs. Examples: 3.0 rad gives True. 5.0 rad (above 3π/2) gives False, as does
        ' exactly π/2, while exactly 3π/2 gives True.
        Dim RetVal As Boolean = False
        'Autocad- / View-twist
        Dim angle As Double = AttRotRad + RotZeroDirectionRad
        'fit into +/-360°
        While angle > 2 * Math.PI
            angle -= 2 * Math.PI
        End While
        While angle < -2 * Math.PI
            angle += 2 * Math.PI
        End While
        'Check for rotation of text
        If angle >= -4.71238898038469 AndAlso angle <= 4.71238898038469 AndAlso (angle < -1.5707963267948966 OrElse angle > 1.5707963267948966) Then
            RetVal = True
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Read configfile and return Collection with content
    ''' </summary>
    ''' <param name="CfgFullFileName">full filename of configfile</param>
    ''' <returns></returns>
    Private Shared Function getCfgColl(ByRef CfgFullFileName As String) As Collection
        ' Returns Nothing for an empty name or a missing file. Once reading starts the
        ' collection exists, so a read error returns what was collected so far. A file name of
        ' Nothing throws on Length to the caller.
        Dim RetVal As Collection = Nothing
        If CfgFullFileName.Length > 0 Then
            If My.Computer.FileSystem.FileExists(CfgFullFileName) Then
                Try
                    'Zeileninhalte der Configfile einlesen
                    RetVal = New Collection
                    ' Decoded in the system's code page (or as its byte order mark says), so
                    ' umlauts in block names stay letters.
                    Dim CfgFileContent As String = My.Computer.FileSystem.ReadAllText(CfgFullFileName, System.Text.Encoding.Default)
                    ' Lines are split on CR LF or LF.
                    Dim CfgFileLines() As String = Split(CfgFileContent.Replace(vbCrLf, vbLf), vbLf)
                    For Each CfgLine As String In CfgFileLines
                        ' After trimming, empty lines and lines starting with ";" are skipped
                        ' without a message. Every other line becomes a rule.
                        Dim LineContents As String = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(CfgLine, 0, "'").Trim
                        'leere Eintragungen überspringen
                        If LineContents.Length <= 0 Then
                            'leere Eintragung ist OK - keine Warnung in MsgBox
                        Else
                            'Eintragungen überspringen, die mit Marker ";" beginnen
                            If LineContents.StartsWith(";") Then
                                ' Eintragungen mit Marker ";" am Anfang sind OK - keine Warnung in MsgBox
                            Else
                                'Zeilen mit ";" splitten
                                RetVal.Add(New BlockItem(LineContents))
                            End If
                        End If
                    Next
                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd(
                        "Error reading ConfigFile / Fehler bei Einlesen der Konfigurationsdatei ('" & CfgFullFileName & "')",
                        "TORTERIO.TORTERIOAcadTextLesbar.getCfgColl", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End Try
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd(
                    "ConfigFile does not exist / Konfigurationsdatei existiert nicht ('" & CfgFullFileName & "')",
                    "TORTERIO.TORTERIOAcadTextLesbar.getCfgColl", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            End If
        Else
            TORTERIOTools.TORTERIOMessaging.MessageAdd(
                "ConfigFile not defined / Konfigurationsdatei nicht definiert",
                "TORTERIO.TORTERIOAcadTextLesbar.getCfgColl", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' helper class to handle items with filters and wildchars
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class BlockItem

        ''' <summary>
        ''' (maybe abbreviated) filtername, may contain * and ? as wild chars
        ''' </summary>
        ''' <remarks></remarks>
        Private pBlockNameFilter As String = ""

        ''' <summary>
        ''' true, if the filter contains wildchars
        ''' </summary>
        ''' <remarks></remarks>
        Private pFilterIncludesWildchars As Boolean = False

        ''' <summary>
        ''' Rotation type from the line's second field; stays 0 when that field is absent.
        ''' </summary>
        Friend RotType As Integer = 0

        ''' <summary>
        ''' set up object fields with line data
        ''' </summary>
        ''' <param name="LineStr">read line: 'blockfilter;rttype'</param>
        ''' <remarks>filtername is converted to uppercase</remarks>
        Friend Sub New(ByRef LineStr As String)
            'Splitteil separiert mit ";"
            Dim partArr() As String = LineStr.ToUpper.Split(";"c)
            ' Part 0 is the filter; anything after a second ";" is ignored.
            pBlockNameFilter = partArr(0).Trim
            '-----------------------------------------------
            'kein Splitteil vorhanden
            'Splitteil RotationType
            If partArr.GetUpperBound(0) < 1 Then
                'keine Angabe
            Else
                ' Val reads the leading number and ignores the rest: "2x" gives 2, and "x" or
                ' "" gives 0. CInt rounds halves to even, so both "1.5" and "2.5" give 2.
                RotType = CInt(Val(partArr(1).Trim))
            End If
            '-----------------------------------------------
            'work up the name
            'check, if wildchars are used
            If pBlockNameFilter.IndexOfAny(New Char() {"*"c, "?"c}) < 0 Then
            Else
                ' Only * and ? switch to Like. A filter with # or [ ] but neither * nor ? is
                ' compared literally, while in a filter that uses Like, # matches one digit
                ' and [ ] one character from a set.
                pFilterIncludesWildchars = True
            End If

        End Sub

        ''' <summary>
        ''' compare two names, wildchars are allowed
        ''' </summary>
        ''' <param name="BlName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function NameEquals(ByVal BlName As String) As Boolean
            Dim RetVal As Boolean = False
            'check, if wildchars are used
            If pFilterIncludesWildchars Then
                ' Both sides are upper-case, so matching ignores case: "PUMP*" matches
                ' "pump_01".
                If BlName.ToUpper Like pBlockNameFilter Then RetVal = True
            Else
                If BlName.ToUpper = pBlockNameFilter Then RetVal = True
            End If
            Return RetVal
        End Function

    End Class

End Class
