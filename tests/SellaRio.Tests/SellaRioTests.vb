''' <summary>
''' The three modes of SellaRio, each entered the way mMain enters it after the licence check.
''' </summary>
Public Class SellaRioTests
    Implements IClassFixture(Of StandInFixture), IDisposable

    ''' <summary>
    ''' Each test instance gets its own temp folder, created here at construction and deleted
    ''' recursively in Dispose.
    ''' </summary>
    Private ReadOnly pDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "SellaRio_" & Guid.NewGuid.ToString("N"))).FullName

    Public Sub New(fixture As StandInFixture)
        ' The database belongs to the whole class through the fixture, so all four tables are
        ' emptied before every test. Asking for the fixture makes xUnit start the database before
        ' the first test.
        For Each tTable In {DbLayer.DC_TABLENAME, DbLayer.FLC_TABLENAME, DbLayer.LT_TABLENAME, DbLayer.IS_TABLENAME}
            DbLayer.DataSource.RunNonQuery("DELETE FROM " & tTable)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(pDir, True)
    End Sub

    ''' <summary>An Autodesk log (TIMESTAMP, a line without time, midnight, OUT, IN, DENIED, UNSUPPORTED, ends on IN), a Bricsys log (year wrap, one minute, later last date) and an empty log.</summary>
    Private Function WriteLogs() As String
        ' In adsk.log, lines start with a clock time. The TIMESTAMP line gives the date, one line
        ' has no time at all, and the times run past midnight. In brics.log, lines start with
        ' month/day and a minute, and they run from December into January.
        Dim tLogs = Directory.CreateDirectory(Path.Combine(pDir, "logs")).FullName
        File.WriteAllLines(Path.Combine(tLogs, "adsk.log"), {
            "23:50:00 (lmgrd) FlexNet Licensing started on licsrv",
            "23:50:01 (adskflex) TIMESTAMP 12/31/1999",
            "23:55:00 (adskflex) OUT: ""87545ACD_2020_0F"" alice@PC1",
            "23:56:00 (adskflex) OUT: ""87545ACD_2020_0F"" bob@PC2",
            "23:56:00 (adskflex) DENIED: ""87545ACD_2020_0F"" carl@PC3  (Licensed number of users already reached. (-4,342:104 """"))",
            "    (adskflex) Removing clients of children",
            "23:58:00 (adskflex) IN: ""87545ACD_2020_0F"" alice@PC1",
            " 0:03:00 (adskflex) UNSUPPORTED: ""64300MAP_2020_0F"" (PORT_AT_HOST_PLUS   )  dave@PC4  (License server system does not support this feature.)",
            " 0:05:00 (adskflex) DENIED: ""87545ACD_2020_0F"" erin@PC5  (Licensed number of users already reached. (-4,342:104 """"))",
            " 0:07:00 (adskflex) IN: ""87545ACD_2020_0F"" bob@PC2"})
        File.WriteAllLines(Path.Combine(tLogs, "brics.log"), {
            "12/30 10:00 (bricsys) Server started",
            "12/30 10:00 (bricsys) OUT: 12345BricsCAD Pro  anna@PC7",
            "12/30 10:00 (bricsys) OUT: 12345BricsCAD Pro  ben@PC8",
            "12/30 10:00 (bricsys) OUT: 12345BricsCAD Pro  cleo@PC9",
            "01/02 11:00 (bricsys) IN: 12345BricsCAD Pro  anna@PC7"})
        ' The empty log still counts as a file: the file table is later expected to hold three
        ' FileIDs, one per log.
        File.WriteAllText(Path.Combine(tLogs, "empty.log"), "")
        Return tLogs
    End Function

    Private Function WriteLicense() As String
        Dim tFile = Path.Combine(pDir, "license.lic")
        ' A line ending in a backslash continues on the next, tab-indented line. That splits the
        ' COMPONENTS list of the PACKAGE and the tail of the first INCREMENT over two lines each.
        ' The counts 5 and 2 in the INCREMENT lines become LicenseCount.
        File.WriteAllLines(tFile, {
            "SERVER licsrv 0011223344AA 27000",
            "VENDOR adskflex port=2080",
            "PACKAGE 87545ACD_2020_0F adskflex 1.000 COMPONENTS=""57600ACD_2020_0F \",
            vbTab & "12345ACDLT_2020_0F"" OPTIONS=SUITE SIGN=""0""",
            "INCREMENT 87545ACD_2020_0F adskflex 1.000 permanent 5 VENDOR_STRING=commercial:permanent \",
            vbTab & "SUPERSEDE ISSUED=01Jan2020 SIGN=""0""",
            "INCREMENT 64300MAP_2020_0F adskflex 1.000 permanent 2 SIGN=""0"""})
        Return tFile
    End Function

    Private Function Actions() As DataTable
        ' The rows are ordered by LogDate and then Action, so equal times give a fixed order.
        Return DbLayer.DataSource.RunQuery("SELECT LogDate, Action, AppID, Username, LicensesInUse, Unnecessary, Source FROM " & DbLayer.DC_TABLENAME & " ORDER BY LogDate, Action")
    End Function

    Private Function Row(tTable As DataTable, tAction As String, tUser As String) As DataRow
        ' Single throws unless exactly one row matches, so every lookup also proves the row was
        ' stored once.
        Return tTable.Select(String.Format("Action = '{0}' AND Username = '{1}'", tAction, tUser)).Single
    End Function

    <Fact>
    Public Sub ReadModeStoresLogRowsOnce()
        Dim tLogs = WriteLogs()
        LogToDB.OptimizedLogAll(tLogs)
        Dim t = Actions()
        ' Autodesk: licences in use per app, a denial next to an OUT is unnecessary, midnight moves the date.
        Assert.Equal(1, CInt(Row(t, "OUT", "alice")("LicensesInUse")))
        Assert.Equal(2, CInt(Row(t, "OUT", "bob")("LicensesInUse")))
        Assert.Equal(1, CInt(Row(t, "IN", "alice")("LicensesInUse")))
        ' This denial has the same second as the second OUT, so it is flagged unnecessary.
        Assert.True(CBool(Row(t, "DENIED", "carl")("Unnecessary")))
        Dim tDenied = Row(t, "DENIED", "erin")
        ' The denial at 0:05 follows the 23:58 line, so the date moves one day past the TIMESTAMP
        ' day. The AppID gets the Denied_ prefix, and the package name loses its leading five
        ' digits.
        Assert.Equal(New Date(2000, 1, 1, 0, 5, 0), CDate(tDenied("LogDate")))
        Assert.Equal("Denied_ACD_2020_0F", tDenied("AppID"))
        Assert.False(CBool(tDenied("Unnecessary")))
        ' At 0:05 only the user of the second OUT still holds a licence, because the first user
        ' returned it at 23:58.
        Assert.Equal(1, CInt(tDenied("LicensesInUse")))
        Dim tDummies = t.Select("Action = 'DUMMY' AND Username = 'erin'").Select(Function(r) CDate(r("LogDate"))).ToArray
        ' Two DUMMY rows frame the denial 50 ms before and after it, each with 0 licences in use.
        Assert.Equal({New Date(2000, 1, 1, 0, 4, 59, 950), New Date(2000, 1, 1, 0, 5, 0, 50)}, tDummies)
        Assert.All(t.Select("Action = 'DUMMY' AND Username = 'erin'"), Sub(r) Assert.Equal(0, CInt(r("LicensesInUse"))))
        Assert.Equal("Unsupported_MAP_2020_0F", Row(t, "UNSUPPORTED", "dave")("AppID"))
        ' Bricsys: one minute spread over seconds, the year wraps after December.
        Dim tYear = New FileInfo(Path.Combine(tLogs, "brics.log")).CreationTime.Year
        ' Three OUTs within the same minute get the seconds 0, 1 and 3, and their licence counts
        ' rise 1, 2, 3.
        Assert.Equal({0, 1, 3}, {"anna", "ben", "cleo"}.Select(Function(u) CDate(Row(t, "OUT", u)("LogDate")).Second))
        Assert.Equal({1, 2, 3}, {"anna", "ben", "cleo"}.Select(Function(u) CInt(Row(t, "OUT", u)("LicensesInUse"))))
        Assert.Equal(New Date(tYear + 1, 1, 2, 11, 0, 0), CDate(Row(t, "IN", "anna")("LogDate")))
        Assert.Equal("Bricsys", Row(t, "IN", "anna")("Source"))
        ' Reading the same folder again stores nothing twice, though each file ends on an IN line;
        ' a line appended to a file adds its row.
        LogToDB.OptimizedLogAll(tLogs)
        Assert.Equal(t.Rows.Count, Actions().Rows.Count)
        Assert.Equal(3, DbLayer.DataSource.RunQuery("SELECT FileID FROM " & DbLayer.FLC_TABLENAME).Rows.Count)
        ' The appended OUT comes after the IN at 0:07 that freed the last licence, so its count is
        ' 1 again.
        File.AppendAllLines(Path.Combine(tLogs, "adsk.log"), {" 0:09:00 (adskflex) OUT: ""87545ACD_2020_0F"" fred@PC6"})
        LogToDB.OptimizedLogAll(tLogs)
        Assert.Equal(t.Rows.Count + 1, Actions().Rows.Count)
        Assert.Equal(1, CInt(Row(Actions(), "OUT", "fred")("LicensesInUse")))
    End Sub

    <Fact>
    Public Sub LicModeReplacesTranslationsAndComponents()
        Dim tFile = WriteLicense()
        ReadAndUploadLicense(tFile)
        ' The second upload must replace the first: the queries below still find exactly two
        ' packages and two components.
        ReadAndUploadLicense(tFile)
        Dim t = DbLayer.DataSource.RunQuery("SELECT ID, ProductName, ServerAddress, ServerID, PackageName, LicenseCount FROM " & DbLayer.LT_TABLENAME & " ORDER BY PackageName")
        ' PackageName and ProductName both lose the leading five digits of the license name.
        ' ServerAddress and ServerID come from the SERVER line.
        Assert.Equal({"ACD_2020_0F", "MAP_2020_0F"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("PackageName"))))
        Assert.Equal({"ACD_2020_0F", "MAP_2020_0F"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ProductName"))))
        Assert.Equal({5, 2}, t.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("LicenseCount"))))
        Assert.Equal("licsrv", t.Rows(0)("ServerAddress"))
        Assert.Equal("0011223344AA", t.Rows(0)("ServerID"))
        ' The components are the COMPONENTS entries of the PACKAGE with their digits stripped.
        ' Each one points through Origin at the ID of the ACD row.
        Dim c = DbLayer.DataSource.RunQuery("SELECT ComponentName, Origin FROM " & DbLayer.IS_TABLENAME & " ORDER BY ComponentName")
        Assert.Equal({"ACD_2020_0F", "ACDLT_2020_0F"}, c.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ComponentName"))))
        Assert.All(c.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(CInt(t.Rows(0)("ID")), CInt(r("Origin"))))
    End Sub

    <Fact>
    Public Sub WriteModeFillsDataAndTarifeSheets()
        ' The license is read before the logs, as both are needed for the sheets. The output
        ' folder is passed with a trailing separator.
        ReadAndUploadLicense(WriteLicense())
        LogToDB.OptimizedLogAll(WriteLogs())
        Dim tOut = pDir & Path.DirectorySeparatorChar
        ExportToExcel(tOut, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template", "Template.xltm"))
        ' A macro-enabled template gives a macro-enabled workbook, as the .xlsm name says.
        Using tZip As New Compression.ZipArchive(File.OpenRead(Path.Combine(pDir, "LicenseReport.xlsm"))),
              tTypes As New StreamReader(tZip.GetEntry("[Content_Types].xml").Open)
            Assert.Contains("application/vnd.ms-excel.sheet.macroEnabled.main+xml", tTypes.ReadToEnd)
        End Using
        Using tXl As New ExcelPackage(New FileInfo(Path.Combine(pDir, "LicenseReport.xlsm")))
            Dim tData = tXl.Workbook.Worksheets("Data")
            Assert.Equal("AppID", tData.Cells(1, 3).Value)
            ' Row 2 is the first data row: columns 2, 3, 4 and 11 hold the action, the app, the
            ' user and the app name again.
            Assert.Equal({"OUT", "ACD_2020_0F", "alice", "ACD_2020_0F"}, {2, 3, 4, 11}.Select(Function(c) CStr(tData.Cells(2, c).Value)))
            Dim tApps = Enumerable.Range(2, tData.Dimension.End.Row - 1).Select(Function(r) CStr(tData.Cells(r, 3).Value)).ToList
            ' Denied rows appear in the AppID column with one extra leading character. The raw
            ' product text from brics.log must not appear there.
            Assert.Contains("末Denied_ACD_2020_0F", tApps)
            Assert.DoesNotContain("BricsCAD Pro", tApps)
            Dim tTarife = tXl.Workbook.Worksheets("Tarife")
            ' Tarife lists one row per package: the name in column 1 and the licence count in
            ' column 2.
            Assert.Equal({"ACD_2020_0F", "5", "MAP_2020_0F", "2"}, {tTarife.Cells(2, 1), tTarife.Cells(2, 2), tTarife.Cells(3, 1), tTarife.Cells(3, 2)}.Select(Function(x) CStr(x.Value)))
        End Using
    End Sub

    <Fact>
    Public Sub WriteModeWithoutRowsWritesNoFile()
        ' The constructor emptied all tables, so there are no rows to export and no workbook may
        ' be written.
        ExportToExcel(pDir & Path.DirectorySeparatorChar, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template", "Template.xltm"))
        Assert.False(File.Exists(Path.Combine(pDir, "LicenseReport.xlsm")))
    End Sub

End Class
