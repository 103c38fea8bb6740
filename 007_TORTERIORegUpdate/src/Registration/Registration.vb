Namespace Registration

    ''' <summary>
    ''' Licence check of the TORTERIO applications. Each application has a code file
    ''' (&lt;AppName&gt;.TORTERIOCod in its own folder below the user's application data) holding the
    ''' "CODE:" line, the registration lines and the "NR:" lines the code was made for.
    ''' </summary>
    Public Class Registration

        Private Const pCodeFileExt As String = ".TORTERIOCod"

        ''' <summary>
        ''' True only when the application's code file holds a code that reads back valid for this
        ''' application, this computer and FileDate. Otherwise the registration is offered through
        ''' F_Message.doWebregister (shown, or silent) and the code file is checked again.
        ''' </summary>
        ''' <param name="FileDate">yyyyMMdd the code must reach, or "" for today only</param>
        ''' <param name="ShowSplash">shows FSplash for a moment after a successful check</param>
        Public Shared Function TORTERIO_isregistered(ByVal AppName As String, ByVal AppID As String, ByVal AppVersion As String, ByVal FileDate As String, ByVal AllowTestCode As Boolean, ByVal DoSilent As Boolean, ByVal Customername As String, Optional ByVal ShowSplash As Boolean = True) As Boolean
            Dim RetVal As Boolean = False
            Try
                Dim codeFile As String = GetCodeFileName(AppName)
                Dim MS_Num As String = GetMSNum()
                Dim HDNum As String = GetHDNum()
                RetVal = IsCodeValid(codeFile, AppID, AppVersion, FileDate, AllowTestCode, MS_Num, HDNum)
                If Not RetVal Then
                    F_Message.doWebregister(AppID, AppName, Customername, AppVersion, MS_Num & ";" & HDNum, codeFile, MS_Num, HDNum, AllowTestCode, DoSilent)
                    RetVal = IsCodeValid(codeFile, AppID, AppVersion, FileDate, AllowTestCode, MS_Num, HDNum)
                End If
                If RetVal AndAlso ShowSplash AndAlso Not DoSilent Then
                    Dim splash As New FSplash
                    splash.lbl_TXT1.Text = AppName
                    splash.lbl_TXT2.Text = "Version " & AppVersion
                    Dim closeTimer As New Timer With {.Interval = 2000}
                    AddHandler closeTimer.Tick, Sub()
                                                    closeTimer.Dispose()
                                                    splash.Close()
                                                End Sub
                    splash.Show()
                    closeTimer.Start()
                End If
            Catch ex As Exception
                MessageAdd("Fehler bei der Lizenzprüfung von " & AppName, "Registration-->TORTERIO_isregistered", ex, MsgTypes.Error, False, Nothing)
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Reads the "CODE:" line of a code file and decodes it against the file's "NR:" lines
        ''' (joined by ";", as TORTERIO_Register wrote them). An empty CodeInfo (not CodeOK) when the
        ''' file is missing or holds no readable code.
        ''' </summary>
        Public Shared Function CheckCodeFromFile(ByVal CodeFileName As String) As CodeInfo
            Dim RetVal As New CodeInfo("", "", "")
            Try
                If File.Exists(CodeFileName) Then
                    Dim code As String = "", vals As String = "", name As String = "", licNr As String = "", comment As String = ""
                    Dim isTest As Boolean = False
                    For Each line As String In File.ReadAllLines(CodeFileName)
                        If line.StartsWith("CODE:") Then
                            code = line.Substring(5).Trim
                        ElseIf line.StartsWith("NR:") Then
                            vals &= IIf(vals = "", "", ";") & line.Substring(3).Trim
                        ElseIf line.StartsWith("Name:") Then
                            name = line.Substring(5).Trim
                        ElseIf line.StartsWith("LicenseNr:") Then
                            licNr = line.Substring(10).Trim
                        ElseIf line.StartsWith("'") Then
                            comment &= line.Substring(1) & vbCrLf
                        ElseIf line.Trim = "TESTCODE" Then
                            isTest = True
                        End If
                    Next
                    If code <> "" Then
                        Dim CG As New CodeGen
                        RetVal = CG.ReadCode(code, vals)
                        RetVal.LicenseNR = licNr
                        RetVal.Comment = comment
                        RetVal.Customername = name
                        RetVal.isTestCode = isTest
                    End If
                End If
            Catch ex As Exception
                MessageAdd("Codedatei nicht lesbar (" & CodeFileName & ")", "Registration-->CheckCodeFromFile", ex, MsgTypes.Error, False, Nothing)
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' The code file must read back OK, be made for AppID and AppVersion, reach FileDate, be no
        ''' test code unless allowed, and name this computer's numbers in its "NR:" lines.
        ''' </summary>
        Private Shared Function IsCodeValid(ByVal CodeFileName As String, ByVal AppID As String, ByVal AppVersion As String, ByVal FileDate As String, ByVal AllowTestCode As Boolean, ByVal MS_Num As String, ByVal HDNum As String) As Boolean
            Dim RetVal As Boolean = False
            Dim info As CodeInfo = CheckCodeFromFile(CodeFileName)
            If info.CodeOK AndAlso Val(info.AppNr) = Val(AppID) AndAlso Val(info.Version) = Val(AppVersion) _
                AndAlso (FileDate = "" OrElse Val(info.EndDat) >= Val(FileDate)) AndAlso (AllowTestCode OrElse Not info.isTestCode) Then
                Dim lines() As String = File.ReadAllLines(CodeFileName)
                RetVal = lines.Contains("NR: " & MS_Num) AndAlso lines.Contains("NR: " & HDNum)
            End If
            Return RetVal
        End Function

        ''' <summary>
        ''' Code file of an application: &lt;application data&gt;\TORTERIO\&lt;AppName&gt;\&lt;AppName&gt;.TORTERIOCod.
        ''' </summary>
        Friend Shared Function GetCodeFileName(ByVal AppName As String) As String
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TORTERIO", AppName, AppName & pCodeFileExt)
        End Function

        ''' <summary>
        ''' Number of this computer, from its name.
        ''' </summary>
        Private Shared Function GetMSNum() As String
            Return CStr((New CodeGen).StringToNumber(Environment.MachineName.ToUpper))
        End Function

        ''' <summary>
        ''' Number of the disk holding the application data, from its size in MB.
        ''' </summary>
        Private Shared Function GetHDNum() As String
            Dim RetVal As String = "0"
            Try
                Dim drive As New DriveInfo(Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)))
                RetVal = CStr(drive.TotalSize \ 1048576)
            Catch ex As Exception
                MessageAdd("Laufwerksnummer nicht lesbar", "Registration-->GetHDNum", ex, MsgTypes.Debug, False, Nothing)
            End Try
            Return RetVal
        End Function

    End Class

End Namespace
