' Builds a workbook from a template using EPPlus: it reads three DataTables from DbLayer, writes
' product rows to the "Data" sheet and tariff rows to the "Tarife" sheet, then saves to the output
' path. The public sub works in a fixed order: resolve the output path, fetch all data, choose
' which product table to use, tag rows, then write the sheets. A database failure is logged and
' ends the export before any file is touched.
Imports System.IO
Imports OfficeOpenXml
Imports OfficeOpenXml.Style

Module ExcelExport

    ''' <summary>
    ''' Row 2 of column 12 gets "=A2", which is copied down every data row; column 13 of each row
    ''' then gets the same formula text as column 12.
    ''' </summary>
    Private Const DateCloneColumn = 12
    ''' <summary>
    ''' Cells in this column that the DataTable load leaves empty get a fallback formula pointing to
    ''' column 3 of the same row.
    ''' </summary>
    Private Const ProductNameColumn = 11
    Private Const UNSUPP_SYMBOL = "末"
    Private Const DEND_SYMBOL = "末"
    Private Const WHAT_TO_EXPORT = "Autodesk"  'for now there will be no other export

    Public Sub ExportToExcel(outputPath As String, templatePath As String)
        LogHandler.LogInfo(GetType(ExcelExport), "ExcelExport Started.")
        ' A path with no file name gets "LicenseReport.xlsm" appended, e.g. "C:\out\" becomes
        ' "C:\out\LicenseReport.xlsm" and "C:\out" stays unchanged.
        If outputPath <> String.Empty AndAlso Path.GetFileName(outputPath) = String.Empty Then
            If Not outputPath.Last() = "\" Then
                outputPath = outputPath & "\"
            End If
            outputPath = outputPath & "LicenseReport.xlsm"
        End If
        Dim dt As DataTable
        Dim dtOPL As DataTable
        Dim dtTP As DataTable
        Try
            ' All three reads must succeed; if any one throws, nothing is exported.
            dt = DbLayer.GetExcelDataButJustProducts(WHAT_TO_EXPORT)
            dtOPL = DbLayer.GetExcelData(WHAT_TO_EXPORT)
            dtTP = DbLayer.GetTarifData()
        Catch ex As Exception
            LogHandler.LogError(GetType(ExcelExport), "Failed to get Data from DB.", ex)
            Return
        End Try

        ' If the first product row's AppID starts with "Unsupported" or "Denied", the fuller
        ' GetExcelData result is used. The length check takes the shorter prefix, "Denied".
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Rows(0).Item("AppID").ToString().Length >= "Denied".Count Then
            If dt.Rows(0).Item("AppID").ToString().StartsWith("Unsupported") OrElse dt.Rows(0).Item("AppID").ToString().StartsWith("Denied") Then
                dt = dtOPL
            End If
        End If

        ' An empty product table or an empty path skips the export silently, with no log entry.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso outputPath <> String.Empty AndAlso templatePath <> String.Empty Then
            For Each row As DataRow In dt.Rows
                ' The first match wins, so an AppID holding both markers gets only UNSUPP_SYMBOL.
                If CStr(row.Item("AppID")).Contains("Unsupported_") Then
                    row.Item("AppID") = UNSUPP_SYMBOL & row.Item("AppID")
                ElseIf CStr(row.Item("AppID")).Contains("Denied_") Then
                    row.Item("AppID") = DEND_SYMBOL & row.Item("AppID")
                End If
            Next

            LogHandler.LogInfo(GetType(ExcelExport), "ExcelExport Started.")
            Dim tmpl = New FileInfo(templatePath)
            ' The output file is created from the template, so the template's sheets carry into
            ' the saved file; Save is only reached when a "Data" sheet exists.
            Using xlp As ExcelPackage = New ExcelPackage(New FileInfo(outputPath), tmpl)
                Dim Datenwks As ExcelWorksheet = xlp.Workbook.Worksheets("Data")
                Dim Tarifewks As ExcelWorksheet = xlp.Workbook.Worksheets("Tarife")

                If Datenwks IsNot Nothing Then
                    ' LoadFromDataTable writes headers to row 1 and data from row 2, so sheet row
                    ' j holds DataTable row j-2.
                    Datenwks.Cells("A2:Q100000").Clear()
                    Datenwks.Cells(1, 1).LoadFromDataTable(dt, True)
                    Datenwks.Cells(2, DateCloneColumn).Formula = "=A2"

                    ' Example: 3 data rows make j run from 2 to 4.
                    For j = 2 To (dt.Rows.Count) + 1
                        Datenwks.Cells(2, DateCloneColumn).Copy(Datenwks.Cells(j, DateCloneColumn))
                        Datenwks.Cells(j, (DateCloneColumn + 1)).Formula = Datenwks.Cells(j, DateCloneColumn).Formula
                    Next

                    For j As Integer = 2 To (dt.Rows.Count) + 1
                        ' Example: if row 5 has no product name, it gets "=R5C3", showing column C
                        ' of that row.
                        If Datenwks.Cells(j, ProductNameColumn).Value Is Nothing Then
                            Datenwks.Cells(j, ProductNameColumn).FormulaR1C1 = $"=R{j}C3"
                        End If
                    Next

                    ' Deleting this block requires a rewrite of the Macro Module (Module7) as Tarife_V6 makes references to the cells
                    If Tarifewks IsNot Nothing Then
                        ' Example: 4 tariff rows cause 3 rows to be inserted at row 2, and the
                        ' headerless load fills rows 2 to 5; with no tariff rows, only the cleared
                        ' row 2 remains.
                        Tarifewks.DeleteRow(3, 100)
                        Tarifewks.Cells(2, 1, 2, 2).Clear()
                        If dtTP.Rows.Count <> 0 Then
                            Tarifewks.InsertRow(2, dtTP.Rows.Count - 1)
                            Tarifewks.Cells(2, 1).LoadFromDataTable(dtTP, False)
                        End If
                    End If

                    ' Makes Excel recalculate the formulas written above when the file is opened.
                    xlp.Workbook.CalcMode = ExcelCalcMode.Automatic
                    xlp.Workbook.FullCalcOnLoad = True
                    xlp.Save()
                    LogHandler.LogInfo(GetType(ExcelExport), "ExcelExport finished successfully.")
                End If
            End Using
        End If
    End Sub

End Module
