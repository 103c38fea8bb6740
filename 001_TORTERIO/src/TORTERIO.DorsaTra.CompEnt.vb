Partial Public Class DorsaTra

    Partial Private Class TORTERIODwgCompEnt

#Region "Constructors / Instantiators"

        ''' <summary>
        ''' Opens the object and lists one TORTERIODwgCompProp per readable public property, plus
        ''' the stretch points of a curve as vertex item.
        ''' </summary>
        ''' <param name="TrAct">transaction of the object's database</param>
        ''' <param name="ObjID">object to read</param>
        ''' <param name="EvalSubEnts">True = objects referenced by id become sub-entities, unless EvalSubObj_NameOnly</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef TrAct As Teigha.DatabaseServices.Transaction, _
                       ByVal ObjID As Teigha.DatabaseServices.ObjectId, _
                       ByVal EvalSubEnts As Boolean)

            pObjID = ObjID
            pPropColl = New Microsoft.VisualBasic.Collection

            Dim DBObj As Teigha.DatabaseServices.DBObject = _
                TrAct.GetObject(ObjID, Teigha.DatabaseServices.OpenMode.ForRead)
            pObjType = DBObj.GetType

            ' The order of GetProperties is the same for both drawings of one type, so the lines
            ' of two entities can be compared by position.
            For Each PropInf As System.Reflection.PropertyInfo In _
                pObjType.GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
                If PropInf.CanRead AndAlso PropInf.GetIndexParameters.Length = 0 Then
                    pPropColl.Add(New TORTERIODwgCompProp(Me, TrAct, DBObj, PropInf, EvalSubEnts))
                End If
            Next

            If TypeOf DBObj Is Teigha.DatabaseServices.Curve Then
                Dim StretchPnts As New Teigha.Geometry.Point3dCollection
                CType(DBObj, Teigha.DatabaseServices.Curve).GetStretchPoints(StretchPnts)
                pPropColl.Add(New TORTERIODwgCompProp(Me, TrAct, DBObj, StretchPnts))
            End If

        End Sub

#End Region

    End Class

End Class
