' Reads every .log and .dlog file in one folder, parses license lines in one of two vendor formats
' chosen by each file's first line, and sends the resulting rows to the database between
' BeginTransaction and CommitTransaction. For each file, OptimizedLogAll registers the file, reads
' the stored last second and its rows so already stored lines are skipped, and builds LogRowsDT
' with per app license counts. It then sorts those rows, spreads same-minute Bricsys rows with
' TimingChecker, adds DUMMY rows through CreateDummy and sends the result. Token positions live in
' the shared ElemIdx fields, which SetElementIndexes must set before a file's lines are read.
Imports System.Data.SqlClient
Imports SellaRio.DbLayer
Imports System.IO

Module LogToDB
    Const OnlyAllowOneLicensePerUser As Boolean = True
    ''' <summary>
    ''' A file's vendor is chosen by whether its first line contains one of these two strings; the
    ''' Autodesk test runs first, so a line containing both counts as Autodesk.
    ''' </summary>
    Const WHAT_A_LOGFILE_HAS_TO_CONTAIN_TO_BE_CONSIDERED_AUTOCAD As String = "lmgrd"
    Const WHAT_A_LOGFILE_HAS_TO_CONTAIN_TO_BE_CONSIDERED_BRICSCAD As String = "bricsys"
    ''' <summary>
    ''' In the second pass these prefixes go in front of the AppID of DENIED and UNSUPPORTED rows,
    ''' so those rows are counted and tracked under keys of their own in LicenseCounter and
    ''' CancelOut, apart from the plain app id.
    ''' </summary>
    Public Const UNSUPP As String = "Unsupported_"
    Public Const DEND As String = "Denied_"
    ''' <summary>
    ''' Because this is True, every parsed app id loses its first five characters before use; an app
    ''' id shorter than five characters makes Substring throw.
    ''' </summary>
    Public ReadOnly TrimAllNumbers As Boolean = True
    Public ReadOnly ALLNMBRS As Char() = New Char() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}

    ''' <summary>
    ''' All members are Shared, so this acts as one global table of token positions for the current
    ''' vendor; SetElementIndexes rewrites it for each file, and AMNT_INTERESTING is the fewest
    ''' space-separated tokens a line needs before it is looked at.
    ''' </summary>
    Structure ElemIdx
        Public Shared TIME As Integer
        Public Shared ACTION As Integer
        Public Shared APPID As Integer
        Public Shared USER_PC As Integer
        Public Shared USER_PC_US As Integer
        Public Shared ADDITINFO_DENIED As Integer
        Public Shared ADDITINFO_UNSUPPORTED As Integer
        Public Shared ADDITINFO_WARNING As Integer
        Public Shared ADDITINFO As Integer
        Public Shared TIMESTAMP_TEXT As Integer
        Public Shared TIMESTAMP_F As Integer
        Public Shared TIMESTAMP_TIME As Integer
        Public Shared TIMESTAMP_DAY As Integer
        Public Shared TIMESTAMP_MONTH As Integer
        Public Shared TIMESTAMP_YEAR As Integer
        Public Shared TIMESTAMP_F_DAY As Integer
        Public Shared TIMESTAMP_F_MONTH As Integer
        Public Shared TIMESTAMP_F_YEAR As Integer
        Public Shared USER As Integer
        Public Shared PC As Integer
        Public Shared AMNT_INTERESTING As Integer
    End Structure

    ''' <summary>
    ''' Each extension is searched separately with the pattern "*" plus the extension, top directory
    ''' only, so the file list holds all .log files before all .dlog files.
    ''' </summary>
    Public FileExtensionsToRead As String() = New String() {".log", ".dlog"}

    ''' <summary>
    ''' Processes the files in order; one file's rows are built, adjusted and sent before the next
    ''' file starts. LicenseCounter, LicensesUserCounter, AsOf, currCAD and LastCancelOutRow are
    ''' declared once here, so they carry over from file to file. Nothing is committed until the
    ''' last file is done.
    ''' </summary>
    Public Sub OptimizedLogAll(ByRef tLogFilePath As String)
        Dim LogLines As String()
        Dim tIndex As Integer
        Dim FileID As Integer
        Dim AsOf As DateTime
        Dim LastCancelOutRow As DataRow
        LogHandler.LogInfo(GetType(LogToDB), "LogToDB Started.")
        Dim LicenseCounter As New Dictionary(Of String, Integer) 'if the value >0 its in, if <0 its out
        ' Keyed by "user@host:appid"; True means that user on that host holds the app, False that
        ' it was checked in. Counting one app's True keys gives LicensesInUse, so repeated OUT
        ' lines from the same user and host count once.
        Dim LicensesUserCounter As New Dictionary(Of String, Boolean)
        ' Matched against the whole action token, colon included, so a token such as "OUT" without
        ' the colon, or "OUT:x", does not make a line interesting.
        Dim InterestingActions As New List(Of String)
        InterestingActions.Add("OUT:")
        InterestingActions.Add("IN:")
        InterestingActions.Add("DENIED:")
        InterestingActions.Add("UNSUPPORTED:")
        InterestingActions.Add("Warning:")

        'Using the DataTable in memory is probably faster than doing it in the DB.
        Dim LogRowsDT As New DataTable
        ' LogRowsDT holds the parsed rows of the current file; TargetDT, the dummy rows and the
        ' parameters sent later all reuse this column set, copying values by ItemArray position.
        Dim LogDateColumn As New DataColumn
        Dim ActionColumn As New DataColumn
        Dim AppIDColumn As New DataColumn
        Dim UsernameColumn As New DataColumn
        Dim ComputernameColumn As New DataColumn
        Dim AdditInfoColumn As New DataColumn
        Dim FileIDColumn As New DataColumn
        Dim INOUTColumn As New DataColumn
        Dim LicensesInUseColumn As New DataColumn
        Dim SourceColumn As New DataColumn
        Dim UnnecessaryColumn As New DataColumn
        LogDateColumn.ColumnName = "LogDate"
        LogDateColumn.DataType = GetType(DateTime)
        LogRowsDT.Columns.Add(LogDateColumn)
        ActionColumn.ColumnName = "Action"
        ActionColumn.DataType = GetType(String)
        LogRowsDT.Columns.Add(ActionColumn)
        AppIDColumn.ColumnName = "AppID"
        AppIDColumn.DataType = GetType(String)
        LogRowsDT.Columns.Add(AppIDColumn)
        UsernameColumn.ColumnName = "Username"
        UsernameColumn.DataType = GetType(String)
        LogRowsDT.Columns.Add(UsernameColumn)
        ComputernameColumn.ColumnName = "Computername"
        ComputernameColumn.DataType = GetType(String)
        LogRowsDT.Columns.Add(ComputernameColumn)
        AdditInfoColumn.ColumnName = "AdditInfo"
        AdditInfoColumn.DataType = GetType(String)
        LogRowsDT.Columns.Add(AdditInfoColumn)
        FileIDColumn.ColumnName = "FileID"
        FileIDColumn.DataType = GetType(Integer)
        LogRowsDT.Columns.Add(FileIDColumn)
        INOUTColumn.ColumnName = "INOUT"
        INOUTColumn.DataType = GetType(Integer)
        LogRowsDT.Columns.Add(INOUTColumn)
        LicensesInUseColumn.ColumnName = "LicensesInUse"
        LicensesInUseColumn.DataType = GetType(Integer)
        LogRowsDT.Columns.Add(LicensesInUseColumn)
        SourceColumn.ColumnName = "Source"
        SourceColumn.DataType = GetType(String)
        LogRowsDT.Columns.Add(SourceColumn)
        UnnecessaryColumn.ColumnName = "Unnecessary"
        UnnecessaryColumn.DataType = GetType(Boolean)
        LogRowsDT.Columns.Add(UnnecessaryColumn)
        ' This placeholder matches no Case in SetElementIndexes and neither vendor test, so until
        ' a first line names a vendor the ElemIdx fields keep their previous values, all zero on
        ' the first file.
        Dim currCAD As String = "If you can read this, I ****ed up"
        ' Copied into the Unnecessary column of each parsed row; the second pass reassigns it for
        ' each row it handles.
        Dim Unnecessary As Boolean = False
        Dim inout As Integer
        Dim LicensesInUse As Integer
        Dim formatProvider As New System.Globalization.DateTimeFormatInfo()
        formatProvider.FullDateTimePattern = "MM/dd/yyyy HH:mm:ss.mmm.fff"
        Dim YYYY_MM_DD As New Text.StringBuilder()
        ' Holds the date part, year-month-day, that is joined with each line's time. Autodesk
        ' TIMESTAMP and Server's lines, Bricsys date tokens and the midnight step replace it, and
        ' it is not reset between files.
        YYYY_MM_DD.Append("0001-01-01")
        Dim FilesInfo As New List(Of String)
        For Each FileExt In FileExtensionsToRead
            For Each file In My.Computer.FileSystem.GetFiles(tLogFilePath, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*" & FileExt)
                FilesInfo.Add(file)
            Next
        Next
        ' Joins the file names with line breaks for the log message, leaving no break after the
        ' last one.
        Dim tResStr As String = ""
        For Each e In FilesInfo
            tResStr += Path.GetFileName(e)
            If e <> FilesInfo.Last Then
                tResStr += vbNewLine
            End If
        Next
        LogHandler.LogInfo(GetType(LogToDB), "Found " & FilesInfo.Count.ToString & " Interesting Logfiles:" & vbNewLine & tResStr)
        Dim ErrorFlag As Boolean = False
        ' Every file registration and row insert below happens after this call and before the
        ' commit or rollback at the end.
        BeginTransaction()
        For Each tAFile As String In FilesInfo
            ' Emptied for each file so a previous file's rows are not sent again; from the second
            ' file on this is the sorted copy made after parsing.
            LogRowsDT.Clear()
            LogHandler.LogInfo(GetType(LogToDB), "Checking if " & Path.GetFileName(tAFile) & " needs to be read")
            Dim tFileInfo As FileInfo = New FileInfo(tAFile)
            Dim tFileLastWrite As DateTime = tFileInfo.LastWriteTime()
            Dim ContinueWithLogfile As Boolean = False
            Dim IsInDBalready As Boolean = False
            ' Nothing here is DateTime.MinValue. It stays so when the lookup throws, because the
            ' empty Catch swallows the error, and the file is then treated as new and inserted
            ' rather than updated.
            Dim fileLastWriteTimeFromDB As DateTime = Nothing
            Dim LookupSucceeded As Boolean = True
            ' This starts as the file's creation year. It is the year given to Bricsys
            ' dates written without one.
            Dim tCurrentYear As Integer = tFileInfo.CreationTime.Year()
            Dim tNowMonth As Integer = tFileInfo.CreationTime.Month()
            Dim tLastMonth As Integer = tFileInfo.CreationTime.Month()
            LogHandler.LogInfo(GetType(LogToDB), "Getting " & Path.GetFileName(tAFile) & "'s LastWriteTime fromDB")
            Try
                fileLastWriteTimeFromDB = GetLastWriteTimeFromDB(tAFile)
            Catch ex As Exception
            End Try
            If fileLastWriteTimeFromDB = Nothing Then
                LookupSucceeded = False
                ContinueWithLogfile = True
            End If

            If LookupSucceeded Then
                IsInDBalready = True
                ' ContinueWithLogfile is set only when the stored write time is older than the
                ' file's; an unchanged time leaves it False.
                If fileLastWriteTimeFromDB < tFileLastWrite Then
                    ContinueWithLogfile = True
                End If
            End If


            ' The Or True makes this branch run for every file, so each file is read, registered
            ' again and parsed whatever the lookup found.
            If (ContinueWithLogfile) Or (True) Then
                LogHandler.LogInfo(GetType(LogToDB), "Computing " & Path.GetFileName(tAFile) & ".")
                'Read in file:
                Dim tAStream As New FileStream(tAFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim ReadInLines As New List(Of String)
                Using sr As New StreamReader(tAStream)
                    While Not sr.EndOfStream
                        ReadInLines.Add(sr.ReadLine)
                    End While
                End Using
                LogLines = ReadInLines.ToArray
                Dim ParameterList As New List(Of SqlParameter)
                ' The full path and last write time are the only values given to UpdateFileInDB or
                ' InsertFileIntoDB.
                ParameterList.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "FileNameFullPath"), tAFile))
                ParameterList.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "LastWrite"), tFileLastWrite))
                ' The file row is written before its FileID is read, so new rows get that FileID.
                If IsInDBalready Then
                    'UPDATE FILE IN DB
                    UpdateFileInDB(ParameterList)
                Else
                    InsertFileIntoDB(ParameterList)
                End If
                Dim i As Integer = 0
                ' UsedDateTime stays Nothing when no last second is stored, when the stored value
                ' is DateTime.MinValue or when its lookup throws; then every line of the file is
                ' taken.
                Dim LastSecondFromDB As DateTime = Nothing
                Dim UsedDateTime As Nullable(Of DateTime) = Nothing 'Start at 0
                LogHandler.LogInfo(GetType(LogToDB), "Getting " & Path.GetFileName(tAFile) & "'s FileID from DB")
                Try
                    ' If the lookup throws, the run stops, so no row takes another file's FileID.
                    FileID = GetCurrFileIDFromDB(tAFile)
                Catch any As Exception
                    Throw
                End Try
                Try
                    LastSecondFromDB = GetLastSecondFromDB(FileID)
                    If Not LastSecondFromDB = Nothing Then
                        UsedDateTime = LastSecondFromDB
                    End If
                Catch ex As Exception
                End Try
                Dim ReadInLicenseTable As DataTable
                Try
                    ' If this lookup throws, ReadInLicenseTable stays Nothing and no parsed line
                    ' is matched against stored rows.
                    ReadInLicenseTable = GetLastSecondRowsFromDB(FileID) 'Read in the rows of the data base. used later for comparison.
                Catch ex As Exception
                End Try

                ' The vendor is decided by the first line only. If that line has neither marker,
                ' or the file is empty, currCAD keeps the value from the previous file.
                If LogLines.FirstOrDefault?.Contains(WHAT_A_LOGFILE_HAS_TO_CONTAIN_TO_BE_CONSIDERED_AUTOCAD) Then
                    currCAD = "Autodesk"
                ElseIf LogLines.FirstOrDefault?.Contains(WHAT_A_LOGFILE_HAS_TO_CONTAIN_TO_BE_CONSIDERED_BRICSCAD) Then
                    currCAD = "Bricsys"
                End If
                ' Must run before the split tokens below are read, since every ElemIdx position
                ' used in the loop comes from here.
                SetElementIndexes(currCAD)
                For tIndex = 0 To LogLines.Length - 1
                    Dim LineDT As DateTime = Nothing
                    Dim line As String = LogLines(tIndex).Trim
                    ' Split on single spaces, so two spaces in a row give an empty token and shift
                    ' every later position; the ElemIdx positions only fit lines with single
                    ' spacing after the leading Trim.
                    Dim items As String() = line.Split(" ")
                    ' Shorter lines are skipped entirely, including the date and AsOf updates.
                    ' Autodesk lines need three tokens, Bricsys lines four.
                    If items.Length >= ElemIdx.AMNT_INTERESTING Then
                        If currCAD = "Bricsys" Then
                            ' Only Bricsys lines whose first token starts with a digit carry a
                            ' date; they update the month, the year and YYYY_MM_DD, and other
                            ' lines reuse the last date.
                            If Char.IsNumber(items(ElemIdx.TIMESTAMP_TIME)(0)) Then
                                tLastMonth = tNowMonth
                                ' The month is read from the first token, so "12/31" gives 12. A
                                ' month lower than the previous dated line's means a new year has
                                ' begun: 12/31 followed by 01/02 raises tCurrentYear by one. The
                                ' file's first line never raises it.
                                tNowMonth = items(ElemIdx.TIMESTAMP_TIME).Split("/")(ElemIdx.TIMESTAMP_MONTH)
                                If (tNowMonth < tLastMonth) AndAlso tIndex > 0 Then
                                    tCurrentYear += 1
                                End If
                                ' A five character time such as "10:15" becomes "10:15:00", so it
                                ' parses to a whole minute; TimingChecker later separates rows
                                ' that land on the same minute.
                                If items(ElemIdx.TIME).Length = 5 Then
                                    items(ElemIdx.TIME) = items(ElemIdx.TIME) & ":00"
                                End If
                                ' A five character date such as "03/07" gets "/" and tCurrentYear
                                ' appended; a date token that already carries a year keeps it.
                                If items(ElemIdx.TIMESTAMP_TIME).Length = 5 Then
                                    items(ElemIdx.TIMESTAMP_TIME) = items(ElemIdx.TIMESTAMP_TIME) & "/" & tCurrentYear
                                End If
                                ' The date token is split again on "/" and reassembled as
                                ' year-month-day from positions 2, 0 and 1.
                                Dim BricsTimeSplit As String() = items.GetValue(ElemIdx.TIMESTAMP_TIME).ToString.Split("/")
                                YYYY_MM_DD.Clear()
                                YYYY_MM_DD.Append(BricsTimeSplit.GetValue(ElemIdx.TIMESTAMP_YEAR))
                                YYYY_MM_DD.Append("-")
                                YYYY_MM_DD.Append(BricsTimeSplit.GetValue(ElemIdx.TIMESTAMP_MONTH))
                                YYYY_MM_DD.Append("-")
                                YYYY_MM_DD.Append(BricsTimeSplit.GetValue(ElemIdx.TIMESTAMP_DAY))
                            End If
                        End If
                        Dim success As Boolean = True
                        ' If the time token does not start with a digit, success stays True and
                        ' LineDT keeps its default value, which takes no midnight step.
                        If Char.IsNumber(items.GetValue(ElemIdx.TIME).Chars(0)) Then
                            ' Date and time are joined as text and parsed by the current culture's
                            ' rules; a failed parse drops the line before any action, timestamp or
                            ' AsOf handling.
                            success = DateTime.TryParse(String.Format("{0} {1}", YYYY_MM_DD.ToString, items.GetValue(ElemIdx.TIME).ToString), LineDT)
                        End If
                        If Not success Then Continue For
                        ' AsOf is the date and time of the last line that had a numeric time. When
                        ' this line's hour is lower, as with 23:59:58 followed by 0:00:03, the
                        ' time is moved to the next day and YYYY_MM_DD moves with it, so later
                        ' lines keep the new date. AsOf starts at hour 0 and is not reset between
                        ' files.
                        If LineDT <> Nothing AndAlso LineDT.Hour < AsOf.Hour Then
                            LineDT = LineDT.AddDays(1)
                            YYYY_MM_DD.Clear()
                            YYYY_MM_DD.Append(String.Format("{0}-{1}-{2}", LineDT.Year, LineDT.Month, LineDT.Day))
                        End If
                        If InterestingActions.Any(Function(iAction) iAction = items.GetValue(ElemIdx.ACTION)) Then 'Only check for what is relevant
                            Dim tWouldBeTransaction As Boolean = True
                            ' Lines dated before UsedDateTime are skipped; lines on or after it go
                            ' on and are compared with the stored rows below.
                            If (UsedDateTime Is Nothing) OrElse (LineDT >= UsedDateTime) Then
                                Dim tAction As String = items.GetValue(ElemIdx.ACTION).ToString.TrimEnd(":"c)
                                Dim tAppID As String
                                ' Autodesk app ids are one token with its surrounding double
                                ' quotes removed; Bricsys app ids are two tokens joined with a
                                ' space.
                                If currCAD = "Autodesk" Then tAppID = items.GetValue(ElemIdx.APPID).ToString.Trim(""""c)
                                If currCAD = "Bricsys" Then tAppID = items.GetValue(ElemIdx.APPID).ToString & " " & items.GetValue(ElemIdx.APPID + 1).ToString


                                If TrimAllNumbers Then tAppID = tAppID.Substring(5)
                                Dim tAdditInfo As String = " "
                                ' These picks are replaced for both vendors further down: Autodesk
                                ' rebuilds the text from a run of tokens, and Bricsys starts again
                                ' from an empty string.
                                Select Case tAction
                                    Case "DENIED"
                                        tAdditInfo = items.GetValue(ElemIdx.ADDITINFO_DENIED)
                                    Case "UNSUPPORTED"
                                        tAdditInfo = items.GetValue(ElemIdx.ADDITINFO_UNSUPPORTED)
                                    Case "Warning"
                                        tAdditInfo = items.GetValue(ElemIdx.ADDITINFO_WARNING)
                                End Select
                                Dim tLUser As String = String.Empty
                                Dim tLHost As String = String.Empty
                                If currCAD = "Autodesk" Then
                                    Dim tAdditInfoSb As New Text.StringBuilder
                                    If CType(items.GetValue(ElemIdx.ACTION), String).Contains("UNSUPPORTED") Then
                                        Try
                                            ' The loop indexes past the end of items. GetValue
                                            ' throws once the index leaves the array, and the
                                            ' empty Catch ends the loop, so the text is every
                                            ' token from ADDITINFO_UNSUPPORTED on, each followed
                                            ' by a space.
                                            For i6 As Integer = 0 To items.Length - 1
                                                tAdditInfoSb.Append(items.GetValue(ElemIdx.ADDITINFO_UNSUPPORTED + i6))
                                                tAdditInfoSb.Append(" ")
                                            Next
                                        Catch ex6 As Exception
                                        End Try
                                        ' UNSUPPORTED lines carry user@host at a later position
                                        ' than other actions; splitting on "@" gives the user at
                                        ' USER and the host at PC.
                                        Dim splUserPc As String() = items.GetValue(ElemIdx.USER_PC_US).ToString.Split("@"c)
                                        tLUser = splUserPc.GetValue(ElemIdx.USER)
                                        tLHost = splUserPc.GetValue(ElemIdx.PC)
                                    ElseIf items.GetValue(ElemIdx.ACTION).Contains("Warning") Then
                                        Try
                                            For i7 As Integer = 0 To items.Length - 1
                                                tAdditInfoSb.Append(items.GetValue(ElemIdx.ADDITINFO_WARNING + i7))
                                                tAdditInfoSb.Append(" ")
                                            Next
                                        Catch ex7 As Exception
                                        End Try
                                    Else
                                        Try
                                            ' For OUT, IN and DENIED lines, tokens from
                                            ' ADDITINFO_DENIED onward become the text, and
                                            ' user@host is read from USER_PC.
                                            If items.Length >= ElemIdx.ADDITINFO_DENIED Then
                                                For i2 As Integer = 0 To items.Length - 1
                                                    tAdditInfoSb.Append(items.GetValue(ElemIdx.ADDITINFO_DENIED + i2))
                                                    tAdditInfoSb.Append(" ")
                                                Next
                                            End If
                                        Catch ex5 As Exception
                                        End Try
                                        Dim splUserPc As String() = items.GetValue(ElemIdx.USER_PC).ToString.Split("@"c)
                                        tLUser = splUserPc.GetValue(ElemIdx.USER)
                                        tLHost = splUserPc.GetValue(ElemIdx.PC)
                                    End If
                                    tAdditInfo = tAdditInfoSb.ToString
                                ElseIf currCAD = "Bricsys" Then
                                    tAdditInfo = String.Empty

                                    ' A Bricsys token starting with "(" at the app id position
                                    ' begins a bracketed note. Tokens are gathered up to the first
                                    ' one ending in ")", each preceded by a space, so the text
                                    ' starts with a space.
                                    If items(ElemIdx.ADDITINFO)(0) = "("c Then
                                        Dim i2 As Integer
                                        For i2 = ElemIdx.ADDITINFO To items.Length - 1
                                            tAdditInfo += " " + items(i2)
                                            If items(i2).ToCharArray.Last = ")"c Then
                                                Exit For
                                            End If
                                        Next
                                        ' The note shifts the following tokens by i2 - ADDITINFO +
                                        ' 1 places. A one-token note "(x)" ends at i2 = 4, a shift
                                        ' of 1, so user@host is read from position 8 and the app
                                        ' id from positions 5 and 6. This app id is set after the
                                        ' five character trim, so it keeps all its characters.
                                        Dim splUserPc As String() = items.GetValue(ElemIdx.USER_PC + i2 - ElemIdx.ADDITINFO + 1).ToString.Split("@"c)
                                        tLUser = splUserPc.GetValue(ElemIdx.USER)
                                        tLHost = splUserPc.GetValue(ElemIdx.PC)

                                        tAppID = items.GetValue(ElemIdx.APPID + i2 - ElemIdx.ADDITINFO + 1).ToString & " " & items.GetValue(ElemIdx.APPID + i2 - ElemIdx.ADDITINFO + 2).ToString
                                    Else
                                        Dim splUserPc As String() = items.GetValue(ElemIdx.USER_PC).ToString.Split("@"c)
                                        tLUser = splUserPc.GetValue(ElemIdx.USER)
                                        tLHost = splUserPc.GetValue(ElemIdx.PC)
                                    End If
                                End If

                                ' Any exception raised while comparing, for example when i has
                                ' reached the row count, is swallowed, and the line is then kept
                                ' as new.
                                Try
                                    ' Walks the stored rows of the last second in order with i. A
                                    ' line equal to row i in LogDate, Action, AppID, Username and
                                    ' Computername is not added, and i moves on; a mismatch leaves
                                    ' i in place, so matches must come in the stored rows' order.
                                    If Not ReadInLicenseTable Is Nothing Then
                                        If ReadInLicenseTable.Rows.Count > 0 Then
                                            If Not i > (ReadInLicenseTable.Rows.Count) Then
                                                Dim tRow As DataRow = ReadInLicenseTable.Rows(i)
                                                If LineDT = CDate(tRow("LogDate")) Then
                                                    If tAction = tRow("Action") Then
                                                        Dim tAppIDcheck As Boolean = False
                                                        If tAppID = tRow("AppID") Then
                                                            tAppIDcheck = True
                                                        End If
                                                        If tAppIDcheck Then
                                                            If tLUser = tRow("Username") Then
                                                                If tLHost = tRow("Computername") Then
                                                                    'Checks if everything is the same, the last second, as last time. so the OUT-checked DUDE should not be inserted.
                                                                    tWouldBeTransaction = False
                                                                    i += 1
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch ex4 As Exception
                                End Try


                                ' Only lines not matched above change the counters and produce a
                                ' row.
                                If tWouldBeTransaction Then
                                    ' OUT adds 1, IN subtracts 1 and anything else adds 0 to this
                                    ' app id's running total in LicenseCounter.
                                    inout = InOutValueOf(tAction)
                                    If LicenseCounter.ContainsKey(tAppID) = False Then
                                        LicenseCounter.Add(tAppID, 0)
                                    End If
                                    LicenseCounter(tAppID) += inout
                                    'MODE: PER-LOG-PER-PC PER APP. 
                                    '0=Nothing, 1=One Per PC, but different users count. 2=One Per User (PCs dont matter.)
                                    Select Case 1
                                        Case 0
                                            LicensesInUse = LicenseCounter(tAppID)
                                        Case 1
                                            ' With user u1, host h1 and app id X the key is
                                            ' "u1@h1:X". An existing key changes only on IN or
                                            ' OUT. A new key is created only by IN or OUT, since
                                            ' Warning is excluded and DENIED and UNSUPPORTED give
                                            ' 0.
                                            Dim tUserKey As String = tLUser + "@" + tLHost + ":" + tAppID
                                            If LicensesUserCounter.ContainsKey(tUserKey) Then
                                                If tAction = "IN" Then
                                                    LicensesUserCounter(tUserKey) = False
                                                ElseIf tAction = "OUT" Then
                                                    LicensesUserCounter(tUserKey) = True
                                                End If
                                            Else
                                                If Not tAction = "Warning" Then
                                                    If Not inout = 0 Then

                                                        If tAction = "IN" Then
                                                            LicensesUserCounter.Add(tUserKey, False)
                                                        ElseIf tAction = "OUT" Then
                                                            LicensesUserCounter.Add(tUserKey, True)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' Counts this app id's keys that are True: u1 and u2
                                            ' both OUT on X give 2, and u1 checking in then gives
                                            ' 1. The app id part is whatever follows the key's
                                            ' last colon.
                                            Dim tLicensesNow As Integer = 0
                                            For Each tKey As String In LicensesUserCounter.Keys
                                                Dim tAppIDPart As String = tKey.Split(":").Last
                                                If tAppIDPart = tAppID Then
                                                    If LicensesUserCounter(tKey) = True Then
                                                        tLicensesNow += 1
                                                    End If
                                                End If
                                            Next
                                            LicensesInUse = tLicensesNow
                                    End Select

                                    ' The row keeps the plain app id; the DENIED and UNSUPPORTED
                                    ' prefixes are added in the second pass.
                                    Dim tCurrentRow As DataRow = LogRowsDT.NewRow
                                    tCurrentRow.Item("LogDate") = LineDT
                                    tCurrentRow.Item("Action") = tAction
                                    tCurrentRow.Item("AppID") = tAppID
                                    tCurrentRow.Item("Username") = tLUser
                                    tCurrentRow.Item("Computername") = tLHost
                                    tCurrentRow.Item("AdditInfo") = tAdditInfo
                                    tCurrentRow.Item("FileID") = FileID
                                    tCurrentRow.Item("INOUT") = inout
                                    tCurrentRow.Item("LicensesInUse") = LicensesInUse
                                    tCurrentRow.Item("Source") = currCAD
                                    tCurrentRow.Item("Unnecessary") = Unnecessary
                                    LogRowsDT.Rows.Add(tCurrentRow)
                                End If
                            End If
                        ElseIf CStr(items.GetValue(ElemIdx.TIMESTAMP_TEXT)).Contains("TIMESTAMP") AndAlso currCAD = "Autodesk" Then
                            'Set Timestamp depending on CAD
                            'this is dependant on the software.
                            Dim LastThere As String() = items.GetValue(ElemIdx.TIMESTAMP_TIME).ToString.Split("/"c)
                            YYYY_MM_DD.Clear()
                            YYYY_MM_DD.Append(LastThere.GetValue(ElemIdx.TIMESTAMP_YEAR))
                            YYYY_MM_DD.Append("-")
                            YYYY_MM_DD.Append(LastThere.GetValue(ElemIdx.TIMESTAMP_MONTH))
                            YYYY_MM_DD.Append("-")
                            YYYY_MM_DD.Append(LastThere.GetValue(ElemIdx.TIMESTAMP_DAY))
                        ElseIf CStr(items.GetValue(ElemIdx.TIMESTAMP_F)).Contains("Server's") AndAlso currCAD = "Autodesk" Then
                            'Set Timestamp depending on CAD
                            'this is dependant on the software.
                            YYYY_MM_DD.Clear()
                            YYYY_MM_DD.Append(items.GetValue(ElemIdx.TIMESTAMP_F_YEAR))
                            YYYY_MM_DD.Append("-")
                            YYYY_MM_DD.Append(Month(CType(String.Format("1/{0}/1970", items.GetValue(ElemIdx.TIMESTAMP_F_MONTH).ToString), Date)))
                            YYYY_MM_DD.Append("-")
                            YYYY_MM_DD.Append(items.GetValue(ElemIdx.TIMESTAMP_F_DAY))
                        End If
                        ' Every line with a numeric time, interesting or not, becomes the new AsOf
                        ' for the next line's midnight check. DateTime.Parse throws on text it
                        ' cannot read, and nothing in this sub catches that.
                        If Char.IsNumber(items.GetValue(ElemIdx.TIME).Chars(0)) Then
                            AsOf = DateTime.Parse(String.Format("{0} {1}", YYYY_MM_DD.ToString, items.GetValue(ElemIdx.TIME).ToString))
                        End If

                    End If
                Next
                LogHandler.LogInfo(GetType(LogToDB), "Finished Computing " & Path.GetFileName(tAFile) & ".")
            End If

            ' Sorting by LogDate gives the order that TimingChecker, the one second scans and
            ' CancelOut rely on; ToTable returns a new table that replaces LogRowsDT.
            Dim dataView As DataView = New DataView(LogRowsDT)
            dataView.Sort = String.Format("{0} ASC", "LogDate")
            LogRowsDT = dataView.ToTable
            ' Only Bricsys files are spread, since their times were padded to whole minutes.
            If currCAD = "Bricsys" Then
                TimingChecker(LogRowsDT)
            End If

            ' TargetDT gets the same columns and no rows. Its DefaultView sort does not reorder
            ' Rows, so rows stay in the order they were added, and the seed rows remain at the
            ' start.
            Dim TargetDT As DataTable = LogRowsDT.Clone
            TargetDT.DefaultView.Sort = "LogDate ASC"
            ' Each stored row whose AppID is already a key of LicenseCounter is copied once into
            ' SeedRowsDT and then to the start of TargetDT. While present, these rows raise
            ' TargetDT's row count and take part in CreateDummy's duplicate checks; they are
            ' deleted before sending.
            Dim HighestLicTable As DataTable = GetLastLicenseRows()

            Dim SeedRowsDT As DataTable = HighestLicTable.Clone
            For Each StoredRow As DataRow In HighestLicTable.Rows
                For Each tKEY As String In LicenseCounter.Keys
                    If StoredRow("AppID") = tKEY Then
                        Dim SeedRow As DataRow = SeedRowsDT.Rows.Add()
                        ' ItemArray copies by position, so the stored rows must have the same
                        ' column order as LogRowsDT.
                        SeedRow.ItemArray = StoredRow.ItemArray
                        Exit For
                    End If
                Next
            Next
            For Each SeedRow As DataRow In SeedRowsDT.Rows
                Dim TargetRow As DataRow = TargetDT.Rows.Add()
                TargetRow.ItemArray = SeedRow.ItemArray
            Next
            Dim DeniedOrUnsupported As Boolean = False
            Dim NoEarlierDate As DateTime = Nothing
            ' CancelOut is rebuilt for each file and maps each app id, prefix included, to the row
            ' last kept for it; the row it replaces supplies the old LicensesInUse for the leading
            ' dummy.
            Dim CancelOut As New Dictionary(Of String, DataRow)
            For Each row As DataRow In LogRowsDT.Rows
                DeniedOrUnsupported = False
                Unnecessary = False
                ' DENIED and UNSUPPORTED rows are checked for an OUT of the same plain app id
                ' within one second either side. A DENIED X at 10:15:03 with an OUT X at 10:15:04
                ' is marked Unnecessary; an OUT at 10:15:05 does not mark it.
                If (row.Item("Action") = "DENIED") Or (row.Item("Action") = "UNSUPPORTED") Then
                    DeniedOrUnsupported = True
                End If
                Dim rowLogDate As DateTime = row("LogDate")
                If DeniedOrUnsupported Then
                    Dim tIndexNow As Object = LogRowsDT.Rows.IndexOf(row)
                    Dim tAppIDUseful As String = row.Item("AppID")
                    ' LogRowsDT is sorted by LogDate, so the forward scan can stop at the first
                    ' row more than one second later.
                    For iForward As Object = tIndexNow To LogRowsDT.Rows.Count - 1
                        Dim tRowOther As DataRow = LogRowsDT.Rows(iForward)
                        If CDate(tRowOther.Item("LogDate")) > rowLogDate.AddSeconds(1) Then 'This should get done anyway because it will break if the time is over. but could return true
                            Exit For
                        End If
                        If tAppIDUseful = CStr(tRowOther.Item("AppID")) Then
                            If tRowOther.Item("Action").Equals("OUT") Then
                                Unnecessary = True
                                row.Item("Unnecessary") = Unnecessary
                            End If
                        End If
                    Next
                    For iBackward As Object = tIndexNow To 0 Step -1 'Same thing I did earlier, but backwards and one second earlier.
                        Dim tRowOther As DataRow = LogRowsDT.Rows(iBackward)
                        If CDate(tRowOther.Item("LogDate")) < rowLogDate.AddSeconds(-1) Then 'This should get done anyway because it will break if the time is over. but could return true
                            Exit For
                        End If
                        If tAppIDUseful = CStr(tRowOther.Item("AppID")) Then
                            If tRowOther.Item("Action").Equals("OUT") Then
                                Unnecessary = True
                                row.Item("Unnecessary") = Unnecessary
                            End If
                        End If
                    Next
                End If
                ' The prefix is added after both scans, so the scans compare plain app ids.
                If row.Item("Action") = "DENIED" Then
                    row.Item("AppID") = DEND & row.Item("AppID")
                ElseIf row.Item("Action") = "UNSUPPORTED" Then
                    row.Item("AppID") = UNSUPP & row.Item("AppID")
                End If
                ' The counter is updated here under the possibly prefixed app id; DENIED and
                ' UNSUPPORTED add 0, so their prefixed keys are only created.
                inout = InOutValueOf(row.Item("Action"))
                If LicenseCounter.ContainsKey(row.Item("AppID")) = False Then
                    LicenseCounter.Add(row.Item("AppID"), 0)
                End If
                LicenseCounter(row.Item("AppID")) += inout
                Dim tAppIDAlt As String = row.Item("AppID")
                Dim tBackup As DateTime = NoEarlierDate
                ' CancelOut is only filled or updated while TargetDT already holds at least two
                ' rows, seeds and earlier rows included. Rows handled before that get no leading
                ' dummy unless they are DENIED or UNSUPPORTED.
                Dim tLastIndex As Object = TargetDT.Rows.Count - 1
                If tLastIndex >= 1 Then
                    If CancelOut.ContainsKey(tAppIDAlt) Then
                        ' Once an app id's kept row is a Warning it is never replaced, so later
                        ' rows of that app id get no leading dummy from this path.
                        If CancelOut(tAppIDAlt)("Action") <> "Warning" Then
                            tBackup = CancelOut(tAppIDAlt)("LogDate") 'maybe changed
                            ' The replaced row is kept so CreateDummy can copy its LicensesInUse.
                            ' This variable belongs to the whole sub and is never cleared between
                            ' rows or files. With DeniedOrUnsupported True, CreateDummy never reads it.
                            LastCancelOutRow = CancelOut(tAppIDAlt)
                            CancelOut(tAppIDAlt) = row 'maybe changed
                        End If
                    Else
                        CancelOut.Add(tAppIDAlt, row)
                    End If
                End If
                ' tBackup differs from NoEarlierDate only
                ' when CancelOut held an earlier row for this app id, because that variable is
                ' never assigned and keeps its default. In that case a DUMMY row 50 ms before this
                ' row repeats the earlier LicensesInUse, so the stored count stays at the old
                ' level until just before the change. DENIED and UNSUPPORTED rows always get this
                ' leading dummy.
                If (Not tBackup.Equals(NoEarlierDate) AndAlso row("Action") <> "Warning") Or DeniedOrUnsupported Then
                    CreateDummy(TargetDT, row, LastCancelOutRow, -50, DeniedOrUnsupported)
                End If
                ' The real row follows its leading dummy. A DENIED or UNSUPPORTED row shows 1 in
                ' use between two dummies set to 0: DENIED at 10:15:03.000 gives DUMMY
                ' 10:15:02.950 with 0, the DENIED row with 1, and DUMMY 10:15:03.050 with 0.
                Dim TargetNewRow As DataRow = TargetDT.Rows.Add
                TargetNewRow.ItemArray = row.ItemArray
                If DeniedOrUnsupported Then
                    TargetNewRow.Item("LicensesInUse") = 1
                    CreateDummy(TargetDT, row, LastCancelOutRow, 50, DeniedOrUnsupported)
                End If
            Next

            ' The seed rows were the first rows added to TargetDT, so deleting the row at position
            ' 0 once per seed removes them; AcceptChanges then finalizes the deletions before the
            ' rows are read again.
            Dim HowManyItems As Integer = SeedRowsDT.Rows.Count
            If HowManyItems > 0 Then
                For iIndex As Integer = 0 To HowManyItems - 1
                    TargetDT.Rows(0).Delete()
                Next
                TargetDT.AcceptChanges()
            End If

            ' Collects the lowest negative LicensesInUse for each app id among the rows to send:
            ' values -2 and -3 for one app id keep -3. Values of 0 or above are ignored.
            Dim MinimalInUse As New Dictionary(Of String, Integer)
            For Each row As DataRow In TargetDT.Rows
                If CInt(row("LicensesInUse")) < 0 Then
                    If MinimalInUse.ContainsKey(row("AppID")) Then
                        If row("LicensesInUse") < MinimalInUse(row("AppID")) Then
                            MinimalInUse(row("AppID")) = row("LicensesInUse")
                        End If
                    Else
                        MinimalInUse.Add(row("AppID"), row("LicensesInUse"))
                    End If
                End If
            Next
            LogHandler.LogInfo(GetType(LogToDB), "Sending " & Path.GetFileName(tAFile) & "'s Data to DB")
            Try
                For Each row As DataRow In TargetDT.Rows
                    Dim ParameterList2 As New List(Of SqlParameter)
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "LogDate"), row("LogDate")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "Action"), row("Action")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "AppID"), row("AppID")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "Username"), row("Username")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "Computername"), row("Computername")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "AdditInfo"), row("AdditInfo")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "FileID"), row("FileID")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "INOUT"), row("INOUT")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "LicensesInUse"), row("LicensesInUse")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "Source"), row("Source")))
                    ParameterList2.Add(New Data.SqlClient.SqlParameter(String.Format("@{0}", "Unnecessary"), row("Unnecessary")))
                    SendDataRowToDB(ParameterList2)
                Next
                ' Once all of the file's rows are sent, RaiseLicensesInUse receives each app id
                ' with its lowest negative value, before the commit or rollback.
                If Not MinimalInUse.Count = 0 Then
                    For Each tKV As KeyValuePair(Of String, Integer) In MinimalInUse
                        RaiseLicensesInUse(tKV.Key, tKV.Value)
                        LogHandler.LogInfo(GetType(LogToDB), String.Format("Had to raise values for {0} by {1}", tKV.Key, tKV.Value))
                    Next
                End If
            Catch ex5 As Exception
                ' The transaction spans all files, so one failed send rolls back everything.
                ' ErrorFlag keeps the final commit from running, and the error goes to the caller.
                RollbackTransaction()
                ErrorFlag = True
                Throw
            End Try

            LogHandler.LogInfo(GetType(LogToDB), "Finished Computing all Files.")

        Next
        ' Commits once for all files; an exception from a failed send leaves through the Throw
        ' before this line is reached.
        If ErrorFlag = False Then
            Call CommitTransaction()
        End If
    End Sub


    ''' <summary>
    ''' Appends a DUMMY copy of tSourceRow to tTargetData, shifted by tDelayInMilliseconds and with
    ''' an empty AdditInfo. It removes the copy again when an earlier row already matches it;
    ''' otherwise it sets the copy's LicensesInUse to 0 for DENIED or UNSUPPORTED rows, or to
    ''' tOldRow's value. The caller adds the source row itself, after a leading dummy or before a
    ''' trailing one.
    ''' </summary>
    Private Sub CreateDummy(ByRef tTargetData As DataTable, ByRef tSourceRow As DataRow, tOldRow As DataRow, tDelayInMilliseconds As Integer, Optional tIsDeniedOrUnsupported As Boolean = False)
        Dim tDummy As DataRow = tTargetData.NewRow
        ' InsertAt at the current count puts the dummy last, so position Count - 1 holds the dummy
        ' during the checks below.
        tTargetData.Rows.InsertAt(tDummy, tTargetData.Rows.Count)
        tDummy.ItemArray = tSourceRow.ItemArray
        tDummy.Item("LogDate") = CDate(tDummy.Item("LogDate")).AddMilliseconds(tDelayInMilliseconds)
        tDummy.Item("Action") = "DUMMY"
        tDummy.Item("AdditInfo") = String.Empty
        For iIndexB As Integer = tTargetData.Rows.Count - 2 To 0 Step -1 '2 because one is the dummy one, other one can be ignored
            ' Only rows dated before the source row are examined. One with the same LogDate, DUMMY
            ' action and AppID as the new dummy means this dummy already exists, so a second
            ' DENIED X in the same second as the first gets no second leading dummy. A trailing
            ' dummy, dated after the source, can never match here.
            If tTargetData.AsEnumerable.ElementAtOrDefault(iIndexB).Item("LogDate") < tSourceRow("LogDate") Then
                If tTargetData.AsEnumerable.ElementAtOrDefault(iIndexB).Item("LogDate") = tDummy("LogDate") Then
                    If tTargetData.AsEnumerable.ElementAtOrDefault(iIndexB).Item("Action") = tDummy("Action") Then
                        If tTargetData.AsEnumerable.ElementAtOrDefault(iIndexB).Item("AppID") = tDummy("AppID") Then
                            tDummy.Delete() 'if again a log happens at the same time as the last in, for example in warning, delete because otherwise would have been doubled.
                            Exit Sub
                        End If
                    End If
                End If
                ' The scan stops at the first row older than the dummy, so every row dated between
                ' the dummy and the source row is compared.
                If tTargetData.AsEnumerable.ElementAtOrDefault(iIndexB).Item("LogDate") < tDummy("LogDate") Then
                    Exit For
                End If
            End If
        Next
        ' DENIED and UNSUPPORTED dummies show 0. Otherwise tOldRow is the row CancelOut held
        ' before, so the leading dummy repeats its count; tOldRow is only read on this branch.
        If tIsDeniedOrUnsupported Then
            tDummy.Item("LicensesInUse") = 0
        Else
            tDummy.Item("LicensesInUse") = tOldRow.Item("LicensesInUse")
        End If
        ' A second duplicate check compares the dummy with the row two positions before it on
        ' Action, LogDate, AppID and INOUT, and removes the dummy on a match; tables with fewer
        ' than three rows skip it.
        If tTargetData.Rows.Count < 3 Then Exit Sub
        Dim tDataRowBefore2 As DataRow = tTargetData.Rows(tTargetData.Rows.Count - 1 - 2)
        If tDataRowBefore2.Item("Action") = tDummy.Item("Action") Then
            If tDataRowBefore2.Item("LogDate") = tDummy.Item("LogDate") Then
                If tDataRowBefore2.Item("AppID") = tDummy.Item("AppID") Then
                    If tDataRowBefore2.Item("INOUT") = tDummy.Item("INOUT") Then
                        tDummy.Delete()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the caller's table with a sorted copy built from its DefaultView. Both arguments
    ''' are late-bound Objects, so tTable must expose DefaultView and the sort text must use
    ''' DataView sort syntax, or the call fails at run time.
    ''' </summary>
    Private Sub SortTableBy(ByRef tTable As Object, ByRef tSortString As Object) 'BOTH STRINGS OR WHATEVER
        Dim dataView As DataView = tTable.DefaultView()
        dataView.Sort = tSortString
        tTable = dataView.ToTable
    End Sub

    ''' <summary>
    ''' Sets every ElemIdx position for the named vendor. Any other name matches no Case and leaves
    ''' all positions as they were. The TIMESTAMP and Server's positions are only read for Autodesk,
    ''' since those branches require it.
    ''' </summary>
    Private Sub SetElementIndexes(ByRef tNameOfCAD As String)
        Select Case tNameOfCAD

            Case "Autodesk"
                ElemIdx.TIME = 0
                ElemIdx.ACTION = 2
                ElemIdx.APPID = 3
                ElemIdx.USER_PC = 4
                ElemIdx.USER_PC_US = 9
                ElemIdx.ADDITINFO_DENIED = 6
                ElemIdx.ADDITINFO_UNSUPPORTED = 11
                ElemIdx.ADDITINFO_WARNING = 4
                ElemIdx.ADDITINFO = 0
                ElemIdx.TIMESTAMP_TEXT = 2
                ElemIdx.TIMESTAMP_F = 2
                ElemIdx.TIMESTAMP_TIME = 3
                ElemIdx.TIMESTAMP_DAY = 1
                ElemIdx.TIMESTAMP_MONTH = 0
                ElemIdx.TIMESTAMP_YEAR = 2
                ElemIdx.TIMESTAMP_F_DAY = 9
                ElemIdx.TIMESTAMP_F_MONTH = 8
                ElemIdx.TIMESTAMP_F_YEAR = 10
                ElemIdx.USER = 0
                ElemIdx.PC = 1
                ElemIdx.AMNT_INTERESTING = 3
            Case "Bricsys"
                ElemIdx.TIME = 1
                ElemIdx.ACTION = 3
                ElemIdx.APPID = 4
                ElemIdx.USER_PC = 7
                ElemIdx.USER_PC_US = 0
                ElemIdx.ADDITINFO_DENIED = 0
                ElemIdx.ADDITINFO_UNSUPPORTED = 0
                ElemIdx.ADDITINFO_WARNING = 0
                ElemIdx.ADDITINFO = 4               'Everything from here on, so its not always two elements. variable amount 0 or 1 or whatever.
                ElemIdx.TIMESTAMP_TEXT = 0
                ElemIdx.TIMESTAMP_F = 0
                ElemIdx.TIMESTAMP_TIME = 0          'Its the same in bricsys, therefore i want to seperate here
                ElemIdx.TIMESTAMP_DAY = 1
                ElemIdx.TIMESTAMP_MONTH = 0
                ElemIdx.TIMESTAMP_YEAR = 2
                ElemIdx.TIMESTAMP_F_DAY = 0
                ElemIdx.TIMESTAMP_F_MONTH = 0
                ElemIdx.TIMESTAMP_F_YEAR = 0
                ElemIdx.USER = 0
                ElemIdx.PC = 1
                ElemIdx.AMNT_INTERESTING = 4
        End Select
    End Sub

    ''' <summary>
    ''' Spreads rows that share a LogDate apart by seconds. A group's first row keeps its time, and
    ''' its later rows, held by index, get 1, 3, 5 and so on seconds added once a row with a
    ''' different LogDate appears: four rows at 10:15:00 become 10:15:00, 10:15:01, 10:15:03 and
    ''' 10:15:05. A group that runs to the end of the table is not spread.
    ''' </summary>
    Public Sub TimingChecker(ByRef tTable As DataTable)
        Dim tLastSecond As DateTime = Nothing
        Dim rowsOfAsecond As New List(Of Integer) 'Save index not hold rows, could change.
        For Each row As DataRow In tTable.Rows
            If Not tTable.Rows.IndexOf(row) = 0 Then
                If row.Item("LogDate") = tLastSecond Then
                    rowsOfAsecond.Add(tTable.Rows.IndexOf(row))
                Else
                    For Each k As Integer In rowsOfAsecond
                        Dim KdataTime As DateTime = tTable.Rows(k).Item("LogDate")
                        ' A row's place n in the group gives 2n + 1 seconds: n = 0 adds 1, n = 29
                        ' adds 59, and n = 30 adds 61, which passes the minute.
                        Dim tInsertNumber As Integer = rowsOfAsecond.IndexOf(k) * 2 + 1
                        Dim tNotWarningStatement = tTable.Rows(k).Item("Action") <> "Warning"
                        ' This only logs; the row is still moved past the minute, and Warning rows
                        ' are never logged.
                        If tInsertNumber >= 60 AndAlso tNotWarningStatement Then
                            LogHandler.LogInfo(GetType(LogToDB), "More than 60 things in the minute")
                        End If
                        KdataTime = KdataTime.AddSeconds(tInsertNumber)
                        tTable.Rows(k).Item("LogDate") = KdataTime
                    Next
                    rowsOfAsecond.Clear()
                    tLastSecond = row.Item("LogDate")
                End If
            Else
                tLastSecond = row.Item("LogDate")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps OUT to +1 and IN to -1; every other action, including DENIED, UNSUPPORTED, Warning and
    ''' DUMMY, gives 0 and leaves the counts unchanged.
    ''' </summary>
    Public Function InOutValueOf(ByRef tAction As Object) As Integer
        Select Case tAction
            Case "OUT"
                Return 1
            Case "IN"
                Return -1
            Case Else
                Return 0
        End Select
    End Function
    'When the Something ends like a blink without ever coming up again in the log, a GAP might causes a problem If we compare from one files last second InOut to the next files first InOut the InOuts wont balance out and we lose one. think we can guess by the amount of InOuts in the logfrom last to first in. That would make the most sense.

End Module
