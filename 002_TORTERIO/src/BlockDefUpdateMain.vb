' Redefines blocks in an open drawing from same-named .dwg files found under a configured
' directory, then brings each reference of a redefined block in line with the new attribute
' definitions. doUpdate drives the sequence: it finds the document by file name and gets the
' name-to-file list. It then locks the document, starts one transaction, lets insertNewBlockDefs
' redefine the matching blocks through COM, and runs updateBlockRefAttributes per redefined block
' before committing. The file list stays in a shared field until myFinalize clears it, so all
' drawings in one command run share one directory scan.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common

Public Class BlockDefUpdateMain

  ''' <summary>
  ''' Cached result of getBlockPositions: key is the uppercase block name, value the full path of
  ''' its .dwg file; Nothing means not yet read.
  ''' </summary>
  Private Shared pBlockPositions As Collection = Nothing

  ''' <summary>
  ''' Returns True only when at least one block was redefined and every redefined block's definition
  ''' was found afterwards; the transaction and lock are disposed in Finally, and disposing a
  ''' transaction that was not committed discards its changes.
  ''' </summary>
  Friend Shared Function doUpdate(ByRef DwgFileName As String) As Boolean

    doUpdate = False
    Dim ReturnOK As Boolean
    Dim AcadDoc As Document = Nothing
    Dim DocLock As DocumentLock = Nothing
    Dim TrAct As Transaction = Nothing
    Try
      For Each myAcadDoc As Document In TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOLL
        If myAcadDoc.Database.Filename = DwgFileName Then
          AcadDoc = myAcadDoc
          Exit For
        End If
      Next
      If AcadDoc Is Nothing Then
        TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting DWG (Name = '" & DwgFileName & "')", "TORTERIO.BlockDefUpdate.doUpdate")
      Else
        Dim BlockPositions As Collection
        BlockPositions = getBlockPositions(My.Settings.AppForm_BlockBaseDir, My.Settings.AppForm_BlockSubDirSearch)
        If BlockPositions IsNot Nothing AndAlso BlockPositions.Count > 0 Then
          ' Locking is needed because the command runs in session context; the transaction is
          ' started before the redefinition and committed only after all attribute edits.
          DocLock = AcadDoc.LockDocument
          TrAct = AcadDoc.TransactionManager.StartTransaction

          Dim InsertedBlockDefs As Collection
          InsertedBlockDefs = insertNewBlockDefs(AcadDoc, BlockPositions)

          If InsertedBlockDefs IsNot Nothing AndAlso InsertedBlockDefs.Count > 0 Then
            Dim RefsUpdateFailed As Boolean = False
            For Each currInsertedPos As String In InsertedBlockDefs
              ' Values of the returned collection are file paths, so the block name is derived
              ' again: Valve.dwg gives VALVE, the same key getBlockPositions uses.
              Dim currInsertedBlName = My.Computer.FileSystem.GetFileInfo(currInsertedPos).Name.ToUpper.Replace(".DWG", "")

              ' Becomes True as soon as one block's reference update fails.
              If Not updateBlockRefAttributes(AcadDoc, TrAct, currInsertedBlName) Then
                RefsUpdateFailed = True
              End If
            Next

            TrAct.Commit()


            ReturnOK = Not RefsUpdateFailed
          Else
            'Nothing to do.
          End If

        End If

      End If
    Catch ex As Exception
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error running BlockDefUpdate", "TORTERIO.BlockDefUpdate.doUpdate", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
    Finally
      If TrAct IsNot Nothing Then
        TrAct.Dispose()
        TrAct = Nothing
      End If
      If DocLock IsNot Nothing Then
        DocLock.Dispose()
        DocLock = Nothing
      End If
    End Try

    Return ReturnOK
  End Function

  ''' <summary>
  ''' Drops the cached file list so the next getBlockPositions call scans the directory again; the
  ''' command calls this once, after all drawings are done.
  ''' </summary>
  Friend Shared Sub myFinalize()

    If pBlockPositions IsNot Nothing Then
      pBlockPositions.Clear()
      pBlockPositions = Nothing
    End If

  End Sub

  '''<summary>
  '''Liefert eine Collection aller .dwg, die unterhalb eines Basisverzeichnises liegen (je nach Parameter inklusive untergeordneter Verzeichnisse).
  '''</summary>
  '''<param name="BaseDir"></param>
  '''<param name="SearchRecursive"></param>
  '''<returns>Collection (Key=FileName (without Extension), Value=FilePathName)</returns>
  '''<remarks>Sollte die Collection bereits besetzt sein, wird diese von der Funktion NICHT neu gelesen.</remarks>
  Private Shared Function getBlockPositions(ByVal BaseDir As String, ByVal SearchRecursive As Boolean) As Collection

    ' Only the first call after myFinalize scans; later calls return the cached collection even if
    ' BaseDir or SearchRecursive differ. A missing directory caches an empty collection, which
    ' makes doUpdate skip the drawing.
    If pBlockPositions Is Nothing Then
      pBlockPositions = New Collection
      If My.Computer.FileSystem.DirectoryExists(BaseDir) Then
        Dim SearchOption As FileIO.SearchOption = FileIO.SearchOption.SearchTopLevelOnly
        If SearchRecursive Then
          SearchOption = FileIO.SearchOption.SearchAllSubDirectories
        End If
        For Each currFile As String In My.Computer.FileSystem.GetFiles(BaseDir, SearchOption, "*.DWG")
          ' Key is the uppercase file name with .DWG removed, e.g. Valve.dwg becomes VALVE; when a
          ' recursive search finds the same name in two folders, the first file returned is kept.
          Dim blName As String = My.Computer.FileSystem.GetFileInfo(currFile).Name.ToUpper.Replace(".DWG", "")
          If Not pBlockPositions.Contains(blName) Then
            pBlockPositions.Add(currFile, blName)
          End If
        Next
      End If
    End If

    Return pBlockPositions

  End Function

  '''<summary>
  '''Fügt alle neu.als BlockDef im aktuellen Dokument ein.. Es muss im Vorhinein sichergestellt werden, dass kein Eintrag in den aktuellen BlockDef bereits vorhanden ist!
  '''</summary>
  '''<returns>Collection of inserted new Block Defs (Key = BlockName (uppercase), Value = FilePathName)</returns>
  Private Shared Function insertNewBlockDefs(ByRef AcadDoc As Document, _
                     ByRef BlockPositions As Collection) As Collection

    Dim ReturnCOL As New Collection

    '##### ACAD_SPECIFIC
    Dim acadDoc_COM = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)

    ' Walks the drawing's block table through COM, skipping layouts, external references and names
    ' starting with *, so only named blocks that have a same-named file are touched.
    For Each acadBlock_COM As AcadBlock In acadDoc_COM.Blocks
      If acadBlock_COM.IsLayout OrElse _
         acadBlock_COM.IsXRef OrElse _
         acadBlock_COM.Name.StartsWith("*") Then
        Continue For
      End If

      If BlockPositions.Contains(acadBlock_COM.Name.ToUpper) Then

        ' Insert units are read before inserting and written back afterwards, so the block keeps
        ' the units it had in this drawing.
        Dim BlockInsertUnits As AcInsertUnits = acadBlock_COM.Units

        '##### ACAD_SPECIFIC
        Dim insertPoint_COM(2) As Double

        Dim PositionFile As String = BlockPositions(acadBlock_COM.Name.ToUpper)
        ' The file is inserted at the origin with scale 1 and no rotation; the reference created
        ' here is deleted right after, so only the block definition brought in from the file
        ' remains.
        Dim newBlRef_COM As AcadBlockReference = acadDoc_COM.ModelSpace.InsertBlock(insertPoint_COM, PositionFile, 1.0, 1.0, 1.0, 0.0)

        If newBlRef_COM IsNot Nothing Then
          acadDoc_COM.Blocks.Item(acadBlock_COM.Name).Units = BlockInsertUnits
          newBlRef_COM.Delete()
          ' Only blocks whose insertion returned a reference are reported back, keyed by uppercase
          ' name with the file path as value; failures are logged and the loop continues.
          ReturnCOL.Add(PositionFile, acadBlock_COM.Name.ToUpper)
        Else
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Error inserting Block '" & PositionFile & "'", "TORTERIO.BlockDefUpdateMain.replaceBlockDefs")
        End If
      End If

    Next

    Return ReturnCOL

  End Function


  ''' <summary>
  ''' Returns True when the block definition was found, even if some references were moved to the
  ''' warning layer; returns False when the definition is missing or an exception occurs.
  ''' </summary>
  Private Shared Function updateBlockRefAttributes(ByRef AcadDoc As Document, _
                                                   ByRef TrAct As Transaction, _
                                                   ByVal BlockName As String) As Boolean

    Dim ReturnOK As Boolean = False
    Try
      'Find latest Blockdefinition
      Dim BlDefRec As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getBlockDef(TrAct, AcadDoc.Database, BlockName, OpenMode.ForRead)

      If BlDefRec IsNot Nothing AndAlso Not BlDefRec.IsErased Then
        ' The first argument False includes references nested inside other blocks, not only direct
        ' ones.
        Dim BlRefIDs As ObjectIdCollection = BlDefRec.GetBlockReferenceIds(False, True)

        If BlRefIDs IsNot Nothing AndAlso BlRefIDs.Count > 0 Then

          'Attf Attribute definitions in current Blockdefinition
          Dim BlDef_AttDefs As Collection = getAttDefs(TrAct, BlDefRec, OpenMode.ForRead)

          'Loop through all Inserts
          For Each blRefId As ObjectId In BlRefIDs
            If blRefId.IsValid AndAlso Not blRefId.IsErased Then
              'Get BlockReference
              Dim BlRef As BlockReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, blRefId, OpenMode.ForRead)

              If BlRef IsNot Nothing Then
                Dim AttUpdateOK As Boolean = True
                If BlDef_AttDefs IsNot Nothing AndAlso BlDef_AttDefs.Count > 0 Then
                  ' Read once per reference; copyAttInfo may erase entries and append new
                  ' attributes, so later definitions can meet erased entries, which it skips.
                  Dim BlRef_AttRefs As Collection = getAttRefs(TrAct, BlRef, OpenMode.ForRead)

                  'Loop thru Attref's and copy AttDef information
                  For Each BlDef_AttDef As AttributeDefinition In BlDef_AttDefs
                    ' BlRef is passed ByRef and may come back opened for write, so later
                    ' definitions for the same reference reuse that object.
                    If Not copyAttInfo(TrAct, BlRef, BlDef_AttDef, BlRef_AttRefs) Then
                      AttUpdateOK = False
                    End If
                  Next
                Else
                  ' A block without attribute definitions has nothing to update, so its
                  ' references stay on their layer.
                  AttUpdateOK = True
                End If

                ' A reference ends on the warning layer when any definition failed, which includes
                ' a reference with no attribute references at all, since copyAttInfo returns False
                ' for that case.
                If Not AttUpdateOK Then
                  'Set Layer of current block to Warninglayer, if error occured
                  Dim WarningLayerId As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.AppForm_WarningLayerName, My.Settings.AppForm_WarningLayerColorIndex, -1, 0, "", True, True, 0)
                  If WarningLayerId.IsValid Then
                    Dim currBlRef As BlockReference
                    ' The reference was opened for read above, so it is reopened for write before
                    ' its layer is changed.
                    currBlRef = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, blRefId, OpenMode.ForWrite)
                    currBlRef.LayerId = WarningLayerId
                  Else
                    Debug.Print("Fehler bei Layer-Erstellung")
                  End If

                End If
              End If
            End If
          Next
        End If
        ReturnOK = True

      Else
        TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting BlockTableRecord for Blockname '" & BlockName & "'", "TORTERIO.BlockDefUpdateMain.updateBlockRefs")
      End If

    Catch ex As Exception
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error occured during BlockReference-Update for Blockname '" & BlockName & "'", "TORTERIO.BlockDefUpdateMain.updateBlockRefs", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
    End Try

    Return ReturnOK
  End Function

  ''' <summary>
  ''' Brings one attribute definition into one reference. The first attribute reference whose tag
  ''' matches is left as is when none of the four update settings is on; otherwise it is replaced by
  ''' a fresh attribute built from the definition. A reference without a matching tag gets a new
  ''' attribute with the definition's defaults. Returns False only when the definition is Nothing or
  ''' the reference has no attribute references.
  ''' </summary>
  Private Shared Function copyAttInfo(ByRef TrAct As Transaction, _
                                      ByRef BlRef As BlockReference, _
                                      ByRef AttDefSource As AttributeDefinition, _
                                      ByRef AttDestColl As Collection) As Boolean

    Dim AttUpdateOK As Boolean = False
    If AttDefSource IsNot Nothing AndAlso AttDestColl IsNot Nothing AndAlso AttDestColl.Count > 0 Then
      For Each currAttDest As AttributeReference In AttDestColl
        ' Entries erased by an earlier call for the same reference are skipped: with an update
        ' setting on, definitions TYPE and TYPE_OMV01 both match the reference TYPE, so the first
        ' replaces it and the second appends a new attribute.
        If currAttDest.ObjectId.IsValid AndAlso Not currAttDest.ObjectId.IsErased AndAlso _
           isEqualAttName(currAttDest.Tag, AttDefSource.Tag) Then
          Dim currAttDestUpdate As AttributeReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, currAttDest.ObjectId, OpenMode.ForWrite)

          If (Not My.Settings.AppForm_AttUpdateTextHeight AndAlso _
              Not My.Settings.AppForm_AttUpdatePosition AndAlso _
              Not My.Settings.AppForm_AttUpdateRotation) AndAlso _
              Not My.Settings.AppForm_AttUpdateTextScale Then
            AttUpdateOK = True
          Else
            'Generate new BlockReference (taken from Autodesk KB, see https://knowledge.autodesk.com/de/search-result/caas/developer-desktop/sfdcarticles/sfdcarticles/DE/How-to-add-new-attribute-references-to-a-previously-inserted-block-reference.html

            ' Create a new attribute and set the defaults from the block
            ' definition
            Dim AttRef As New AttributeReference()
            ' Tag, text and geometry come from the definition, placed through the reference's
            ' block transform.
            AttRef.SetAttributeFromBlock(AttDefSource, BlRef.BlockTransform)
            ' Have the block reference take control of the attribute
            If Not BlRef.IsWriteEnabled Then
              BlRef = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, BlRef.ObjectId, OpenMode.ForWrite)
            End If
            BlRef.AttributeCollection.AppendAttribute(AttRef)
            ' and add the new attribute to the transaction
            TrAct.AddNewlyCreatedDBObject(AttRef, True)

            ' Set the relative position after the attribute has been created.
            If Not My.Settings.AppForm_AttUpdatePosition Then
              ' Properties whose update setting is off are taken back from the old attribute;
              ' those whose setting is on keep the definition's values.
              Dim insPt As Point3d = TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint(currAttDestUpdate)
              TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(AttRef, insPt)
            End If
            If Not My.Settings.AppForm_AttUpdateRotation AndAlso AttRef.Rotation <> currAttDestUpdate.Rotation Then
              AttRef.Rotation = currAttDestUpdate.Rotation
            End If
            If Not My.Settings.AppForm_AttUpdateTextHeight AndAlso AttRef.Height <> currAttDestUpdate.Height Then
              AttRef.Height = currAttDestUpdate.Height
            End If
            If Not My.Settings.AppForm_AttUpdateTextScale AndAlso AttRef.WidthFactor <> currAttDestUpdate.WidthFactor Then
              AttRef.WidthFactor = currAttDestUpdate.WidthFactor
            End If
            ' The text value is carried over whatever the settings are, so entered values survive
            ' the replacement.
            If AttRef.TextString <> currAttDestUpdate.TextString Then
              AttRef.TextString = currAttDestUpdate.TextString
            End If

            ' Erased only after all its values were read into the new attribute.
            currAttDestUpdate.Erase()

            AttUpdateOK = True
          End If

          AttUpdateOK = True
          Exit For
        End If
      Next

      'Add new new BlockAtt, if not found
      If Not AttUpdateOK Then
        If Not BlRef.IsWriteEnabled Then
          BlRef = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, BlRef.ObjectId, OpenMode.ForWrite)
        End If
        Dim AttRef As New AttributeReference()
        AttRef.SetAttributeFromBlock(AttDefSource, BlRef.BlockTransform)
        BlRef.AttributeCollection.AppendAttribute(AttRef)
        TrAct.AddNewlyCreatedDBObject(AttRef, True)

        AttUpdateOK = True
      End If

    End If

    Return AttUpdateOK

  End Function

  ''' <summary>
  ''' Compares tags ignoring case after dropping a trailing _OMV plus any two characters: Size_OMV01
  ''' equals SIZE, while Size_OMV1 keeps its ending because its last six characters do not fit the
  ''' pattern.
  ''' </summary>
  Private Shared Function isEqualAttName(ByVal AttName1 As String, ByVal AttName2 As String) As Boolean
    Dim AttName1_valid As String
    Dim AttName2_valid As String

    If UCase(Right(AttName1, 6)) Like "_OMV??" Then
      AttName1_valid = UCase(Left(AttName1, Len(AttName1) - 6))
    Else
      AttName1_valid = UCase(AttName1)
    End If
    If UCase(Right(AttName2, 6)) Like "_OMV??" Then
      AttName2_valid = UCase(Left(AttName2, Len(AttName2) - 6))
    Else
      AttName2_valid = UCase(AttName2)
    End If

    Return AttName1_valid = AttName2_valid
  End Function

  ''' <summary>
  ''' Collects the definition's attribute definitions, found by DXF name ATTDEF, keyed by tag;
  ''' Collection keys ignore case, so two tags differing only in case make Add raise an error, which
  ''' the caller's Try reports. Returns Nothing rather than an empty collection.
  ''' </summary>
  Private Shared Function getAttDefs(ByRef TrAct As Transaction, ByRef BlTabRec As BlockTableRecord, ByVal OpenMode As OpenMode) As Collection

    Dim AttDefColl As New Collection
    For Each objID As ObjectId In BlTabRec
      If objID.IsValid AndAlso Not objID.IsErased AndAlso objID.ObjectClass.DxfName = "ATTDEF" Then
        Dim AttDef As AttributeDefinition = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, objID, OpenMode)
        AttDefColl.Add(AttDef, AttDef.Tag)
      End If
    Next


    If AttDefColl.Count = 0 Then
      AttDefColl = Nothing
    End If

    Return AttDefColl
  End Function

  ''' <summary>
  ''' Same pattern for a reference's attribute references: keyed by tag, erased entries skipped, and
  ''' Nothing when none remain, which copyAttInfo treats as failure.
  ''' </summary>
  Private Shared Function getAttRefs(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, ByVal OpenMode As OpenMode) As Collection

    Dim AttRefColl As New Collection
    If BlRef.AttributeCollection IsNot Nothing AndAlso BlRef.AttributeCollection.Count > 0 Then
      For Each objID As ObjectId In BlRef.AttributeCollection
        If objID.IsValid AndAlso Not objID.IsErased Then
          Dim AttRef As AttributeReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, objID, OpenMode)
          AttRefColl.Add(AttRef, AttRef.Tag)
        End If
      Next
    End If

    If AttRefColl.Count = 0 Then
      AttRefColl = Nothing
    End If

    Return AttRefColl
  End Function

End Class
