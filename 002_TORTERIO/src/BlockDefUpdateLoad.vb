' Adds an AutoCAD command that redefines blocks from drawing files on disk and then brings the
' attributes of their references up to date. The command shows the settings dialog. Only on OK
' with valid data does it build a list of drawing file names, either the current drawing or every
' open one, and pass each name to BlockDefUpdateMain.doUpdate. Afterwards it always clears the
' block file cache and disposes the dialog. It then shows any messages logged during the run. The
' extension application class has empty startup and shutdown handlers.
Imports Autodesk.AutoCAD.Runtime

Public Class BlockDefUpdateLoad

  Public Class BlockDefUpdateInitialize
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize

    End Sub
    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate

    End Sub

  End Class

  Public Class BlockDefUpdateCommands

    ''' <summary>
    ''' The Session flag runs the command in application context, which lets it work on drawings
    ''' other than the active one; doUpdate locks each document itself for that reason.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethodAttribute("TORTERIO_BlockDefUpdate", CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> _
    Public Shared Sub BlockDefUpdate()

      ' Snapshot of the message counter, so that only messages added during this run are shown to
      ' the user at the end.
      Dim LastMsgId As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
      Dim FMain As F_Main = Nothing
      Try
        FMain = New F_Main
        If FMain.ShowDialog() = Windows.Forms.DialogResult.OK Then


          If FMain.DataIsOK Then
            'Compile list of drawings to be updated (1 in default case, all open drawings in case 'ALLDRG' is requested by user)
            Dim AcadDoc_UpdateList As New Collection
            If My.Settings.AppForm_UpdateAllDrawings Then
              For Each AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document In TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOLL
                ' Keyed by file name. Each drawing is found again by that name in doUpdate, so
                ' of several drawings with one name only the first is taken.
                If Not AcadDoc_UpdateList.Contains(AcadDoc.Database.Filename) Then AcadDoc_UpdateList.Add(AcadDoc.Database.Filename, AcadDoc.Database.Filename)
              Next
            Else
              AcadDoc_UpdateList.Add(TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current.Database.Filename, TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current.Database.Filename)
            End If


            ' Enumerating a VB Collection yields its values, which here are the file names
            ' themselves.
            For Each currDwgName As String In AcadDoc_UpdateList
              If Not BlockDefUpdateMain.doUpdate(currDwgName) Then
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Error occured in Drawing '" & currDwgName & "'", "TORTERIO.BlockDefUpdate.BlockDefUpdateCommands.BlockDefUpdate")
              End If
            Next

          Else
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Data in Dialog not set correctly: Function cancelled", "TORTERIO.BlockDefUpdate.BlockDefUpdateCommands.BlockDefUpdate")
          End If

        Else
          TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("TORTERIO_BlockDefUpdate: Function cancelled", True)
        End If

      Catch ex As Exception
        TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error", "TORTERIO.BlockDefUpdate.BlockDefUpdateCommands.BlockDefUpdate", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
      Finally
        ' Runs whether or not the update succeeded, so the next command run scans the block
        ' directory again.
        BlockDefUpdateMain.myFinalize()
        If FMain IsNot Nothing Then FMain.Dispose()
      End Try
      '##### Messages to End-User
      If LastMsgId < TORTERIOTools.TORTERIOMessaging.MessagesLastID() Then
        TORTERIOTools.TORTERIOMessaging.MessagesShow(LastMsgId, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
      End If
      TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
      TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()

    End Sub

  End Class
End Class
