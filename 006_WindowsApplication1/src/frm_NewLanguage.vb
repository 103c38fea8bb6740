''' <summary>
''' Dialog that takes a language name and a short designation, letting only ASCII letters, space and
''' backspace be typed and capping the short form at three characters; OK closes with
''' DialogResult.OK only when both boxes hold text.
''' </summary>
Public Class frm_NewLanguage

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        ' Either box being empty blocks closing with a warning; a box holding only spaces counts
        ' as filled.
        If tbSprache.Text.Length < 1 Or tbKurzbez.Text.Length < 1 Then
            MsgBox("Ein oder mehrere benötigte Angaben wurden nicht ausgefüllt.", MsgBoxStyle.Exclamation, "Sprache konnte nicht hinzugefügt werden")
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub tbSprache_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbSprache.KeyPress
        ' Codes 65–90 and 97–122 are A–Z and a–z, 8 is backspace, 32 space; empty cases let the
        ' key through, while anything else, umlauts included, is swallowed.
        Select Case Asc(e.KeyChar)
            Case 8, 32
            Case 65 To 90
            Case 97 To 122
            Case Else
                e.Handled = True
        End Select
    End Sub

    Private Sub tbKurzbez_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbKurzbez.KeyPress
        ' Same letter filter as the language box, applied before the length cap.
        Select Case Asc(e.KeyChar)
            Case 8, 32
            Case 65 To 90
            Case 97 To 122
            Case Else
                e.Handled = True
        End Select

        ' Length is read before the key lands, so three characters fit; after that every key
        ' but backspace is dropped.
        If tbKurzbez.Text.Length > 2 AndAlso Asc(e.KeyChar) <> 8 Then
            e.Handled = True
        End If
    End Sub

End Class
