Namespace TORTERIOTools

    ''' <summary>
    ''' Message list shared by all TORTERIO tools. Every message gets a rising id, so a caller can
    ''' remember MessagesLastID before a job and show only the messages added after it.
    ''' </summary>
    Public Class TORTERIOMessaging

        ''' <summary>
        ''' Kind of a message; All selects every kind in MessagesShow.
        ''' </summary>
        Public Enum MsgTypes
            Undefined = 0
            Debug = 1
            Err = 2
            [Error] = 3
            All = 99
        End Enum

        ''' <summary>
        ''' One entry of the message list.
        ''' </summary>
        Private Class Message
            Public ID As Long
            Public Text As String
            Public MsgType As MsgTypes
        End Class

        Private Shared pMessages As New List(Of Message)
        Private Shared pLastID As Long = 0

        ''' <summary>
        ''' Adds a message to the list.
        ''' </summary>
        ''' <param name="Msg">message text</param>
        ''' <param name="Source">function that reports the message</param>
        ''' <param name="ExObj">an Exception, an ErrObject or any other detail (Nothing if none)</param>
        ''' <param name="MsgType">kind of the message</param>
        ''' <param name="ShowNow">show the message at once</param>
        ''' <param name="Owner">owner window when shown</param>
        ''' <returns>id of the new message</returns>
        Public Shared Function MessageAdd(ByVal Msg As String, ByVal Source As String, Optional ByVal ExObj As Object = Nothing,
                                          Optional ByVal MsgType As MsgTypes = MsgTypes.Undefined, Optional ByVal ShowNow As Boolean = False,
                                          Optional ByVal Owner As Object = Nothing) As Long
            Dim RetVal As Long
            Dim Text As String = Msg
            If Source <> "" Then Text &= " (" & Source & ")"
            If TypeOf ExObj Is Exception Then
                Text &= ": " & CType(ExObj, Exception).Message
            ElseIf TypeOf ExObj Is ErrObject Then
                Text &= ": " & CType(ExObj, ErrObject).Description
            ElseIf ExObj IsNot Nothing Then
                Text &= ": " & ExObj.ToString
            End If
            SyncLock pMessages
                pLastID += 1
                pMessages.Add(New Message With {.ID = pLastID, .Text = Text, .MsgType = MsgType})
                RetVal = pLastID
            End SyncLock
            Trace.WriteLine(Text)
            If ShowNow Then MessagesShow(RetVal - 1, MsgTypes.All, Owner)
            Return RetVal
        End Function

        ''' <summary>
        ''' Adds a message without a source.
        ''' </summary>
        Public Shared Function MessageAdd2(ByVal Msg As String, Optional ByVal ExObj As Object = Nothing,
                                           Optional ByVal MsgType As MsgTypes = MsgTypes.Undefined, Optional ByVal ShowNow As Boolean = False,
                                           Optional ByVal Owner As Object = Nothing) As Long
            Return MessageAdd(Msg, "", ExObj, MsgType, ShowNow, Owner)
        End Function

        ''' <summary>
        ''' Id of the newest message (0 while the list is empty).
        ''' </summary>
        Public Shared Function MessagesLastID() As Long
            Return pLastID
        End Function

        ''' <summary>
        ''' Shows the messages after AfterID of the given kind (All: every kind) in a message box;
        ''' where no window can be shown they go to the console. WithIDs and ClearShown are kept for
        ''' the callers' signature and do nothing.
        ''' </summary>
        ''' <returns>the text shown</returns>
        Public Shared Function MessagesShow(ByVal AfterID As Long, Optional ByVal MsgType As MsgTypes = MsgTypes.All,
                                            Optional ByVal Owner As Object = Nothing, Optional ByVal WithIDs As Boolean = False,
                                            Optional ByVal ClearShown As Boolean = False) As String
            Dim RetVal As String = ""
            SyncLock pMessages
                For Each Msg As Message In pMessages
                    If Msg.ID > AfterID AndAlso (MsgType = MsgTypes.All OrElse Msg.MsgType = MsgType) Then
                        RetVal &= Msg.Text & vbCrLf
                    End If
                Next
            End SyncLock
            If RetVal <> "" Then
                Try
                    If Owner IsNot Nothing AndAlso TypeOf Owner Is Windows.Forms.IWin32Window Then
                        Windows.Forms.MessageBox.Show(CType(Owner, Windows.Forms.IWin32Window), RetVal, "TORTERIO")
                    Else
                        MsgBox(RetVal, MsgBoxStyle.Information, "TORTERIO")
                    End If
                Catch ex As Exception
                    Console.WriteLine(RetVal)
                End Try
            End If
            Return RetVal
        End Function

    End Class

    ''' <summary>
    ''' String helpers.
    ''' </summary>
    Public Class TORTERIOString

        ''' <summary>
        ''' Part number Index (0-based) of Str split at Separator; "" where there is no such part.
        ''' </summary>
        Public Shared Function TORTERIO_StringPart(ByVal Str As String, ByVal Index As Integer, ByVal Separator As String) As String
            Dim RetVal As String = ""
            Dim Parts() As String = Split(If(Str, ""), Separator)
            If Index >= 0 AndAlso Index < Parts.Length Then RetVal = Parts(Index)
            Return RetVal
        End Function

    End Class

End Namespace
