' A modal activation dialog that collects user details and yields a CodeInfo for a licensed
' application. The shared doWebregister builds and prefills the form, reading earlier name,
' e-mail, phone and company entries from an existing code file, then shows it or calls
' ActivateSilent. The send button and ActivateSilent both pass into TORTERIO_Register. That method
' writes a REG_ file, gets a code either from the web service or as a typed 47-character entry,
' writes the license file and checks it. The result goes back through the CodeInfo field, which
' cancel clears and doWebregister returns once the form is done.
#Region "Option Statements"

Option Explicit On

#End Region

#Region "Imports"

Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports System.IO
Imports System.Net

#End Region

#Region "Namespaces"

#Region "Class F_Message"

''' <summary>
''' Class F_Message
''' </summary>
Partial Friend Class F_Message
    ''' <summary>
    ''' Only Registration makes the send button activate; with message the button does nothing, and
    ''' doWebregister always sets Registration.
    ''' </summary>
    Private Enum messagetype
        message = 0
        Registration = 1
    End Enum

#Region "Fields"

    Private Const Reg_AppNum As String = "Applicationnumber"
    Private Const Reg_name As String = "Name"
    Private Const Reg_Version As String = "Version"
    Private Const Reg_EndDate As String = "Ablaufdatum"
    ''' <summary>
    ''' Passed as the Schutz argument, so every written registration and license file carries this
    ''' text after "Schutz: ".
    ''' </summary>
    Private Const Reg_Schutz As String = "Schutz"
    Private Const REg_CalcNR As String = "NR"
    Private Const REg_CODE As String = "CODE"
    Private Const REg_LicensenR As String = "LicenseNr"
    Private Const Reg_Comment As String = "TORTERIOComment:"
    Private TypeOfMessage As messagetype
    ''' <summary>
    ''' Semicolon-separated code values from the caller; shown one per line in txtCodes and handed
    ''' to TORTERIO_Register as regnumbers.
    ''' </summary>
    Private RegVals As String = ""
    ''' <summary>
    ''' Path of the license file. The REG_ file is placed beside it, so this must be set before
    ''' TORTERIO_Register runs.
    ''' </summary>
    Private CodeFileName As String = ""
    ''' <summary>
    ''' Holds the activation result that doWebregister returns; Nothing after cancel.
    ''' </summary>
    Public CodeInfo As CodeInfo = Nothing
    Public MSNum As String
    Public HDDNum As String
    Public pAppName As String
    ''' <summary>
    ''' A TESTCODE reply from the service is written as a license only when this is True.
    ''' </summary>
    Public AllowTestCode As Boolean


#End Region

#Region "Private subs and functions"

    ''' <summary>
    ''' Discards the activation result and closes the dialog.
    ''' </summary>
    Private Sub cmd_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmd_Cancel.Click
        ' Clearing the result makes doWebregister return Nothing for a cancelled dialog.
        Me.CodeInfo = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks the required fields and starts the activation.
    ''' </summary>
    Private Sub cmd_send_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmd_send.Click
        If Me.CheckIsAllfilled() Then
            If Me.TypeOfMessage = messagetype.message Then
            Else
                ' Uppercased before use, so the "Name:" line and the service request both get the
                ' capitalised company.
                Me.txt_company.Text = Me.txt_company.Text.ToUpper
                ' The fields are joined with ";" because TORTERIO_Register splits on ";" into one
                ' comment line each. A semicolon typed into any of these boxes therefore starts a
                ' new line.
                Dim comments As String = "Anwender: " & Me.txt_name.Text & ";eMail: " & Me.txt_email.Text & ";Tel.:" & Me.txt_tel.Text & ";Kommentar: " & Me.txt_kommentar.Text
                ' Silent is False here, so failures ask the user whether to retry.
                Me.CodeInfo = TORTERIO_Register(Me.RegVals, pAppName, Me.txt_AppID.Text, Me.txt_version.Text, Me.txt_company.Text, Me.txt_name.Text, Me.Reg_Schutz, comments, MSNum, HDDNum, Me.txt_Code.Text, False)
                ' The dialog stays open only when the returned CodeInfo has RetryActivation set,
                ' which means the user answered Yes; any other outcome closes it.
                If Me.CodeInfo Is Nothing OrElse (Me.CodeInfo IsNot Nothing AndAlso Not Me.CodeInfo.RetryActivation) Then
                    Me.Close()
                End If
            End If
        Else
            MsgBox("Bitte füllen Sie die mit (*) gekennzeichneten Felder aus.")
        End If
    End Sub

    ''' <summary>
    ''' Same activation as the send button, but it skips the required-field check and passes Silent
    ''' True, so the form is never shown.
    ''' </summary>
    Public Sub ActivateSilent()
        Me.txt_company.Text = Me.txt_company.Text.ToUpper
        Dim comments As String = "Anwender: " & Me.txt_name.Text & ";eMail: " & Me.txt_email.Text & ";Tel.:" & Me.txt_tel.Text & ";Kommentar: " & Me.txt_kommentar.Text
        Me.CodeInfo = TORTERIO_Register(Me.RegVals, pAppName, Me.txt_AppID.Text, Me.txt_version.Text, Me.txt_company.Text, Me.txt_name.Text, Me.Reg_Schutz, comments, MSNum, HDDNum, Me.txt_Code.Text, True)
    End Sub

    ''' <summary>
    ''' Checks that the required fields are filled in.
    ''' </summary>
    ''' <returns>{Boolean} Return Boolean</returns>
    Private Function CheckIsAllfilled() As Boolean
        ' Only application, company and name are required; e-mail, phone and comment may stay
        ' empty.
        Dim blnCheck As Boolean = True
        If Me.txt_Application.Text.Trim = String.Empty Then
            blnCheck = False
        End If

        If Me.txt_company.Text.Trim = String.Empty Then
            blnCheck = False
        End If

        If Me.txt_name.Text.Trim = String.Empty Then
            blnCheck = False
        End If


        Return blnCheck
    End Function

    Private Sub F_Message_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub F_Message_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

#End Region

    ''' <summary>
    ''' Shows the activation dialog, or activates silently, and returns the result.
    ''' </summary>
    ''' <returns>{CodeInfo} Return CodeInfo</returns>
    Public Shared Function doWebregister(ByVal AppID As String, ByVal AppName As String, ByVal Customername As String, ByVal AppVersion As String, ByVal codeVals As String, ByVal tcodefileName As String, ByVal MS_Num As String, ByVal HDNum As String, ByVal allowTestcode As Boolean, ByVal DoSilent As Boolean) As CodeInfo
        Dim frmWB As New F_Message
        frmWB.txt_AppID.Text = AppID
        frmWB.txt_AppID.Enabled = False
        ' Even with empty inputs this gives "()", so the application check in CheckIsAllfilled
        ' passes; for example "Calc" and "12" give "Calc(12)".
        frmWB.txt_Application.Text = AppName & "(" & AppID & ")"
        frmWB.txt_Application.Enabled = False
        frmWB.txt_date.Text = Now.ToString("yyyy.MM.dd HH:mm")
        frmWB.txt_version.Text = AppVersion
        frmWB.txt_version.Enabled = False
        frmWB.RegVals = codeVals
        frmWB.CodeFileName = tcodefileName
        frmWB.TypeOfMessage = messagetype.Registration

        ' Each ";" becomes a line break, so "A1;B2" shows as two lines; the clipboard request
        ' appends this text as it stands.
        frmWB.txtCodes.Text = codeVals.Replace(";", vbCrLf)
        frmWB.MSNum = MS_Num
        frmWB.HDDNum = HDNum
        frmWB.pAppName = AppName
        ' Set first as a default; a "Name:" line in an existing code file overwrites it below.
        frmWB.txt_company.Text = Customername
        frmWB.AllowTestCode = allowTestcode

        'Daten aus Registrierungsdatei lesen, soweit vorhanden
        Try
            ' Any I/O error in this block is swallowed, and the form keeps the values passed in.
            Dim FileLines() As String = Nothing
            ' This "REG_" name must match the one built in TORTERIO_Register. For example
            ' "C:\App\Lic\x.TORTERIOCod" gives "C:\App\Lic\REG_x.TORTERIOCod".
            Dim regFileName As String = Path.GetDirectoryName(tcodefileName) & "\REG_" & Path.GetFileName(tcodefileName)
            ' The search order is the license file, then the registration file, then the first
            ' *.TORTERIOCod found in a sibling folder.
            If File.Exists(tcodefileName) Then
                FileLines = File.ReadAllLines(tcodefileName)
            ElseIf File.Exists(regFileName) Then
                FileLines = File.ReadAllLines(regFileName)
            Else
                ' The parent of the license folder; for "C:\App\Lic\x.TORTERIOCod" this is
                ' "C:\App", whose subfolders (e.g. "C:\App\TRIAL") are searched.
                Dim appDir As New DirectoryInfo(IO.Directory.GetParent(Path.GetDirectoryName(tcodefileName)).FullName)
                If appDir IsNot Nothing AndAlso appDir.Exists Then
                    'in den Nachbarverzeichnissen eine Codedatei suchen (z.B. TRIAL)
                    For Each dirinfo As DirectoryInfo In appDir.GetDirectories
                        If dirinfo IsNot Nothing Then
                            Dim fiArr() As FileInfo = dirinfo.GetFiles("*.TORTERIOCod")
                            If fiArr IsNot Nothing AndAlso fiArr.Length > 0 Then
                                ' Only the first match is read, and the search stops there.
                                FileLines = File.ReadAllLines(fiArr(0).FullName)
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If

            If FileLines IsNot Nothing Then
                For Each line As String In FileLines
                    ' The apostrophe lines are the comment lines TORTERIO_Register writes from
                    ' extComments. Split keeps only the text between the first and second colon,
                    ' so "'Tel.: 089:12" yields "089".
                    If line.StartsWith("'Anwender:") Then
                        frmWB.txt_name.Text = line.Split(":"c)(1).Trim
                    End If
                    If line.StartsWith("'eMail:") Then
                        frmWB.txt_email.Text = line.Split(":"c)(1).Trim
                    End If
                    If line.StartsWith("'Tel.:") Then
                        frmWB.txt_tel.Text = line.Split(":"c)(1).Trim
                    End If
                    ' Matches the "Name:" header line TORTERIO_Register writes, so the last
                    ' registered company is restored.
                    If line.StartsWith("Name:") Then
                        frmWB.txt_company.Text = line.Split(":"c)(1).Trim
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        ' ShowDialog blocks until the form closes, so CodeInfo read afterwards is final.
        If Not DoSilent Then
            frmWB.cmd_send.Text = "Online Aktivieren"
            frmWB.cmd_CopyClipboard.Text = "Offline aktivieren"
            frmWB.ShowDialog()
        Else
            frmWB.ActivateSilent()
        End If

        ' Read before Dispose, since the result lives on the form instance.
        doWebregister = frmWB.CodeInfo
        frmWB.Dispose()
    End Function

    ''' <summary>
    ''' Writes the registration file and activates the license online or with the entered code.
    ''' </summary>
    ''' <returns>{CodeInfo} Return CodeInfo</returns>
    Public Function TORTERIO_Register(ByVal regnumbers As String, ByVal AppName As String, ByRef Appnumber As String, ByRef Version As String, ByRef Regname As String, ByVal InfoName As String, ByRef Schutz As String, ByRef extComments As String, ByVal MS_Num As String, ByVal HDNum As String, ByVal Code As String, ByVal Silent As Boolean) As CodeInfo
        ' The function's own result starts as an empty CodeInfo. It carries RetryActivation and is
        ' what is returned when no valid code arrives.
        TORTERIO_Register = New CodeInfo("", "", "")
        Try

            ' A trailing ";" is removed so Split gives no empty last entry: "A;B;" becomes "A;B".
            regnumbers = regnumbers.Trim
            If regnumbers.EndsWith(";") Then
                regnumbers = regnumbers.Substring(0, regnumbers.Length - 1)
            End If
            ' With two or fewer entries the registration name is added as another entry: "A;B"
            ' with Regname "ACME" becomes "A;B;ACME".
            If regnumbers.Split(";"c).Length <= 2 Then regnumbers = regnumbers & ";" & Regname
            Dim regtext As String = ""
            regtext &= "Applicationnumber: " & Appnumber & vbCrLf
            ' Right-aligned to exactly four characters: "2.1" becomes " 2.1", and "10.2.3" is cut
            ' to ".2.3".
            regtext &= "Version: " & Strings.Right("    " & Version, 4) & vbCrLf
            regtext &= "Ablaufdatum: " & "" & vbCrLf
            regtext &= "Schutz: " & Schutz & vbCrLf
            regtext &= "Name: " & Regname & vbCrLf
            Dim j As Integer
            Dim kommentare() As String
            With regtext
                If Len(Trim(extComments)) > 0 Then
                    kommentare = Split(extComments, ";")
                    For j = LBound(kommentare) To UBound(kommentare)
                        ' Each ";" segment becomes one line starting with an apostrophe. Line
                        ' breaks inside a segment also get an apostrophe, so "a" CRLF "b" gives
                        ' "'a" and "'b", and every physical line reads back as a comment.
                        regtext = regtext & "'" & Replace(kommentare(j), vbCrLf, vbCrLf & "'", 1, -1) & vbCrLf ' für Kommentare mit zeilenumbruch Replace...
                    Next
                End If
            End With

            ' Snapshot taken before the NR lines, so the license file gets the cleaned NRString
            ' while the REG_ file keeps the raw entries.
            Dim licRegtext As String = regtext
            Dim NRString As String = ""
            Dim numbers() As String

            If Len(Trim(regnumbers)) > 0 Then
                numbers = Split(regnumbers, ";")
                For j = LBound(numbers) To UBound(numbers)
                    regtext &= "NR: " & numbers(j) & vbCrLf
                    ' An entry such as "X: 123" is written as "NR: X: 123" in the REG_ file but as
                    ' "NR: 123" in the license file.
                    If numbers(j).Contains(":") Then
                        'licensierter code, so wie er vom server kommt
                        NRString &= "NR: " & numbers(j).Substring(numbers(j).IndexOf(":") + 1).Trim & vbCrLf
                    Else
                        NRString &= "NR: " & numbers(j) & vbCrLf
                    End If
                Next
            Else
            End If
            'registration
            Dim regfile As String = Path.GetDirectoryName(Me.CodeFileName) & "\REG_" & Path.GetFileName(Me.CodeFileName)
            Dim licfile As String = Me.CodeFileName
            ' Creating the folder first lets both the REG_ file and the license file be written
            ' into it.
            If Not IO.Directory.Exists(Path.GetDirectoryName(licfile)) Then
                IO.Directory.CreateDirectory(Path.GetDirectoryName(licfile))
            End If
            ' A failed REG_ write is only logged; activation still goes ahead.
            Try
                File.WriteAllText(regfile, regtext)
            Catch ex As Exception
                MessageAdd("Fehler beim schreiben der Registrierungsdatei(" & Me.CodeFileName & ")", "F_Message-->TORTERIO_Register", MsgTypes.Error, MsgTypes.Error, False, Nothing)
            End Try

            ' A code that is exactly 47 characters after trimming is used as entered; any other
            ' length, including empty, goes to the web service.
            If Code.Trim.Length <> 47 Then
                If Code <> String.Empty Then MsgBox("Codeformat ungültig. Versuche korrekten Code online zu bekommen")

                Dim mywebRegister As New TORTERIO.RegUpdate.WebRegister.Reg
                ' The service call and its proxy use the current Windows credentials.
                mywebRegister.Credentials = System.Net.CredentialCache.DefaultCredentials
                mywebRegister.Proxy = WebRequest.DefaultWebProxy
                mywebRegister.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                ' Process-wide setting: later requests send their body without waiting for an HTTP
                ' 100-Continue reply.
                Net.ServicePointManager.Expect100Continue = False
                ' The reply is late-bound; here index 0 is the status, 1 the code and 2 the
                ' failure cause.
                Dim returnvals As Object = mywebRegister.RegisterProduct(Appnumber, AppName, Version, Regname, MS_Num, HDNum, InfoName, extComments, My.User.Name, My.Computer.Name)
                If returnvals(0) = "OK" Then
                    ' License layout: the CODE line first, then the header and comment lines, then
                    ' the NR lines.
                    Dim licencerString As String = "CODE:" & returnvals(1) & vbCrLf
                    licencerString &= licRegtext
                    licencerString &= NRString
                    File.WriteAllText(licfile, licencerString)
                    Me.CodeInfo = New CodeInfo(returnvals(1), "", "")
                    ' Replaced by what is read back from the written file, so CodeOK reflects the
                    ' file on disk.
                    Me.CodeInfo = Registration.Registration.CheckCodeFromFile(Me.CodeFileName)
                ElseIf returnvals(0) = "TESTCODE" AndAlso AllowTestCode Then
                    'testlizenz erzeugen
                    Dim licencerString As String = "CODE:" & returnvals(1) & vbCrLf
                    licencerString &= licRegtext
                    licencerString &= NRString
                    ' A blank line, then a final "TESTCODE" line, marks the file as a test
                    ' license.
                    licencerString &= vbCrLf & "TESTCODE"
                    File.WriteAllText(licfile, licencerString)
                    ' The test-version notice is skipped for the name "TRIAL" and in silent mode.
                    If Regname <> "TRIAL" AndAlso Not Silent Then MsgBox(My.Resources.msgRegTestVersion)
                Else
                    ' "%CAUSE" is filled with the cause the service sent; Yes sets the flag that
                    ' keeps the dialog open.
                    If Not Silent AndAlso MsgBox(My.Resources.msgRegNotSuccessful.Replace("%CAUSE", returnvals(2)), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        TORTERIO_Register.RetryActivation = True
                    Else
                        TORTERIO_Register.RetryActivation = False
                    End If
                End If
            Else
                'direkt aktivieren, sonst nichts
                Dim licencerString As String = "CODE:" & Code & vbCrLf
                ' The typed code is written in the same layout as a service code and then checked
                ' by reading the file back.
                licencerString &= licRegtext
                licencerString &= NRString
                File.WriteAllText(licfile, licencerString)
                Dim checkresult As CodeInfo = Registration.Registration.CheckCodeFromFile(licfile)
                If checkresult.CodeOK Then
                    MsgBox(My.Resources.msgRegSuccessfull)


                Else
                    ' In silent mode RetryActivation keeps its default, and nothing is asked.
                    If Not Silent Then
                        If MsgBox(My.Resources.msgRegNotSuccessful.Replace("%CAUSE", "Code nicht OK"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            TORTERIO_Register.RetryActivation = True
                        Else
                            TORTERIO_Register.RetryActivation = False

                        End If
                    End If
                End If
            End If
            ' RetryActivation is set on the function's result: hand that on when no valid code came.
            If Me.CodeInfo Is Nothing OrElse Not Me.CodeInfo.CodeOK Then Me.CodeInfo = TORTERIO_Register
            Return Me.CodeInfo
        Catch ex As Exception
            ' After logging, the function ends and returns the value held in TORTERIO_Register:
            ' the empty CodeInfo from the start, or one with RetryActivation set.
            MessageAdd("Fehler bei der Lizenzanfrage", "F_Message-->TORTERIO_Register", ex, MsgTypes.Error, False, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Copies the activation request to the clipboard for offline activation.
    ''' </summary>
    Private Sub cmd_CopyClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_CopyClipboard.Click
        ' Builds the offline request with one field per line. Line breaks in the comment become
        ' the literal text "VBCRLF" so it stays on a single line, and the code list comes last,
        ' one per line.
        Dim copytxt As String = "APPNAME: " & Me.txt_Application.Text & vbCrLf &
                                "APPID: " & Me.txt_AppID.Text & vbCrLf &
                                "APPVERS: " & Me.txt_version.Text & vbCrLf &
                                "USERNAME: " & Me.txt_name.Text & vbCrLf &
                                "EMAIL: " & Me.txt_email.Text & vbCrLf &
                                "TEL: " & Me.txt_tel.Text & vbCrLf &
                                "COMPANY: " & Me.txt_company.Text & vbCrLf &
                                "COMMENT: " & Me.txt_kommentar.Text.Replace(vbCrLf, "VBCRLF") & vbCrLf &
                                Me.txtCodes.Text
        Clipboard.SetText(copytxt)
        MsgBox(My.Resources.msgCopyToClipboard)
    End Sub

    Private Sub cmdRequestCompanyID_Click(sender As Object, e As System.EventArgs) Handles cmdRequestCompanyID.Click
        Dim buildmailtoLink As String = ""
        Dim eMailAddr As String = "register@regservice.example"
        buildmailtoLink = eMailAddr & "?subject=" & My.Resources.eMailCompanyRequestSubject & "&body=" & My.Resources.eMailCompanyRequestBody
        ' Opens the default mail handler with subject and body taken from the resources.
        Process.Start("mailto: " & buildmailtoLink)
    End Sub

End Class

#End Region

#End Region
