''' <summary>
''' Collects the options for a block and attribute update and stores each one in the application
''' settings as soon as it changes. Load copies the stored settings into the controls. Each
''' checkbox, the folder picker and the two warning-layer boxes then write their value back and call
''' Save at once, so the settings hold the latest valid entry. After the dialog closes, the caller
''' reads DataIsOK, which is true only when Start was clicked and the folder box names an existing
''' directory. An entry that fails its check leaves the stored value unchanged, for example a colour
''' index outside 1 to 255.
''' </summary>
Public Class F_Main
    ''' <summary>
    ''' Only CMD_Start_Click sets this. It stays False when the dialog is closed any other way, and
    ''' DataIsOK then returns False.
    ''' </summary>
    Private pDialogExitedWithOK As Boolean = False

    Private Sub F_Main_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A stored folder that no longer exists is not shown, so the box keeps its designer text.
        If My.Computer.FileSystem.DirectoryExists(My.Settings.AppForm_BlockBaseDir) = True Then
            Me.TXT_BlockBaseDir.Text = My.Settings.AppForm_BlockBaseDir
        End If
        ' Assigning Checked raises the matching CheckedChanged handler when the value differs.
        ' That handler writes the same value back and saves.
        Me.CHK_SearchDir_IncludeSubDirs.Checked = My.Settings.AppForm_BlockSubDirSearch
        Me.CHK_UpdateAllDrawings.Checked = My.Settings.AppForm_UpdateAllDrawings

        Me.CHK_AttUpdate_Value.Checked = My.Settings.AppForm_AttUpdateValue
        Me.CHK_AttUpdate_TextHeight.Checked = My.Settings.AppForm_AttUpdateTextHeight
        Me.CHK_AttUpdate_TextScale.Checked = My.Settings.AppForm_AttUpdateTextScale
        Me.CHK_AttUpdate_TextPosition.Checked = My.Settings.AppForm_AttUpdatePosition
        Me.CHK_AttUpdate_TextRotation.Checked = My.Settings.AppForm_AttUpdateRotation

        If My.Settings.AppForm_WarningLayerName.Length > 0 Then
            Me.TXT_WarningLayer_Name.Text = My.Settings.AppForm_WarningLayerName
        Else
            ' A blank stored name (Mono saves an unchanged setting as empty) takes the name shown.
            My.Settings.AppForm_WarningLayerName = Me.TXT_WarningLayer_Name.Text
        End If
        ' Only 1 to 255 are copied into the box. A stored 0 or any out-of-range value leaves the
        ' designer text in place.
        If My.Settings.AppForm_WarningLayerColorIndex > 0 AndAlso My.Settings.AppForm_WarningLayerColorIndex < 256 Then
            Me.TXT_WarningLayer_ColorIndex.Text = My.Settings.AppForm_WarningLayerColorIndex.ToString
        End If

    End Sub
    Friend ReadOnly Property DataIsOK As Boolean
        Get
            ' Each check runs only if the one before passed. For example, if Start was clicked but
            ' the box holds only spaces, the trimmed length is 0 and the result is False.
            DataIsOK = Me.pDialogExitedWithOK
            If DataIsOK = True Then DataIsOK = Me.TXT_BlockBaseDir.Text.Trim.Length > 0
            If DataIsOK = True Then DataIsOK = My.Computer.FileSystem.DirectoryExists(Me.TXT_BlockBaseDir.Text)
        End Get
    End Property

    Private Sub CMD_BlockBaseDir_Select_Click(sender As Object, e As EventArgs) Handles CMD_BlockBaseDir_Select.Click
        Dim MyFileDialog As FolderBrowserDialog = Nothing

        Try
            MyFileDialog = New FolderBrowserDialog

            ' The dialog opens in the current folder only when the box names an existing one.
            ' Otherwise it opens at its own default.
            If Me.TXT_BlockBaseDir.Text.Length > 0 Then
                If My.Computer.FileSystem.DirectoryExists(Me.TXT_BlockBaseDir.Text) = True Then
                    MyFileDialog.SelectedPath = Me.TXT_BlockBaseDir.Text
                End If
            End If
            MyFileDialog.ShowNewFolderButton = False

            If MyFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The folder is saved only on OK with an existing path. Cancel leaves both the box
                ' and the settings unchanged.
                If My.Computer.FileSystem.DirectoryExists(MyFileDialog.SelectedPath) Then
                    Me.TXT_BlockBaseDir.Text = MyFileDialog.SelectedPath
                    My.Settings.AppForm_BlockBaseDir = MyFileDialog.SelectedPath
                    My.Settings.Save()
                End If
            End If

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error during DirectorySelect", "TORTERIO.F_Main.CMD_AcScript_FileOpen_Click", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
        End Try
    End Sub

    Private Sub CHK_SearchDir_IncludeSubDirs_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_SearchDir_IncludeSubDirs.CheckedChanged
        My.Settings.AppForm_BlockSubDirSearch = Me.CHK_SearchDir_IncludeSubDirs.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_UpdateAllDrawings_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UpdateAllDrawings.CheckedChanged
        My.Settings.AppForm_UpdateAllDrawings = Me.CHK_UpdateAllDrawings.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_AttUpdate_Value_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AttUpdate_Value.CheckedChanged
        My.Settings.AppForm_AttUpdateValue = Me.CHK_AttUpdate_Value.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_AttUpdate_TextHeight_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AttUpdate_TextHeight.CheckedChanged
        My.Settings.AppForm_AttUpdateTextHeight = Me.CHK_AttUpdate_TextHeight.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_AttUpdate_TextScale_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AttUpdate_TextScale.CheckedChanged
        My.Settings.AppForm_AttUpdateTextScale = Me.CHK_AttUpdate_TextScale.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_AttUpdate_TextPosition_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AttUpdate_TextPosition.CheckedChanged
        My.Settings.AppForm_AttUpdatePosition = Me.CHK_AttUpdate_TextPosition.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_AttUpdate_TextRotation_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AttUpdate_TextRotation.CheckedChanged
        My.Settings.AppForm_AttUpdateRotation = Me.CHK_AttUpdate_TextRotation.Checked
        My.Settings.Save()
    End Sub

    Private Sub TXT_WarningLayer_Name_TextChanged(sender As Object, e As EventArgs) Handles TXT_WarningLayer_Name.TextChanged
        ' The designer's default text is set before the stored settings are read: it is not saved.
        If Not Me.IsHandleCreated Then Exit Sub
        ' A blank or spaces-only name is not saved, so the stored name stays as it was.
        If Me.TXT_WarningLayer_Name.Text.Trim.Length > 0 Then
            My.Settings.AppForm_WarningLayerName = Me.TXT_WarningLayer_Name.Text.Trim
            My.Settings.Save()
        End If
    End Sub
    Private Sub TXT_WarningLayer_ColorIndex_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TXT_WarningLayer_ColorIndex.KeyPress
        ' Only digits and backspace pass. For "a", IndexOf returns -1 and Handled drops the key.
        ' Backspace is in the list so the user can still delete.
        If ("0123456789" & vbBack).IndexOf(e.KeyChar) < 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub TXT_WarningLayer_ColorIndex_TextChanged(sender As Object, e As EventArgs) Handles TXT_WarningLayer_ColorIndex.TextChanged
        If Not Me.IsHandleCreated Then Exit Sub
        ' Val reads the leading digits and gives 0 for an empty box. "12" saves 12, while "", "0"
        ' or "300" fail the range check and the setting keeps its last valid value.
        Dim tmpValue As Integer = CInt(Val(Me.TXT_WarningLayer_ColorIndex.Text))
        If tmpValue > 0 AndAlso tmpValue < 256 Then
            My.Settings.AppForm_WarningLayerColorIndex = CShort(tmpValue)
            My.Settings.Save()
        End If
    End Sub

    Private Sub CMD_Start_Click(sender As Object, e As EventArgs) Handles CMD_Start.Click
        ' The flag is set before the folder check, so DataIsOK still rejects a missing folder
        ' after Start.
        Me.pDialogExitedWithOK = True
        ' The update reads the folder from the settings, so a folder typed into the box is saved here.
        If My.Computer.FileSystem.DirectoryExists(Me.TXT_BlockBaseDir.Text) Then
            My.Settings.AppForm_BlockBaseDir = Me.TXT_BlockBaseDir.Text
            My.Settings.Save()
        End If
    End Sub

End Class
