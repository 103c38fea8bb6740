''' <summary>
''' What the tests share: a SQLite database made from 006's Schema.sql with a few languages and texts,
''' frm_Main started the way its Load goes on behind the licence check, and a driver for dialogs.
''' </summary>
Friend Module TestEnv
    Friend ReadOnly Property Settings As WindowsApplication1.My.MySettings
        Get
            Return WindowsApplication1.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' New database file from the shipped schema: languages 1 Deutsch, 2 Englisch, 7 Franzoesisch and
    ''' texts 1 (all three), 2 (no French yet) and 5. Returns its connection string.
    ''' </summary>
    Friend Function NewDatabase(Optional withData As Boolean = True) As String
        Dim strConn As String = "Data Source=" & Path.Combine(Path.GetTempPath(), "TranslateMask_" & Guid.NewGuid.ToString("N") & ".db")
        Dim strSQL As String = ""
        If withData Then
            strSQL = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")) &
                "INSERT INTO Lang VALUES (1, 'DE', 'Deutsch'), (2, 'EN', 'Englisch'), (7, 'FR', 'Franzoesisch');" &
                "INSERT INTO Knowhow VALUES (1, 'Haus', 1), (1, 'House', 2), (1, 'Maison', 7), (2, 'Baum', 1), (2, 'Tree', 2), (5, 'Hausboot', 1), (5, 'Houseboat', 2);"
        Else
            strSQL = "CREATE TABLE Other (X INTEGER);"
        End If
        Using conn As New SQLiteConnection(strConn)
            conn.Open()
            Using cmd As New SQLiteCommand(strSQL, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return strConn
    End Function

    Friend Sub DeleteDatabase(strConn As String)
        File.Delete(strConn.Substring("Data Source=".Length))
    End Sub

    Friend Function Query(strConn As String, strSQL As String) As Object
        Using conn As New SQLiteConnection(strConn)
            conn.Open()
            Using cmd As New SQLiteCommand(strSQL, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' frm_Main as its Load leaves it once TORTERIO_isregistered has passed: the steps after the
    ''' check, in the same order, on the same private members. The check itself is not touched. A
    ''' message box on the way fails the test. Without strConn it starts from the stored settings.
    ''' </summary>
    Friend Function OpenMain(Optional strConn As String = Nothing) As frm_Main
        If strConn IsNot Nothing Then
            Settings.ConnectionStr = strConn
            Settings.SelLanguage = ""
            Settings.astxtFilter = "*"
            Settings.asFilterActive = False
        End If
        Dim frm As New frm_Main
        Assert.Empty(RunWithDialogs(
            Sub()
                SetField(frm, "pTranslationDB", New ISHDB(Settings.ConnectionStr))
                frm.Size = Settings.FormSize
                frm.dgv.AutoGenerateColumns = False
                CallPrivate(frm, "FillLangCombo")
                SetField(frm, "m_EnableEvents", False)
                If Settings.SelLanguage = "" AndAlso frm.cbSprachen.DataSource IsNot Nothing Then
                    frm.cbSprachen.SelectedValue = DirectCast(frm.cbSprachen.DataSource, DataTable).Rows(0)(frm.cbSprachen.ValueMember)
                Else
                    frm.cbSprachen.SelectedValue = CLng(Settings.SelLanguage)
                End If
                SetField(frm, "m_EnableEvents", True)
                CallPrivate(frm, "cbSprachen_SelectedValueChanged", frm, EventArgs.Empty)
            End Sub))
        Return frm
    End Function

    Friend Sub SetField(obj As Object, name As String, value As Object)
        obj.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(obj, value)
    End Sub

    Friend Sub CallPrivate(obj As Object, name As String, ParamArray args() As Object)
        Try
            obj.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(obj, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    ''' <summary>
    ''' Runs action while a timer hands every open dialog to onDialog (True: handled). Message boxes it
    ''' leaves are closed and returned as "title: text", so an unexpected message fails a test instead
    ''' of blocking it.
    ''' </summary>
    Friend Function RunWithDialogs(action As Action, Optional onDialog As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Dim lstMessages As New List(Of String)
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                     If onDialog IsNot Nothing AndAlso onDialog(f) Then Continue For
                                     If f.GetType.Name = "MessageBoxForm" Then
                                         Dim fText As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                         lstMessages.Add(f.Text & ": " & If(fText Is Nothing, "", fText.GetValue(f)))
                                         f.Close()
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Try
            action()
        Finally
            tmr.Stop()
            tmr.Dispose()
        End Try
        Return lstMessages
    End Function
End Module
