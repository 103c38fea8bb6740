Namespace TORTERIOAcadConn

    ''' <summary>
    ''' Helpers for reading and changing drawing databases inside a transaction.
    ''' </summary>
    Public Class TORTERIOAcTools

        ''' <summary>
        ''' block table record of the model space
        ''' </summary>
        Public Shared Function getModelSpace(ByVal TrAct As Transaction, ByVal AcadDB As Database, ByVal Mode As OpenMode) As BlockTableRecord
            Dim bt As BlockTable = CType(TrAct.GetObject(AcadDB.BlockTableId, OpenMode.ForRead), BlockTable)
            Return CType(TrAct.GetObject(bt(BlockTableRecord.ModelSpace), Mode), BlockTableRecord)
        End Function

        ''' <summary>
        ''' open an object in the transaction
        ''' </summary>
        Public Shared Function getObjectByObjectID(ByVal TrAct As Transaction, ByVal ObjID As ObjectId, ByVal Mode As OpenMode) As DBObject
            Return TrAct.GetObject(ObjID, Mode)
        End Function

        ''' <summary>
        ''' open an entity in the transaction
        ''' </summary>
        Public Shared Function getEntityByObjectID(ByVal TrAct As Transaction, ByVal ObjID As ObjectId, ByVal Mode As OpenMode) As Entity
            Return CType(TrAct.GetObject(ObjID, Mode), Entity)
        End Function

        ''' <summary>
        ''' object id of a handle given as hex string (ObjectId.Null if the drawing has no such handle)
        ''' </summary>
        Public Shared Function getObjectIDByHandle(ByVal AcadDB As Database, ByVal HandleHex As String) As ObjectId
            Dim RetVal As ObjectId = ObjectId.Null
            AcadDB.TryGetObjectId(New Handle(Convert.ToInt64(HandleHex, 16)), RetVal)
            Return RetVal
        End Function

        ''' <summary>
        ''' open an object by its handle given as hex string (Nothing if the drawing has no such handle)
        ''' </summary>
        Public Shared Function getObjectByHandle(ByVal TrAct As Transaction, ByVal AcadDB As Database, ByVal HandleHex As String, ByVal Mode As OpenMode) As DBObject
            Dim RetVal As DBObject = Nothing
            Dim ObjID As ObjectId = getObjectIDByHandle(AcadDB, HandleHex)
            If ObjID.IsValid Then RetVal = TrAct.GetObject(ObjID, Mode)
            Return RetVal
        End Function

        ''' <summary>
        ''' block definition by name (Nothing if the drawing has none of that name)
        ''' </summary>
        Public Shared Function getBlockDef(ByVal TrAct As Transaction, ByVal AcadDB As Database, ByVal BlockName As String, ByVal Mode As OpenMode) As BlockTableRecord
            Dim RetVal As BlockTableRecord = Nothing
            Dim bt As BlockTable = CType(TrAct.GetObject(AcadDB.BlockTableId, OpenMode.ForRead), BlockTable)
            If bt.Has(BlockName) Then RetVal = CType(TrAct.GetObject(bt(BlockName), Mode), BlockTableRecord)
            Return RetVal
        End Function

        ''' <summary>
        ''' id of the named layer; a missing layer is created with the given properties
        ''' </summary>
        ''' <param name="ColorIndex">colour index 1-255</param>
        ''' <param name="LineWeight">line weight in 1/100 mm, -1 keeps the default</param>
        ''' <param name="Transparency">transparency in percent</param>
        ''' <param name="Description">layer description</param>
        ''' <param name="IsPlottable">layer is plotted</param>
        ''' <param name="IsOn">layer is switched on</param>
        ''' <param name="StateFlags">1 = frozen, 4 = locked</param>
        Public Shared Function createLayer(ByVal TrAct As Transaction, ByVal AcadDB As Database, ByVal LayerName As String, ByVal ColorIndex As Short,
                                           Optional ByVal LineWeight As Integer = -1, Optional ByVal Transparency As Integer = 0, Optional ByVal Description As String = "",
                                           Optional ByVal IsPlottable As Boolean = True, Optional ByVal IsOn As Boolean = True, Optional ByVal StateFlags As Integer = 0) As ObjectId
            Dim RetVal As ObjectId = ObjectId.Null
            Try
                Dim lt As LayerTable = CType(TrAct.GetObject(AcadDB.LayerTableId, OpenMode.ForRead), LayerTable)
                If lt.Has(LayerName) Then
                    RetVal = lt(LayerName)
                Else
                    Dim ltr As New LayerTableRecord With {.Name = LayerName, .Color = Color.FromColorIndex(ColorMethod.ByAci, ColorIndex),
                        .Transparency = Transparency, .Description = Description, .IsPlottable = IsPlottable, .IsOff = Not IsOn,
                        .IsFrozen = (StateFlags And 1) <> 0, .IsLocked = (StateFlags And 4) <> 0}
                    If LineWeight <> -1 Then ltr.LineWeight = LineWeight
                    lt.UpgradeOpen()
                    RetVal = lt.Add(ltr)
                    TrAct.AddNewlyCreatedDBObject(ltr, True)
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating layer '" & LayerName & "'", "TORTERIO.TORTERIOAcadConn.createLayer", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err)
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' the point that places a text: Position for left/base aligned text, else AlignmentPoint
        ''' </summary>
        Public Shared Function getTextPositionPoint(ByVal TextObj As DBText) As Point3d
            Dim RetVal As Point3d = TextObj.AlignmentPoint
            If TextObj.HorizontalMode = TextHorizontalMode.TextLeft AndAlso TextObj.VerticalMode = TextVerticalMode.TextBase Then RetVal = TextObj.Position
            Return RetVal
        End Function

        ''' <summary>
        ''' move a text so that its placing point (see getTextPositionPoint) lies on Pnt
        ''' </summary>
        Public Shared Sub setPositionPoint(ByVal TextObj As DBText, ByVal Pnt As Point3d)
            Dim Move As Vector3d = getTextPositionPoint(TextObj).GetVectorTo(Pnt)
            TextObj.TransformBy(Matrix3d.Displacement(Move))
        End Sub

        ''' <summary>
        ''' turn a block reference with its attributes about its insertion point to the angle (radians)
        ''' </summary>
        Public Shared Sub BlockRefRotation(ByVal TrAct As Transaction, ByVal BlRef As BlockReference, ByVal Angle As Double)
            If Not BlRef.IsWriteEnabled Then BlRef.UpgradeOpen()
            BlRef.TransformBy(Matrix3d.Rotation(Angle - BlRef.Rotation, Vector3d.ZAxis, BlRef.Position))
        End Sub

    End Class

End Namespace
