<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of frm_Main on a database from the shipped schema, begun behind the licence check.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable
    ''' <summary>
    ''' Each test instance gets a new database from the shipped schema, deleted in Dispose.
    ''' </summary>
    Private ReadOnly pConn As String = NewDatabase()

    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteDatabase(pConn)
    End Sub

    Private Function Grid(frm As frm_Main) As DataTable
        Return DirectCast(frm.dgv.DataSource, DataTable)
    End Function

    Private Function GridRow(frm As frm_Main, nWB_NR As Integer) As DataRow
        ' The number is compared as text. Index 0 throws when no row has that WB_NR.
        Return Grid(frm).Select("WB_NR = '" & nWB_NR & "'")(0)
    End Function

    <Fact>
    Public Sub Load_FillsLanguagesAndOneGridRowPerText()
        Dim frm As frm_Main = OpenMain(pConn)

        Dim dtLang As DataTable = frm.cbSprachen.DataSource
        Assert.Equal({"Deutsch", "Englisch", "Franzoesisch"}, dtLang.Rows.Cast(Of DataRow).Select(Function(r) r("LA_Lang").ToString))
        Assert.Equal(1L, CLng(frm.cbSprachen.SelectedValue))
        ' There is one column per language, named col plus LA_NR, and the hidden WB_NR key is
        ' last. A text without a translation holds DBNull.
        Assert.Equal({"col1", "col2", "col7", "WB_NR"}, frm.dgv.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.DataPropertyName))
        Assert.False(frm.dgv.Columns("WB_NR").Visible)
        Assert.Equal({"1", "2", "5"}, Grid(frm).Rows.Cast(Of DataRow).Select(Function(r) r("WB_NR").ToString).OrderBy(Function(s) s))
        Assert.Equal("Maison", GridRow(frm, 1)("col7"))
        Assert.Equal("Tree", GridRow(frm, 2)("col2"))
        Assert.True(IsDBNull(GridRow(frm, 2)("col7")))
    End Sub

    <Fact>
    Public Sub ChosenLanguage_ComesBackSelectedAtTheNextStart()
        Dim frm As frm_Main = OpenMain(pConn)
        frm.cbSprachen.SelectedIndex = 1
        ' The FormClosed handler saves the chosen language, and Reload reads the saved settings
        ' back before the next start.
        CallPrivate(frm, "frm_Main_FormClosed", frm, New FormClosedEventArgs(CloseReason.UserClosing))
        frm.Dispose()
        Settings.Reload()

        frm = OpenMain()
        Assert.Equal("Englisch", frm.cbSprachen.Text)
        ' After the restart the DefaultView is expected in the order 1, 5, 2, not in number order.
        Assert.Equal({"1", "5", "2"}, Grid(frm).DefaultView.Cast(Of DataRowView).Select(Function(r) r("WB_NR").ToString))
    End Sub

    <Fact>
    Public Sub Filter_KeepsOnlyRowsWhoseSelectedLanguageMatches()
        Dim frm As frm_Main = OpenMain(pConn)
        Settings.astxtFilter = "haus*"
        ' The filter applies to the selected first language, so haus* keeps texts 1 and 5.
        ' GetChanges being Nothing shows that filtering left no pending edits.
        Assert.Empty(RunWithDialogs(Sub() frm.chkFilterActive.Checked = True))

        Assert.Equal({"1", "5"}, Grid(frm).Rows.Cast(Of DataRow).Select(Function(r) r("WB_NR").ToString).OrderBy(Function(s) s))
        Assert.Null(Grid(frm).GetChanges)
    End Sub

    <Fact>
    Public Sub Save_WritesEditedCellAsUpdateAndNewLanguageCellAsInsert()
        Dim frm As frm_Main = OpenMain(pConn)
        ' Changing an existing cell must become an UPDATE, and filling a DBNull language cell an
        ' INSERT. Text 2 then has three rows, text 1 is untouched, and no changes remain.
        GridRow(frm, 2)("col2") = "Trees"
        GridRow(frm, 2)("col7") = "Arbre"
        Assert.Empty(RunWithDialogs(Sub() CallPrivate(frm, "Save")))

        Assert.Equal("Trees", Query(pConn, "SELECT WB_Text FROM Knowhow WHERE WB_NR = 2 AND LA_NR = 2"))
        Assert.Equal("Arbre", Query(pConn, "SELECT WB_Text FROM Knowhow WHERE WB_NR = 2 AND LA_NR = 7"))
        Assert.Equal(3L, Query(pConn, "SELECT count(*) FROM Knowhow WHERE WB_NR = 2"))
        Assert.Equal("Haus", Query(pConn, "SELECT WB_Text FROM Knowhow WHERE WB_NR = 1 AND LA_NR = 1"))
        Assert.Null(Grid(frm).GetChanges)
    End Sub

    <Fact>
    Public Sub Save_GivesNewRowMaxNumberPlusOne()
        Dim frm As frm_Main = OpenMain(pConn)
        ' The highest WB_NR is 5, so the new row gets 6. Each filled language cell gives one
        ' Knowhow row, which makes two.
        Dim row As DataRow = Grid(frm).NewRow
        row("col1") = "Tuer"
        row("col2") = "Door"
        Grid(frm).Rows.Add(row)
        Assert.Empty(RunWithDialogs(Sub() CallPrivate(frm, "Save")))

        Assert.Equal("Tuer", Query(pConn, "SELECT WB_Text FROM Knowhow WHERE WB_NR = 6 AND LA_NR = 1"))
        Assert.Equal("Door", Query(pConn, "SELECT WB_Text FROM Knowhow WHERE WB_NR = 6 AND LA_NR = 2"))
        Assert.Equal(2L, Query(pConn, "SELECT count(*) FROM Knowhow WHERE WB_NR = 6"))
        Assert.Equal("6", row("WB_NR").ToString)
    End Sub

    <Fact>
    Public Sub NewLanguage_IsInsertedWithMaxNumberPlusOneAndGetsItsColumn()
        Dim frm As frm_Main = OpenMain(pConn)
        Dim lstHandled As New List(Of Boolean)
        Dim lstMessages As List(Of String) = RunWithDialogs(
            Sub() CallPrivate(frm, "btnNewLanguage_Click", frm, EventArgs.Empty),
            Function(f)
                Dim frmNew As frm_NewLanguage = TryCast(f, frm_NewLanguage)
                If frmNew Is Nothing Then Return False
                ' the short name takes three letters; backspace still corrects it
                frmNew.tbKurzbez.Text = "ITA"
                For Each cKey As Char In {"X"c, ChrW(8)}
                    Dim eKey As New KeyPressEventArgs(cKey)
                    CallPrivate(frmNew, "tbKurzbez_KeyPress", frmNew.tbKurzbez, eKey)
                    lstHandled.Add(eKey.Handled)
                Next
                frmNew.tbSprache.Text = "Italienisch"
                frmNew.tbKurzbez.Text = "IT"
                frmNew.OK_Button.PerformClick()
                Return True
            End Function)

        Assert.Empty(lstMessages)
        ' With three letters already in the box, X is refused as Handled and backspace is let
        ' through. The new language gets LA_NR 8, one above the highest number 7, and its own
        ' column col8.
        Assert.Equal({True, False}, lstHandled)
        Assert.Equal("Italienisch", Query(pConn, "SELECT LA_Lang FROM Lang WHERE LA_NR = 8 AND LA_Kurz = 'IT'"))
        Assert.Equal(4, DirectCast(frm.cbSprachen.DataSource, DataTable).Rows.Count)
        Assert.Equal("Italienisch", frm.dgv.Columns("col8").HeaderText)
    End Sub

    <Fact>
    Public Sub Settings_RefusesConnectionWithoutLangTable()
        ' This second database has no Lang table, so the settings dialog must refuse it, keep
        ' pConn and show exactly one message.
        Dim strBad As String = NewDatabase(False)
        Settings.ConnectionStr = pConn
        Dim frm As New frm_Settings
        Dim bClicked As Boolean = False
        Dim lstMessages As List(Of String) = RunWithDialogs(
            Sub() frm.ShowDialog(),
            Function(f)
                If f IsNot frm Then Return False
                If Not bClicked Then
                    bClicked = True
                    frm.tbConnStr.Text = strBad
                    ' Clicked after this tick: the timer does not tick again while its handler runs.
                    frm.BeginInvoke(New Action(AddressOf frm.OK_Button.PerformClick))
                End If
                Return True
            End Function)

        Assert.Equal(pConn, Settings.ConnectionStr)
        Assert.Single(lstMessages)
        Assert.StartsWith("Ungültiger ConnectionString", lstMessages(0))
        DeleteDatabase(strBad)
    End Sub
End Class

''' <summary>
''' ISHDB on SQLite: the rules the jobs rest on.
''' </summary>
Public Class ISHDBTests
    Implements IDisposable
    Private ReadOnly pConn As String = NewDatabase()
    ''' <summary>
    ''' Each test gets its own database and ISHDB, and the connection is closed before the file is
    ''' deleted.
    ''' </summary>
    Private ReadOnly pDB As New ISHDB(pConn)

    Public Sub Dispose() Implements IDisposable.Dispose
        pDB.CloseConnection()
        DeleteDatabase(pConn)
    End Sub

    <Fact>
    Public Sub RunQuery_RewritesLenForSQLite()
        ' LEN is rewritten for SQLite: two first-language texts have four characters.
        Dim dt As DataTable = pDB.RunQuery("SELECT WB_NR FROM Knowhow WHERE LA_NR = 1 AND LEN(WB_Text) = 4")
        Assert.NotNull(dt)
        Assert.Equal(2, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub RunQuery_ExecuteNonQuery_GivesMinusOneOnBadSQL()
        ' Bad SQL gives -1 instead of an exception. The valid update reports one row per language
        ' of text 1, which is three.
        Assert.Equal(-1, pDB.RunQuery_ExecuteNonQuery("UPDATE NoSuchTable SET X = 1", Nothing))
        Assert.Equal(3, pDB.RunQuery_ExecuteNonQuery("UPDATE Knowhow SET WB_Text = WB_Text WHERE WB_NR = 1", Nothing))
    End Sub

    <Fact>
    Public Sub TestConnection_ReportsADatabaseThatIsGone()
        ' An empty string means the connection works; once the file is deleted, an error text
        ' comes back.
        Assert.Equal("", pDB.TestConnection)
        DeleteDatabase(pConn)
        Assert.StartsWith("Error connecting to database", pDB.TestConnection)
    End Sub
End Class
