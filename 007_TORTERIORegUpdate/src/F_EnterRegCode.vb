''' <summary>
''' Shows a modal dialog that asks for a registration code and checks it, reopening until the code
''' reads as valid or the user gives up. CheckCode fills the form from a semicolon-separated string
''' and passes the entered code and rebuilt info to CodeGen.ReadCode. The buttons set clickOK before
''' closing, so CheckCode can tell which one ended the dialog.
''' </summary>
Friend Class F_EnterRegCode
    Public clickOK As Boolean = False ' geklickt ok / abbrechen ?

    Private Sub cmd_Activate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmd_Activate.Click
        clickOK = True
        Me.Close()
    End Sub

    Private Sub cmd_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmd_Cancel.Click
        clickOK = False
        Me.Close()
    End Sub

    Private Sub F_EnterRegCode_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Shared Function CheckCode(ByVal valstr As String) As CodeInfo
        Dim cc As CodeInfo ' returnvalue

        Dim regform As New F_EnterRegCode

        Dim CG As New CodeGen

        Dim words() As String = valstr.Split(";")
        regform.txtCodes.Text = ""
        ' count from 0 to 1
        For i As Integer = 0 To 1
            regform.txtCodes.Text &= words(i) & vbNewLine

        Next

        If words.Length > 2 Then
            regform.txtName.Text = words(2)
        End If

        Dim incorrect As Boolean
        cc = New CodeInfo("", "", "")
        incorrect = False

        Do
            regform.ShowDialog()
            ' A code shorter than ten characters counts as cancelling.
            If regform.clickOK AndAlso regform.txtCode.Text.Length >= 10 Then
                ' eingegeben
                Dim vinfo As String = ""
                ' Rejoins the lines with semicolons, appending the name as the last field.
                For Each s As String In regform.txtCodes.Text.Split(vbCr)
                    vinfo &= s & ";"
                Next
                vinfo &= regform.txtName.Text

                ' decode 
                Dim readInfo As CodeInfo
                ' read
                readInfo = CG.ReadCode(regform.txtCode.Text, vinfo)
                If readInfo.CodeOK Then
                    Return readInfo
                Else
                    ' Loops and reshows the same form, keeping the entries.
                    incorrect = True
                End If
            Else
                cc = New CodeInfo("", "", "") 'abgebrochen 
                incorrect = False
            End If
        Loop While incorrect
        ' An empty CodeInfo means the dialog was cancelled.
        Return cc
    End Function
End Class
