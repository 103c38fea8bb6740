Namespace TORTERIOAcadConn

    ''' <summary>
    ''' Connection to the running CAD application: its documents, the current document and its
    ''' command line. One source for the AutoCAD and the BricsCAD build; the vbproj imports the
    ''' namespaces of the API it is built against.
    ''' </summary>
    Public Class TORTERIOAcConn

        ''' <summary>
        ''' all open documents of the application
        ''' </summary>
        Public Shared ReadOnly Property AcadDocCOLL As DocumentCollection
            Get
                Return Application.DocumentManager
            End Get
        End Property

        ''' <summary>
        ''' the active document (Nothing when no drawing is open)
        ''' </summary>
        Public Shared ReadOnly Property AcadDocument_Current As Document
            Get
                Return Application.DocumentManager.MdiActiveDocument
            End Get
        End Property

        ''' <summary>
        ''' write a message to the command line of the current document
        ''' </summary>
        ''' <param name="Msg">message text</param>
        ''' <param name="NewLine">end the message with a line feed</param>
        ''' <param name="AddToMessages">also add it to the TORTERIO message list</param>
        ''' <param name="UpdateScreen">let the application show it at once (for progress output)</param>
        Public Shared Sub AcSendMessage(ByVal Msg As String, ByVal NewLine As Boolean, Optional ByVal AddToMessages As Boolean = False, Optional ByVal UpdateScreen As Boolean = False)
            Try
                Dim AcadDoc As Document = AcadDocument_Current
                If AcadDoc IsNot Nothing Then
                    AcadDoc.Editor.WriteMessage(Msg & If(NewLine, vbLf, ""))
                    If UpdateScreen Then Application.UpdateScreen()
                End If
                If AddToMessages Then TORTERIOTools.TORTERIOMessaging.MessageAdd(Msg, "TORTERIO.TORTERIOAcadConn.AcSendMessage")
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Error writing to command line", "TORTERIO.TORTERIOAcadConn.AcSendMessage", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err)
            End Try
        End Sub

        ''' <summary>
        ''' show the command prompt again, e.g. after a modal dialog
        ''' </summary>
        Public Shared Sub AcSendCommandPrompt()
            If AcadDocument_Current IsNot Nothing Then AcadDocument_Current.Editor.PostCommandPrompt()
        End Sub

        ''' <summary>
        ''' give the focus back to the application window
        ''' </summary>
        Public Shared Sub AcSetFocus()
            Application.MainWindow.Focus()
        End Sub

    End Class

End Namespace
