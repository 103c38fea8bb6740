''' <summary>
''' Splash form that, when clicked, opens InfoLink through the shell if InfoLink is not empty.
''' </summary>
Public Class FSplash
    Public InfoLink As String = ""

    Private Sub FSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub FSplash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        If InfoLink <> String.Empty Then
            System.Diagnostics.Process.Start(InfoLink)
        End If

    End Sub
End Class
