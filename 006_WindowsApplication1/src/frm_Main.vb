''' <summary>
''' Shows the translation table as a grid with one row per word (WB_NR) and one text column per
''' language, and writes grid edits back to the database. Load checks registration and the
''' connection, builds the columns in FillLangCombo, then picks a language, which runs FillDGV to
''' pivot the Knowhow rows into a table cloned from m_dtMatrix. Save walks the bound table's row
''' states and issues inserts or updates cell by cell. m_EnableEvents keeps the combo and filter
''' handlers from reloading while controls are set up, and m_Changes records grid edits for the
''' prompt on close.
''' </summary>
Public Class frm_Main
    ''' <summary>
    ''' Shared database helper for every query. It is created in Load after TestConn succeeds and is
    ''' replaced when the settings dialog returns OK.
    ''' </summary>
    Dim pTranslationDB As ISHDB = Nothing
    ''' <summary>
    ''' Holds only the schema and never rows: one String column "col" &amp; LA_NR per language plus
    ''' WB_NR. FillDGV clones it, and its column order must match the grid's column order.
    ''' </summary>
    Dim m_dtMatrix As New DataTable
    ''' <summary>
    ''' Set by dgv_CellEndEdit, cleared by Save, and checked when the form closes.
    ''' </summary>
    Dim m_Changes As Boolean = False
    ''' <summary>
    ''' True only while btnNewLanguage_Click calls FillLangCombo, so the combo is rebound after the
    ''' new language's columns exist.
    ''' </summary>
    Dim m_NewLang As Boolean = False
    Dim m_EnableEvents As Boolean = False

#Region "Events"
    Private Sub frm_Main_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' If registration fails, the form is disposed and the application ends.
            If TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered("TORTERIO_TranslateMask", "0041", "2", "", False, False, "") = True Then
                ' A throwaway connection is tested first, so the shared helper is only created for
                ' a reachable database.
                If TestConn() Then
                    pTranslationDB = New ISHDB(My.Settings.ConnectionStr)
                    Me.Size = My.Settings.FormSize
                    ' Columns are added by hand in FillLangCombo and bound by position in FillDGV,
                    ' so automatic columns would break that alignment.
                    Me.dgv.AutoGenerateColumns = False
                    FillLangCombo()

                    ' Setting SelectedValue here would otherwise run FillDGV. Instead, the handler
                    ' is called once, explicitly, after events are enabled again.
                    m_EnableEvents = False
                    If My.Settings.SelLanguage = "" AndAlso Me.cbSprachen.DataSource IsNot Nothing Then
                        'Set first Lang if no Lang was selected
                        Me.cbSprachen.SelectedValue = DirectCast(Me.cbSprachen.DataSource, DataTable).Rows(0)(Me.cbSprachen.ValueMember)
                    Else
                        ' The stored text is handed on as the number type of the LA_NR values.
                        Me.cbSprachen.SelectedValue = CLng(My.Settings.SelLanguage)
                    End If
                    m_EnableEvents = True
                    cbSprachen_SelectedValueChanged(Me, EventArgs.Empty)

                    ' Spreads the column widths now that the language columns exist.
                    frm_Main_Resize(Me, EventArgs.Empty)
                Else
                    MsgBox("Fehler beim herstellen der Connection" & Environment.NewLine & "Überprüfen sie den Connectionstring und starten sie die Application neu", MsgBoxStyle.Exclamation, "Unerwarteter Fehler")
                End If
            Else
                MsgBox("Diese Version ist nicht regstriert.", MsgBoxStyle.Critical, "Nicht registriert")
                Me.Dispose()
                End
            End If
        Catch ex As Exception
            MsgBox("Fehler beim Laden" & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Unerwarteter Fehler")
        End Try
    End Sub

    ''' <summary>
    ''' The prompt only follows m_Changes, which is set by grid edits. Size and location are saved
    ''' on every close.
    ''' </summary>
    Private Sub frm_Main_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        If Me.dgv.DataSource IsNot Nothing AndAlso m_Changes Then
            Dim result As DialogResult = MsgBox("Sollen die zuletzt getätigten Änderungen gespeichert werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Änderungen Speichern")
            If result = Windows.Forms.DialogResult.Yes Then
                save()
            End If
        End If

        My.Settings.FormSize = Me.Size
        My.Settings.Location = Me.Location
        My.Settings.Save()
    End Sub

#End Region

#Region "Functions/Methods"
    ''' <summary>
    ''' Returns True only when OpenConnection returns True. Any exception is swallowed and gives
    ''' False. txtFilter_KeyDown also uses this as a check before filtering.
    ''' </summary>
    Private Function TestConn() As Boolean
        Dim bRet As Boolean = False
        Try
            Dim pTestDB As New ISHDB(My.Settings.ConnectionStr)
            If pTestDB.OpenConnection = True Then
                pTestDB.CloseConnection()
                bRet = True
            End If
        Catch ex As Exception
            Debug.Print("Connection Failure")
        End Try

        Return bRet
    End Function

    Private Sub FillLangCombo()
        Dim LangTable As DataTable
        Try
            ' Sorted by language name, so the combo is alphabetical and Load's default is the
            ' alphabetically first language.
            LangTable = pTranslationDB.RunQuery("SELECT LA_NR, LA_Lang FROM Lang ORDER BY LA_Lang")
            If Not LangTable Is Nothing Then
                Me.cbSprachen.DisplayMember = "LA_Lang"
                Me.cbSprachen.ValueMember = "LA_NR"
                ' At startup the combo is bound here with events off. For a new language, binding
                ' waits until the end, so any reload it triggers already finds the new column.
                If Not m_NewLang Then
                    m_EnableEvents = False
                    Me.cbSprachen.DataSource = LangTable
                    m_EnableEvents = True
                End If
            End If

            ' Columns that already exist are skipped, so repeated calls only append new languages.
            For Each row As DataRow In LangTable.Rows
                If Not m_dtMatrix.Columns.Contains("col" & row("LA_NR")) Then
                    m_dtMatrix.Columns.Add("col" & row("LA_NR"), GetType(String)).Caption = row("LA_Lang")

                    dgv.Columns.Add("col" & row("LA_NR"), row("LA_Lang"))
                    ' Header clicks are sorted in code by dgv_ColumnHeaderMouseClick instead.
                    dgv.Columns("col" & row("LA_NR").ToString).SortMode = DataGridViewColumnSortMode.NotSortable
                End If
            Next

            ' WB_NR is added after the first languages, and later languages are appended after it
            ' in both the table and the grid. For example, languages 1 and 2 give col1, col2,
            ' WB_NR; adding language 3 gives col1, col2, WB_NR, col3 in both, so positions still
            ' match.
            If Not m_dtMatrix.Columns.Contains("WB_NR") Then
                m_dtMatrix.Columns.Add("WB_NR")
            End If
            If Not dgv.Columns.Contains("WB_NR") Then
                dgv.Columns.Add("WB_NR", "WB_NR")
                ' Hidden because it only carries the word key that Save needs.
                dgv.Columns("WB_NR").Visible = False
            End If

            If m_NewLang Then
                Me.cbSprachen.DataSource = LangTable
            End If
        Catch ex As Exception
            MsgBox("Fehler beim laden von Daten aus der Datenbank" & vbCrLf & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Unerwarteter Fehler")
        End Try
    End Sub

    Private Sub FillDGV()
        Dim KnowhowTable As DataTable
        Dim dt As DataTable
        Try
            ' The bound table is about to be replaced, so pending edits are offered for saving.
            ' Answering No discards them.
            If Me.dgv.DataSource IsNot Nothing AndAlso TypeOf (Me.dgv.DataSource) Is DataTable Then
                Dim dt_Check As DataTable = DirectCast(Me.dgv.DataSource, DataTable)
                Dim dtChanges As DataTable = dt_Check.GetChanges()
                If Not dtChanges Is Nothing Then
                    Dim result As DialogResult = MsgBox("Daten wurden geändert - wollen Sie die Änderungen speichern?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Speichern...")
                    If result = Windows.Forms.DialogResult.Yes Then
                        save()
                    End If
                End If
            End If

            ' Ordered by WB_NR, so all translations of one word arrive consecutively.
            KnowhowTable = pTranslationDB.RunQuery("Select * From Knowhow where len(WB_TEXT)>0 ORDER BY WB_NR")
            dt = m_dtMatrix.Clone
            Dim nCurWB_NR As Integer = 0

            For Each row As DataRow In KnowhowTable.Rows
                ' Pivots the rows: a new grid row starts when WB_NR changes (or on the first row,
                ' which also covers a WB_NR of 0). Otherwise the text fills another column of the
                ' last row. For example, (5, lang 1), (5, lang 2), (7, lang 1) becomes two rows: 5
                ' with col1 and col2, and 7 with col1 only.
                If nCurWB_NR <> CInt(row("WB_NR").ToString) OrElse dt.Rows.Count = 0 Then
                    If row("WB_Text").ToString.Length > 0 Then
                        nCurWB_NR = row("WB_NR")
                        Dim new_Row As DataRow = dt.NewRow
                        ' Every LA_NR in Knowhow needs a column from FillLangCombo. Otherwise this
                        ' assignment throws and the Catch reports the load as failed.
                        new_Row("col" & row("LA_NR")) = CStr(row("WB_Text"))
                        new_Row("WB_NR") = row("WB_NR")

                        dt.Rows.Add(new_Row)
                    End If
                Else
                    Dim existing_Row As DataRow = dt.Rows(dt.Rows.Count - 1)
                    existing_Row("col" & row("LA_NR")) = CStr(row("WB_Text"))
                End If
            Next

            ' Binds grid columns to table columns by index, which relies on the matching order
            ' kept by FillLangCombo.
            For i As Integer = 0 To Me.dgv.Columns.Count - 1
                Me.dgv.Columns(i).DataPropertyName = dt.Columns(i).ColumnName
            Next

            If chkFilterActive.Checked Then
                Filter(dt)
            End If

            ' Marks every loaded row Unchanged, so Save sees only user edits. Without this, each
            ' row would stay Added and be inserted again.
            dt.AcceptChanges()

            Me.dgv.DataSource = dt

            ' Stores the LA_NR value as text; Load converts it back with CLng.
            My.Settings.SelLanguage = Me.cbSprachen.SelectedValue

            Me.dgv.Sort(dgv.Columns("col" & Me.cbSprachen.SelectedValue.ToString), System.ComponentModel.ListSortDirection.Ascending)
        Catch ex As Exception
            MsgBox("Fehler beim laden von Daten aus der Datenbank" & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Unerwarteter Fehler")
        End Try

    End Sub

    ''' <summary>
    ''' Every header click sorts ascending. Failures are ignored.
    ''' </summary>
    Private Sub dgv_ColumnHeaderMouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv.ColumnHeaderMouseClick
        Try
            Me.dgv.Sort(dgv.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Keeps rows whose selected-language text matches the Like pattern from the stored setting.
    ''' Both sides are uppercased, so matching ignores case. For example, pattern "HA*" keeps "Haus"
    ''' and drops "Tür". The loop runs backwards so RemoveAt does not shift rows that are still to
    ''' be visited.
    ''' </summary>
    Private Sub Filter(ByRef dt As DataTable)
        Dim strColname As String = "col" & Me.cbSprachen.SelectedValue.ToString
        For i As Integer = dt.Rows.Count - 1 To 0 Step -1
            If Not (dt.Rows(i)(strColname).ToString.ToUpper Like My.Settings.astxtFilter.ToUpper) Then
                dt.Rows.RemoveAt(i)
            End If
        Next
        dt.AcceptChanges()
    End Sub

    Private Sub Save()
#Region "Save current cursor and DGV-Settings"
        ' Scroll position, selected cell (X = row, Y = column) and sort column are recorded so
        ' they can be restored after saving.
        Dim nCurrentScrollRow As Integer = Me.dgv.FirstDisplayedScrollingRowIndex
        Dim pCurrentCell As Point = New Point(-1, -1)
        If Me.dgv.SelectedCells.Count > 0 Then
            pCurrentCell = New Point(Me.dgv.SelectedCells(0).RowIndex, Me.dgv.SelectedCells(0).ColumnIndex)
        End If
        Dim strSortColumnName As String = String.Empty
        Dim eSortOrder As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.None
        If Not Me.dgv.SortedColumn Is Nothing Then
            strSortColumnName = Me.dgv.SortedColumn.Name
            eSortOrder = Me.dgv.SortOrder
        End If
#End Region

#Region "SaveProcess..."
        'Disable DGV-Updates
        Me.dgv.SuspendLayout()
        Dim dt As DataTable = Me.dgv.DataSource
        Try

            For Each row As DataRow In dt.Rows
#Region "ModiFied-Rows"
                ' Only cells whose current text differs from the original version are written, so
                ' unchanged languages of an edited word are left alone.
                If row.RowState = DataRowState.Modified Then
                    For Each col As DataColumn In row.Table.Columns
                        If row(col.ColumnName).ToString <> row(col.ColumnName, DataRowVersion.Original).ToString Then
                            Dim strTranslation As String = row(col.ColumnName).ToString
                            ' A cleared translation is stored as a single space rather than an
                            ' empty string.
                            If strTranslation = "" Then
                                strTranslation = " "
                            End If

                            ' Substring(3) strips "col" to get the LA_NR. The query decides
                            ' between INSERT and UPDATE for this word and language.
                            Dim strSQL As String = "SELECT WB_NR FROM Knowhow WHERE WB_NR = " & row("WB_NR") & " And LA_NR = " & col.ColumnName.Substring(3)
                            Dim nRet = pTranslationDB.RunQuery_ExecuteScalar(strSQL)

                            Dim paramList As List(Of Data.Common.DbParameter) = pTranslationDB.createParamList("@ParWB_Text", strTranslation)

                            ' ExecuteScalar returns Nothing when no matching record exists.
                            If nRet Is Nothing Then
                                Dim insertString As String = "INSERT INTO Knowhow (WB_NR, WB_Text, LA_NR) VALUES(" & row("WB_NR") & ", ? ," & col.ColumnName.Substring(3) & ")"
                                pTranslationDB.RunQuery_ExecuteNonQuery(insertString, paramList)
                            Else
                                Dim updateString As String = "UPDATE Knowhow SET [WB_Text] = ? WHERE WB_NR = " & row("WB_NR") & " And LA_NR = " & col.ColumnName.Substring(3)
                                pTranslationDB.RunQuery_ExecuteNonQuery(updateString, paramList)
                            End If
                        End If
                    Next
                End If
#End Region
#Region "Added-Rows"
                ' A new grid line gets max(WB_NR) + 1, queried again for each added row. For
                ' example, a maximum of 41 gives 42, and the next added row then sees 42 and gets
                ' 43. An empty Knowhow table yields a null maximum that CInt cannot convert, so
                ' the Catch reports the save as failed.
                If row.RowState = DataRowState.Added Then
                    Dim dtMAX_Knowhow As DataTable = pTranslationDB.RunQuery("Select max(WB_NR) FROM Knowhow")
                    Dim nWB_NR_MAX As Integer = CInt(dtMAX_Knowhow.Rows(0)(0)) + 1
                    row("WB_NR") = nWB_NR_MAX
                    For Each col As DataColumn In row.Table.Columns
                        If col.ColumnName <> "WB_NR" Then
                            Dim strTranslation As String = row(col.ColumnName).ToString
                            ' Empty cells of a new word are skipped, with no placeholder written.
                            If strTranslation <> "" Then
                                Dim insertParamList As List(Of Data.Common.DbParameter) = pTranslationDB.createParamList("@ParWB_Text", strTranslation)
                                Dim insertString As String = "INSERT INTO Knowhow (WB_NR, WB_Text, LA_NR) VALUES(" & nWB_NR_MAX & ", ? ," & col.ColumnName.Substring(3) & ")"
                                pTranslationDB.RunQuery_ExecuteNonQuery(insertString, insertParamList)
                            End If
                        End If
                    Next
                End If
#End Region
            Next

            pTranslationDB.CloseConnection()
            m_Changes = False
            ' Accepting the changes resets every row to Unchanged, so the next save does not write
            ' them again.
            dt.AcceptChanges()


            'Set CurrentCell to edited text
            If Me.dgv.Rows.Count > nCurrentScrollRow AndAlso nCurrentScrollRow > 0 Then
                Me.dgv.FirstDisplayedScrollingRowIndex = nCurrentScrollRow
            End If

            ' The saved point holds the row in X and the column in Y, while the grid indexer takes
            ' the column first.
            If Me.dgv.Rows.Count > pCurrentCell.X AndAlso pCurrentCell.X > 0 Then
                For Each c As DataGridViewCell In Me.dgv.SelectedCells
                    c.Selected = False
                Next
                Me.dgv(pCurrentCell.Y, pCurrentCell.X).Selected = True
            End If

            Dim eOrder As System.ComponentModel.ListSortDirection
            ' Any other order, including None, becomes Descending, but it is only applied when a
            ' sort column was recorded.
            If eSortOrder = Windows.Forms.SortOrder.Ascending Then
                eOrder = System.ComponentModel.ListSortDirection.Ascending
            Else
                eOrder = System.ComponentModel.ListSortDirection.Descending
            End If

            If strSortColumnName <> String.Empty Then
                Me.dgv.Sort(Me.dgv.Columns(strSortColumnName), eOrder)
            End If

        Catch ex As Exception
            MsgBox("Fehler beim Speichern in die Datenbank" & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Unerwarteter Fehler")
        Finally
            ' Runs on both success and failure, so the connection is closed and layout resumed
            ' even after an error.
            pTranslationDB.CloseConnection()
            Me.dgv.ResumeLayout()
        End Try

#End Region

    End Sub
#End Region

#Region "Objects"
    ''' <summary>
    ''' Reloads the grid for the chosen language and moves that language's column to the far left.
    ''' </summary>
    Private Sub cbSprachen_SelectedValueChanged(sender As Object, e As System.EventArgs) Handles cbSprachen.SelectedValueChanged
        Try
            If m_EnableEvents Then
                If cbSprachen.SelectedValue IsNot Nothing Then
                    FillDGV()
                    If dgv.Columns.Count > 0 Then
                        dgv.Columns("col" & cbSprachen.SelectedValue.ToString).DisplayIndex = 0
                    End If
                End If
            End If
        Catch ex As Exception
            Debug.Print("Error changing language" & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub btnSpeichern_Click(sender As System.Object, e As System.EventArgs) Handles btnSpeichern.Click
        Save()
    End Sub

    Private Sub btnNewLanguage_Click(sender As System.Object, e As System.EventArgs) Handles btnNewLanguage.Click
        Dim new_langForm As New frm_NewLanguage
        Try
            Dim result As DialogResult = new_langForm.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
                'save changes

                Dim dtMAX_Lang As DataTable = pTranslationDB.RunQuery("SELECT max(LA_NR) FROM Lang")
                ' The new LA_NR is the current maximum + 1. The two ? placeholders are filled in
                ' list order: short name, then full name.
                Dim insertString As String = "INSERT INTO Lang (LA_NR, LA_Kurz, LA_Lang) VALUES(" & CInt(dtMAX_Lang.Rows(0)(0)) + 1 & ", ? ,?)"
                Dim paramList As List(Of Data.Common.DbParameter) = pTranslationDB.createParamList("@ParLA_Kurz", new_langForm.tbKurzbez.Text)
                paramList.AddRange(pTranslationDB.createParamList("@ParLA_Lang", new_langForm.tbSprache.Text))
                pTranslationDB.RunQuery_ExecuteNonQuery(insertString, paramList)
                ' Makes FillLangCombo rebind the combo after adding the new language's columns.
                m_NewLang = True
                FillLangCombo()
                m_NewLang = False

            End If
        Catch ex As Exception
            MsgBox("Fehler beim speichern in die Datenbank." & vbCrLf & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Unerwarteter Fehler")
        End Try
        new_langForm.Dispose()
    End Sub

    ''' <summary>
    ''' Has no Handles clause. It reloads only when a language name is shown.
    ''' </summary>
    Private Sub ckbFilterEmpty_CheckedChanged(sender As Object, e As System.EventArgs)
        If cbSprachen.Text <> "" Then
            FillDGV()
        End If
    End Sub

    ''' <summary>
    ''' Caps input at 255 characters, and flags any finished edit with a value as a change for the
    ''' close prompt.
    ''' </summary>
    Private Sub dgv_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellEndEdit
        Try
            If dgv.SelectedCells(0).Value IsNot Nothing Then
                If dgv.SelectedCells(0).Value.ToString.Length > 255 Then
                    MsgBox("Text zu lange! Maximal Zeichenanzahl 255", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Ungültige Eingabe")
                    dgv.SelectedCells(0).Value = dgv.SelectedCells(0).Value.ToString.Substring(0, 255)
                End If
                m_Changes = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the same 255-character cap. The truncating assignment raises this event again, but
    ''' the second pass finds 255 characters and stops.
    ''' </summary>
    Private Sub dgv_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellValueChanged
        Try
            If dgv.SelectedCells(0).Value IsNot Nothing Then
                If dgv.SelectedCells(0).Value.ToString.Length > 255 Then
                    MsgBox("Text zu lange! Maximal Zeichenanzahl 255", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Ungültige Eingabe")
                    dgv.SelectedCells(0).Value = dgv.SelectedCells(0).Value.ToString.Substring(0, 255)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frm_Main_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        Try
            Me.dgv.SuspendLayout()
            For Each c As DataGridViewColumn In dgv.Columns
                ' Divides by the column count minus one because the WB_NR column is hidden. For
                ' example, a width of 800 with a 41-pixel row header and 3 columns gives (800 − 41
                ' − 27) / 2 = 366 per column.
                c.Width = (dgv.Width - dgv.RowHeadersWidth - 27) / (dgv.Columns.Count - 1)
            Next
            Me.dgv.ResumeLayout()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnSettings_Click(sender As System.Object, e As System.EventArgs) Handles btnSettings.Click
        Try
            Dim new_SettingsForm As New frm_Settings
            Dim result As DialogResult = new_SettingsForm.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
                ' After the dialog confirms, the helper is rebuilt with the stored connection
                ' string, without running TestConn.
                pTranslationDB = New ISHDB(My.Settings.ConnectionStr)
            End If
            new_SettingsForm.Dispose()
        Catch ex As Exception
            Debug.Print("Error setting ConnectionString")
        End Try
    End Sub

    ''' <summary>
    ''' Suppressed while Load sets up controls; otherwise it reloads with or without the filter.
    ''' </summary>
    Private Sub chkFilterActive_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkFilterActive.CheckedChanged
        If m_EnableEvents Then
            FillDGV()
        End If
    End Sub

    Private Sub txtFilter_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtFilter.KeyDown
        ' If the filter is off, Enter ticks it only when the connection test succeeds, and the
        ' tick itself reloads through chkFilterActive_CheckedChanged. If the filter is already on,
        ' the grid is reloaded directly.
        If e.KeyCode = Keys.Enter Then
            If Me.chkFilterActive.Checked = False Then
                Me.chkFilterActive.Checked = TestConn()
            Else
                FillDGV()
            End If
        End If
    End Sub

    Private Sub txtFilter_TextChanged(sender As Object, e As System.EventArgs) Handles txtFilter.TextChanged

    End Sub

#End Region

End Class
