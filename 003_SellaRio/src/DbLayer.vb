' Builds every SQL Server statement the program uses for license action logs, file read state,
' employees, license translations and included software, and runs each one through the shared
' DataSource object. Table names are bracketed three-part names built once from the first
' connection-string value and the configured schema. Column names are constants used both in
' column lists and as @parameter names. Inserts and updates take caller-built SqlParameter lists
' whose names must match those @names, while lookups embed their argument as a quoted literal
' after SqlText doubles its quotes.
Imports System.Data.SqlClient

Public Class DbLayer

    'Datenbankname nur herausfinden und je nach Kunde anpassen
    '- Datenbankverbindung herstellen
    '- SQL-Anweisung für DB-Namen absetzen
    Public Shared Property DataSource As ishdb = New ishdb(My.MySettings.Default.ConnectionString)
    ''' <summary>
    ''' Takes the text after the first '=' of the first ';'-separated pair, e.g.
    ''' "Database=Lic;Server=x" gives "Lic"; a first pair without '=' throws
    ''' IndexOutOfRangeException during type initialization.
    ''' </summary>
    Public Shared DBName As String = My.MySettings.Default.ConnectionString.Split(New Char() {";"c})(0).Split(New Char() {"="c})(1)
    ''' <summary>
    ''' Shared fields initialize in textual order, so DBName and Schema must stay above the
    ''' table-name fields; declared below them they would still be Nothing there and the names would
    ''' get empty brackets.
    ''' </summary>
    Public Shared Schema As String = My.MySettings.Default.DatenbankSchema

    Public Const SOURCE_NAME_AUTOCAD As String = "Autodesk"
    Public Const SOURCE_NAME_BRICSCAD As String = "Bricsys"

    'Namen der Tabellen
    Public Shared DC_TABLENAME As String = "[" & DBName & "].[" & Schema & "].[T_LicenseActions]"
    Public Shared FLC_TABLENAME As String = "[" & DBName & "].[" & Schema & "].[T_FileData]"
    Public Shared USR_TABLENAME As String = "[" & DBName & "].[" & Schema & "].[T_Mitarbeiter]"
    Public Shared LT_TABLENAME As String = "[" & DBName & "].[" & Schema & "].[T_LicenseTranslations]"
    Public Shared IS_TABLENAME As String = "[" & DBName & "].[" & Schema & "].[T_IncludedSoftware]"
    'Namen der Spalten (DataColumns)
    Public Const DC_LOGDATE As String = "LogDate"
    Public Const DC_ACTION As String = "Action"
    Public Const DC_APPID As String = "AppID"
    Public Const DC_USERNAME As String = "Username"
    Public Const DC_COMPUTERNAME As String = "Computername"
    Public Const DC_ADDITINFO As String = "AdditInfo"
    Public Const DC_FILEID As String = "FileID"
    Public Const DC_INOUT As String = "INOUT"
    Public Const DC_LICENSESINUSE As String = "LicensesInUse"
    Public Const DC_SOURCE As String = "Source"
    Public Const DC_UNNECESSARY As String = "Unnecessary"

    'Namen der Spalten (FileLastReadColumns)
    Public Const FLC_FILENAMEFULLPATH As String = "FileNameFullPath"
    Public Const FLC_LASTWRITE As String = "LastWrite"
    Public Const FLC_FILEID As String = "FileID"

    'Spaltennamen von T_Mitarbeiter
    Public Const USR_NAME As String = "MitarbeiterName"
    Public Const USR_ID As String = "MitarbeiterID"
    Public Const USR_DEPARTMENT As String = "AbteilungName"

    'Spaltennamen von T_LicenseTranslations 
    Public Const LT_ID As String = "ID"
    Public Const LT_ProductName As String = "ProductName"
    Public Const LT_ServerAddress As String = "ServerAddress"
    Public Const LT_ServerID As String = "ServerID"
    Public Const LT_PackageName As String = "PackageName"
    Public Const LT_LicenseCount As String = "LicenseCount"

    'Spaltennamen von T_IncludedSoftware
    Public Const IS_ID As String = "ID"
    Public Const IS_ComponentName As String = "ComponentName"
    Public Const IS_Origin As String = "Origin"

#Region "T-SQL-Statements"

    Public Shared ReadOnly Property DataColumns As String
        Get
            ' Six core columns of T_LicenseActions, also used as the SELECT list in
            ' GetLastSecondRowsFromDB.
            Return String.Format("{0},{1},{2},{3},{4},{5}", DC_LOGDATE, DC_ACTION, DC_APPID, DC_USERNAME, DC_COMPUTERNAME, DC_ADDITINFO)
        End Get
    End Property
    Public Shared ReadOnly Property DataColumnsFull As String
        Get
            ' Adds five more columns, giving the full eleven-column list that tSqlDataInsert
            ' fills.
            Return String.Format("{0},{1},{2},{3},{4},{5}", DataColumns, DC_FILEID, DC_INOUT, DC_LICENSESINUSE, DC_SOURCE, DC_UNNECESSARY)
        End Get
    End Property
    Public Shared ReadOnly tSqlDataInsert As Object = String.Format("INSERT INTO {0} ({1}) 
						   VALUES (@{2}, @{3}, @{4}, @{5}, @{6}, @{7}, @{8}, @{9}, @{10}, @{11}, @{12})", DC_TABLENAME, DataColumnsFull, DC_LOGDATE, DC_ACTION, DC_APPID, DC_USERNAME, DC_COMPUTERNAME, DC_ADDITINFO, DC_FILEID, DC_INOUT, DC_LICENSESINUSE, DC_SOURCE, DC_UNNECESSARY)
    Public Shared ReadOnly Property FileLastReadColumns As String
        Get
            Return String.Format("{0},{1}", FLC_FILENAMEFULLPATH, FLC_LASTWRITE)
        End Get
    End Property
    Public Shared ReadOnly Property FileLastReadColumnsFull As String
        Get
            Return String.Format("{0},{1}", FileLastReadColumns, FLC_FILEID)
        End Get
    End Property
    Public Shared ReadOnly Property tSqlFileLastReadInsert() As Object
        Get
            ' FileID is not in the column list, so the insert supplies only the path and the last
            ' write time.
            Dim tSql As String = String.Format("INSERT INTO {0} ({1})", FLC_TABLENAME, FileLastReadColumns) & vbNewLine
            tSql += String.Format("VALUES (@{0}, @{1})", FLC_FILENAMEFULLPATH, FLC_LASTWRITE)
            Return tSql
        End Get
    End Property
    Public Shared ReadOnly tSqlFileLastReadUpdate As Object = String.Format("UPDATE {0}
								   SET {1} = @{2}
								   WHERE {3} = @{4}", FLC_TABLENAME, FLC_LASTWRITE, FLC_LASTWRITE, FLC_FILENAMEFULLPATH, FLC_FILENAMEFULLPATH)

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' literal, e.g. O'Brien becomes
    ''' O''Brien.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As Object) As String
        Return Convert.ToString(Value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Each call sends its own statement, so every BeginTransaction needs a matching
    ''' CommitTransaction or RollbackTransaction.
    ''' </summary>
    Public Shared Sub BeginTransaction()
        DataSource.RunNonQuery("BEGIN TRANSACTION")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Ends the transaction opened by BeginTransaction; RollbackTransaction below is the
    ''' alternative ending.
    ''' </summary>
    Public Shared Sub CommitTransaction()
        DataSource.RunNonQuery("COMMIT")
        Exit Sub
    End Sub
    Public Shared Sub RollbackTransaction()
        DataSource.RunNonQuery("ROLLBACK TRANSACTION")
        Exit Sub
    End Sub

    Public Shared Sub SendDataRowToDB(ByVal Data As List(Of SqlParameter))
        DataSource.RunNonQuery(tSqlDataInsert, Data)
    End Sub

    Public Shared Function GetLastWriteTimeFromDB(ByVal FileFullPath As String) As Date
        ' Unlike GetLastSecondFromDB, there is no DBNull check before CDate here.
        Dim tValue As Object = DataSource.RunQuerySkalar(String.Format("Select {0}						
									FROM {1}
									WHERE {2} = '{3}'", FLC_LASTWRITE, FLC_TABLENAME, FLC_FILENAMEFULLPATH, SqlText(FileFullPath)))
        Return CDate(tValue)
    End Function

    Public Shared Function GetCurrFileIDFromDB(ByVal FileFullPath As String) As Integer
        ' DC_FILEID and FLC_FILEID hold the same text "FileID", so this reads the FileID column of
        ' T_FileData.
        Dim tValue As Object = DataSource.RunQuerySkalar(String.Format("SELECT {0} 
										   FROM {1}
										   WHERE {2} = '{3}'", DC_FILEID, FLC_TABLENAME, FLC_FILENAMEFULLPATH, SqlText(FileFullPath)))
        Return CInt(tValue)
    End Function

    Public Shared Function GetLastSecondFromDB(ByVal FileFullPath As String) As Date
        ' Filters the FileID column by the passed text and takes the latest LogDate of those rows.
        Dim tValue As Object = DataSource.RunQuerySkalar(String.Format("SELECT MAX({0}) 
										   FROM {1}
										   WHERE {2} = '{3}'", DC_LOGDATE, DC_TABLENAME, DC_FILEID, SqlText(FileFullPath)))
        ' MAX over no matching rows returns NULL, which becomes Date.MinValue so callers can
        ' compare against it.
        If TypeOf (tValue) Is DBNull Then
            Return Date.MinValue
        Else
            Return CDate(tValue)
        End If
    End Function

    Public Shared Function GetLastSecondRowsFromDB(ByVal FileFullPath As String) As DataTable
        ' Placeholders are not in order: {8} and {9} feed the inner WHERE and {7} the ORDER BY.
        ' The subquery finds the latest LogDate for the FileID, so the result is every row sharing
        ' that timestamp, e.g. rows at 10:00:00, 10:00:05 and 10:00:05 yield the two 10:00:05
        ' rows.
        Return DataSource.RunQuery(String.Format("SELECT {0} 
									 FROM {1} 
									 WHERE {2} = '{3}' AND {4} >= (SELECT MAX({5}) 
																						  FROM {6}
																						  WHERE {8} = '{9}')
									 ORDER BY {7} ASC", DataColumns, DC_TABLENAME, DC_FILEID, SqlText(FileFullPath), DC_LOGDATE, DC_LOGDATE, DC_TABLENAME, DC_LOGDATE, DC_FILEID, SqlText(FileFullPath)))
    End Function

    Public Shared Sub InsertFileIntoDB(ByVal Data As List(Of SqlParameter))
        DataSource.RunNonQuery(tSqlFileLastReadInsert, Data)
    End Sub

    Public Shared Sub UpdateFileInDB(ByVal Data As List(Of SqlParameter))
        DataSource.RunNonQuery(tSqlFileLastReadUpdate, Data)
    End Sub

    Public Shared Function GetExcelData(ByVal tLicenseSourceName As String) As DataTable
        ' The LEFT JOIN matches Username to MitarbeiterName, so an action without a matching
        ' employee is kept with a null AbteilungName. Warning actions, rows with Unnecessary other
        ' than 0 and other sources (e.g. SOURCE_NAME_BRICSCAD when asking for SOURCE_NAME_AUTOCAD)
        ' are dropped; rows sort by time, AppID, Action descending and licenses in use.
        Return DataSource.RunQuery(String.Format("SELECT {0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}
									 From {10} a
									 LEFT JOIN {11} b
									 ON a.{12}=b.{13}
									 WHERE {14} <> 'Warning' AND {15} = 0 AND {16} = '{17}'
									 ORDER BY {18} ASC, {19} ASC, {20} DESC, {21} ASC",
                                                  DC_LOGDATE, DC_ACTION, DC_APPID, DC_USERNAME, DC_COMPUTERNAME, DC_ADDITINFO, DC_FILEID, DC_INOUT, DC_LICENSESINUSE, USR_DEPARTMENT, DC_TABLENAME, USR_TABLENAME, DC_USERNAME, USR_NAME, DC_ACTION, DC_UNNECESSARY, DC_SOURCE, SqlText(tLicenseSourceName), DC_LOGDATE, DC_APPID, DC_ACTION, DC_LICENSESINUSE))
    End Function


    Public Shared Function GetExcelDataButJustProducts(ByVal tLicenseSourceName As String) As DataTable
        ' Same filter and order as GetExcelData, plus ProduktName looked up by AppID =
        ' PackageName; a scalar subquery matching more than one translation makes SQL Server raise
        ' an error. Rows are kept only if AppID is a known package, Action is DENIED or
        ' UNSUPPORTED, or Action is DUMMY with AppID starting with "Denied" (6 characters) or
        ' "Unsupported" (11).
        Return DataSource.RunQuery(String.Format("SELECT {0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, 
									 (SELECT {10} from {11} as tr WHERE tr.{12} = {13}) as ProduktName      
									 From {14} a
									 LEFT JOIN {15} b
									 ON a.{16}=b.{17}
									 WHERE {18} <> 'Warning' AND {19} = 0 AND {20} = '{21}' AND  
									 (({22} IN
									 (
									 	SELECT {23}
									 	FROM {24}
									 )) OR ({25} = 'DENIED' AND {26} = 0) OR ({27} = 'UNSUPPORTED' AND {28} = 0) OR ({29} = 'DUMMY' AND {30} = 0 AND (SUBSTRING({31},1,6) = 'Denied' OR SUBSTRING({32},1,11) = 'Unsupported')))
									 ORDER BY {33} ASC, {34} ASC, {35} DESC, {36} ASC",
                                                  DC_LOGDATE, DC_ACTION, DC_APPID, DC_USERNAME, DC_COMPUTERNAME, DC_ADDITINFO, DC_FILEID, DC_INOUT, DC_LICENSESINUSE, USR_DEPARTMENT, LT_ProductName, LT_TABLENAME, LT_PackageName, DC_APPID, DC_TABLENAME, USR_TABLENAME, DC_USERNAME, USR_NAME, DC_ACTION, DC_UNNECESSARY, DC_SOURCE, SqlText(tLicenseSourceName), DC_APPID, LT_PackageName, LT_TABLENAME, DC_ACTION, DC_UNNECESSARY, DC_ACTION, DC_UNNECESSARY, DC_ACTION, DC_UNNECESSARY, DC_APPID, DC_APPID, DC_LOGDATE, DC_APPID, DC_ACTION, DC_LICENSESINUSE))
    End Function

    Public Shared Function GetLastLicenseRows() As DataTable
        ' The inner query gives each AppID its latest LogDate among rows that are not Warning and
        ' have INOUT other than 0, e.g. 09:00 with INOUT 1 and 10:00 with INOUT 0 give 09:00. The
        ' outer rows are joined on AppID and that time without filtering again, and DISTINCT
        ' removes exact duplicates.
        Return DataSource.RunQuery(String.Format("SELECT DISTINCT a.{0}, a.{1}, a.{2}, a.{3}, a.{4}, a.{5}, a.{6}, a.{7}, a.{8}, a.{9}, a.{10}
									 FROM {11} a
									 INNER JOIN 
									 (
									 	 SELECT {12},MAX({13}){14}
									 	 FROM {15}
										 WHERE not {16} = 'Warning' AND not {17} = 0
										 GROUP BY {18}
									 ) 
									 b ON a.{19}=b.{20} AND a.{21} = b.{22}
									 ORDER BY a.{23}", DC_LOGDATE, DC_ACTION, DC_APPID, DC_USERNAME, DC_COMPUTERNAME, DC_ADDITINFO, DC_FILEID, DC_INOUT, DC_LICENSESINUSE, DC_SOURCE, DC_UNNECESSARY, DC_TABLENAME, DC_APPID, DC_LOGDATE, DC_LOGDATE, DC_TABLENAME, DC_ACTION, DC_INOUT, DC_APPID, DC_APPID, DC_APPID, DC_LOGDATE, DC_LOGDATE, DC_APPID))
    End Function

    Public Shared Sub RaiseLicensesInUse(ByRef tAppID As String, ByRef tRaiseAmount As Integer)
        ' Both arguments are passed ByRef but only read.
        Dim tParameters As New List(Of SqlParameter) From {New SqlParameter("@" & DC_LICENSESINUSE, tRaiseAmount), New SqlParameter("@" & DC_APPID, tAppID)}
        ' Adds the amount to LicensesInUse on every row with that AppID, not just the latest, e.g.
        ' 3 + 2 = 5; a negative amount lowers it.
        DataSource.RunNonQuery(String.Format("UPDATE {0}
								   SET {1} = {2} + @{3}
								   WHERE {4} = @{5}", DC_TABLENAME, DC_LICENSESINUSE, DC_LICENSESINUSE, DC_LICENSESINUSE, DC_APPID, DC_APPID), tParameters)
    End Sub

#End Region

#Region "T-SQL für Lizenz-Übersetzungstabelle"

    Public Shared ReadOnly Property TranslationsColumns As String
        Get
            ' ID is left out, so inserts fill only these five columns.
            Return String.Format("{0},{1},{2},{3},{4}", LT_ProductName, LT_ServerAddress, LT_ServerID, LT_PackageName, LT_LicenseCount)
        End Get
    End Property
    Public Shared ReadOnly tLicenseTranslationsInsert As Object = String.Format("INSERT INTO {0} ({1}) 
						   VALUES (@{2}, @{3}, @{4}, @{5}, @{6})", LT_TABLENAME, TranslationsColumns, LT_ProductName, LT_ServerAddress, LT_ServerID, LT_PackageName, LT_LicenseCount)

    Public Shared Sub SendTranslationData(ByVal Data As List(Of SqlParameter))
        DataSource.RunNonQuery(tLicenseTranslationsInsert, Data)
    End Sub

    Public Shared Function GetPackageID(ByRef PackageName As String) As Integer
        ' Returns the ID of the translation whose PackageName matches, converted to Integer.
        Return DataSource.RunQuerySkalar(String.Format("SELECT {0}
										FROM {1}
										WHERE {2} = '{3}'", LT_ID, LT_TABLENAME, LT_PackageName, SqlText(PackageName)))
    End Function
#End Region

#Region "Neues"

    Public Shared Function GetPackageNames(ByRef ComponentName As String) As DataTable
        ' Origin in T_IncludedSoftware holds translation IDs, so this returns the package names of
        ' every translation listed as an origin of the given component.
        Return DataSource.RunQuery(String.Format("SELECT {0}
									 FROM {1} as tr
									 WHERE tr.{2} IN
									 (
									 	SELECT {3}
									 	FROM {4}
									 	WHERE {5} = '{6}'
									 )", LT_PackageName, LT_TABLENAME, LT_ID, IS_Origin, IS_TABLENAME, IS_ComponentName, SqlText(ComponentName)))
    End Function
    Public Shared Function GetTarifData() As DataTable
        ' Reads product name and license count for every translation row, with no filter.
        Return DataSource.RunQuery(String.Format("SELECT {0}, {1}
									FROM {2}", LT_ProductName, LT_LicenseCount, LT_TABLENAME))
    End Function
    Public Shared Function IsPackagename(ByRef PackagenameOrComponentNameToCheck As Object) As Boolean
        Dim tPackagenameID As Integer = DataSource.RunQuerySkalar(String.Format("SELECT {0}
								FROM {1}
								WHERE {2} = '{3}'", LT_ID, LT_TABLENAME, LT_PackageName, SqlText(PackagenameOrComponentNameToCheck)))
        ' An ID of 0 counts as not found, so only nonzero IDs report a package name.
        If tPackagenameID = 0 Then
            Return False
        End If
        Return True
    End Function
    Public Shared Sub SendPackageComponent(ByRef Data As List(Of SqlParameter))
        ' Expects parameters named @ComponentName and @Origin.
        DataSource.RunNonQuery(String.Format("INSERT INTO {0} ({1},{2})
									VALUES (@{3},@{4})", IS_TABLENAME, IS_ComponentName, IS_Origin, IS_ComponentName, IS_Origin), Data)
    End Sub

    Public Shared Sub DeleteTranslationsEntries()
        ' No WHERE clause, so every translation row is removed.
        DataSource.RunNonQuery(String.Format("DELETE	FROM {0}", LT_TABLENAME))
    End Sub
    Public Shared Sub DeleteIncludedSoftwareEntries()
        ' Likewise removes every included-software row.
        DataSource.RunNonQuery(String.Format("DELETE	FROM {0}", IS_TABLENAME))
    End Sub

#End Region

End Class
