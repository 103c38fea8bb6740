Namespace TORTERIOAcadConn

    ''' <summary>
    ''' Calls whose form depends on the version of the CAD application.
    ''' </summary>
    Public Class AcadVersionSpecific

        ''' <summary>
        ''' COM document (AcadDocument) of a .NET document
        ''' </summary>
        ''' <param name="AcadDoc">document</param>
        ''' <param name="Activate">make the document the active one first</param>
        Public Shared Function getAcadDocCOM(ByVal AcadDoc As Document, Optional ByVal Activate As Boolean = False) As AcadDocument
            If Activate Then Application.DocumentManager.MdiActiveDocument = AcadDoc
            Return CType(AcadDoc.GetAcadDocument(), AcadDocument)
        End Function

    End Class

End Namespace
