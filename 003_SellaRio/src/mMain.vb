' Exits unless the registration check passes. It then reads -mode: and -path: from the command
' line, fills in defaults, and dispatches to log import, Excel export or license upload.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports TORTERIO.RegUpdate.Registration.Registration

Module mMain

    Sub Main()
        Try
            Dim fil As New IO.FileInfo(Assembly.GetExecutingAssembly().Location)
            ' The date argument is the executable's own last write date, formatted as yyyyMMdd.
            Dim isregistered = TORTERIO_isregistered("SellaRio", "62", "1", fil.LastWriteTime.ToString("yyyyMMdd"), False, True, "", False)
            If Not isregistered Then Exit Sub

            Init()
            LogInfo(GetType(mMain), "Program Startup.")
            Dim dMode = "write"
            Dim dPath = "C:\Temp\"
            Dim mode As String = Nothing
            Dim path As String = Nothing
            Dim modeStr = "-mode:"
            Dim pathStr = "-path:"


            Try
                For Each argStr In Environment.GetCommandLineArgs
                    ' Prefixes match case-insensitively, but the value keeps its case; mode is
                    ' lowercased later in the Select.
                    If argStr?.ToLower.StartsWith(modeStr) Then mode = argStr?.Substring(modeStr.Length)
                    If argStr?.ToLower.StartsWith(pathStr) Then path = argStr?.Substring(pathStr.Length).Replace(ControlChars.Quote, "")
                Next
            Catch ex As Exception
                LogWarn(GetType(mMain), "An Error happened while getting Mode and Path", ex)
            End Try

            ' Comparing a String with Nothing is also true for "", so "-mode:" with no value falls
            ' back to "write", and an empty path falls back to C:\Temp\.
            If mode = Nothing Then mode = dMode
            If path = Nothing Then path = dPath

            ' An unrecognised mode matches no case, and the program ends without action.
            Select Case mode.ToLower
                Case "read"
                    LogToDB.OptimizedLogAll(path)
                Case "write"
                    ExportToExcel(path, My.Settings.TemplatePath)
                Case "lic"
                    ReadAndUploadLicense(path)
            End Select
        Catch ex As Exception
            LogError(GetType(mMain), "Unbekanner Fehler:", ex)
            ' The rollback has its own Try, so a second failure here is swallowed.
            Try
                DbLayer.RollbackTransaction()
            Catch ex1 As Exception
            End Try
        End Try
    End Sub

End Module
