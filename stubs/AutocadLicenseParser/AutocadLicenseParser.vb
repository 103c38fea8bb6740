' Stand-in for the AutocadLicenseParser library that SellaRio's LicRead uses: reads a FlexLM
' license file (SERVER, INCREMENT and PACKAGE lines, "\" continues a line) into a DataSet.

Public Class AutocadLicenseParser

    ''' <summary>
    ''' Table "Main": one row per INCREMENT (PackageName and ProductName are the feature name,
    ''' ServerAddress and ServerID from the first SERVER line, LicenseCount, 0 for "uncounted").
    ''' One table per PACKAGE, named after it, listing its COMPONENTS in column 0.
    ''' </summary>
    Public Function Parse(path As String) As DataSet
        Dim RetVal As New DataSet
        Dim main = RetVal.Tables.Add("Main")
        For Each c In {"PackageName", "ProductName", "ServerAddress", "ServerID"}
            main.Columns.Add(c, GetType(String))
        Next
        main.Columns.Add("LicenseCount", GetType(Integer))
        Dim server As String() = {"", "", ""}
        Dim text = Regex.Replace(File.ReadAllText(path), "\\\s*\r?\n", " ")
        For Each line In text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim items = line.Trim.Split({" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If items.Length < 2 Then Continue For
            Select Case items(0).ToUpper
                Case "SERVER"
                    If server(0) = "" AndAlso items.Length >= 3 Then server = items
                Case "INCREMENT", "FEATURE"
                    Dim count As Integer = 0
                    If items.Length > 5 Then Integer.TryParse(items(5), count)
                    main.Rows.Add(items(1), items(1), server(1), server(2), count)
                Case "PACKAGE"
                    If RetVal.Tables.Contains(items(1)) Then Continue For
                    Dim pack = RetVal.Tables.Add(items(1))
                    pack.Columns.Add("ComponentName", GetType(String))
                    Dim m = Regex.Match(line, "COMPONENTS=""([^""]*)""")
                    If Not m.Success Then m = Regex.Match(line, "COMPONENTS=(\S+)")
                    For Each comp In m.Groups(1).Value.Split({" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        pack.Rows.Add(comp.Split(":"c)(0))
                    Next
            End Select
        Next
        Return RetVal
    End Function

End Class
