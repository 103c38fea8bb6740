''' <summary>
''' Dialog for editing the stored connection string: on load it shows My.Settings.ConnectionStr, and
''' OK saves the text only after TestConn succeeds, then closes with DialogResult.OK. TestConn
''' builds an ISHDB, whose constructor already runs the LANG probe, then opens and closes it. A
''' constructor exception fills m_Error for the error box; if OpenConnection returns False without
''' throwing, m_Error keeps its previous value.
''' </summary>
Public Class frm_Settings


    Private m_Error As String

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        If TestConn(tbConnStr.Text) Then
            My.Settings.ConnectionStr = tbConnStr.Text
            My.Settings.Save()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MsgBox("Fehler im ConnectionString:" & Environment.NewLine & m_Error, MsgBoxStyle.Critical, "Ungültiger ConnectionString")
        End If

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function TestConn(conStr As String) As Boolean
        Dim found As Boolean = False

        Try
            Dim conn As New ISHDB(conStr)
            If conn.OpenConnection Then
                conn.CloseConnection()
                found = True
            End If
        Catch ex As Exception
            m_Error = ex.Message
            Return False
        End Try

        Return found
    End Function

    Private Sub frm_Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        tbConnStr.Text = My.Settings.ConnectionStr
    End Sub
End Class
