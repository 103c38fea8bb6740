' Reads a license file into a DataSet and rewrites the license tables inside one database
' transaction. The old translation and included-software entries are deleted first. Each row of
' the "Main" table is then sent as translation data. Every other table is treated as a package
' whose rows become its components, linked by the package ID looked up from the rows already sent.
' Any failure in the loops logs the error, rolls back, shows the exception and returns before the
' commit.
Imports System.Data
Imports AutocadLicenseParser
Imports System.Data.SqlClient

Module LicRead

    Public Sub ReadAndUploadLicense(Path As String)
        Dim p As New AutocadLicenseParser.AutocadLicenseParser
        Dim data As DataSet = p.Parse(Path)


        DbLayer.BeginTransaction()

        DbLayer.DeleteTranslationsEntries()
        DbLayer.DeleteIncludedSoftwareEntries()


        Try
            For Each r As DataRow In data.Tables("Main").Rows
                ' Properties (self defined; maybe because of a json bug)
                Dim pack = r("PackageName").Substring(5)
                Dim prod As String = r("ProductName")
                ' When the product name minus its first five characters equals the package name,
                ' the stripped package name is used instead.
                If (prod.Substring(5) = pack) Then prod = pack


                Dim tPara As New List(Of SqlParameter)
                tPara.Add(New SqlParameter(String.Format("@{0}", "ProductName"), prod))
                tPara.Add(New SqlParameter(String.Format("@{0}", "ServerAddress"), r("ServerAddress")))
                tPara.Add(New SqlParameter(String.Format("@{0}", "ServerID"), r("ServerID")))
                tPara.Add(New SqlParameter(String.Format("@{0}", "PackageName"), pack))
                tPara.Add(New SqlParameter(String.Format("@{0}", "LicenseCount"), r("LicenseCount")))

                DbLayer.SendTranslationData(tPara)
            Next

            For Each t As DataTable In data.Tables
                If t.TableName = "Main" Then Continue For
                Dim pack = t.TableName.Substring(5)
                ' Runs after the "Main" loop, so the packages sent there can be found by name.
                Dim packid = DbLayer.GetPackageID(pack)

                For Each r In t.Rows
                    Dim comp = CStr(r(0)).Substring(5)

                    Dim tPara As New List(Of SqlParameter)
                    tPara.Add(New SqlParameter(String.Format("@{0}", "ComponentName"), comp))
                    tPara.Add(New SqlParameter(String.Format("@{0}", "Origin"), packid))

                    DbLayer.SendPackageComponent(tPara)
                Next

            Next
        Catch ex As Exception
            LogError(GetType(LicRead), "Fehler:", ex)
            DbLayer.RollbackTransaction()
            MsgBox(ex.ToString)
            Exit Sub
        End Try

        DbLayer.CommitTransaction()

    End Sub


End Module
