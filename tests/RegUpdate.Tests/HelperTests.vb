''' <summary>
''' Updater command line, file encoding and the code generator.
''' </summary>
Public Class HelperTests

    <Fact>
    Public Sub GetCmds_Switches()
        ' The first argument becomes the quoted -s path, and ServerpathRel is appended to the
        ' download base in -t. With the second argument False, the command also carries a -#k key
        ' and an -r switch naming DoAppActivate; with True both are left out, which is what the
        ' check asserts.
        Dim cfg As New Update.UpdateCFG With {.ServerpathRel = "App/", .DoAppActivate = "App", .FilesToIgnore = ";", .UseExternServer = False}
        Dim full As String = cfg.getCmds("C:\App", False)
        Assert.StartsWith("-s'C:\App' -t'http://update.example/downloads/TORTERIOUpdate/App/' -w+  -b- -e+ ", full)
        Assert.Contains(" -#k'", full)
        Assert.Contains(" -r'App'", full)
        Assert.EndsWith(" -#int", full)
        Dim check As String = cfg.getCmds("C:\App", True)
        Assert.DoesNotContain("-#k", check)
        Assert.DoesNotContain(" -r'", check)
        ' Both settings change at once. The check-only command is then expected to end in -#p
        ' followed by an -ignore switch with the whole list, instead of the closing -#int seen
        ' above.
        cfg.FilesToIgnore = "a.dll;b.dll"
        cfg.UseExternServer = True
        Assert.EndsWith(" -#p -ignore'a.dll;b.dll'", cfg.getCmds("C:\App", True))
    End Sub

    <Fact>
    Public Sub GetEncoding_ByBomAndByParsing()
        Dim f As String = Path.GetTempFileName()
        Try
            ' UnicodeEncoding(False, True) writes little-endian UTF-16 with a byte order mark. The
            ' two files after it are written as bare bytes with no mark, so GetEncoding has to
            ' tell UTF-8 from iso-8859-1 by the bytes themselves.
            File.WriteAllText(f, "Grüße", New UnicodeEncoding(False, True))
            Assert.Equal(Encoding.Unicode, FileHelper.GetEncoding(f))
            File.WriteAllBytes(f, Encoding.UTF8.GetBytes("Grüße"))
            Assert.Equal("utf-8", FileHelper.GetEncoding(f).WebName)
            File.WriteAllBytes(f, Encoding.GetEncoding("iso-8859-1").GetBytes("Grüße"))
            Assert.Equal("iso-8859-1", FileHelper.GetEncoding(f).WebName)
        Finally
            File.Delete(f)
        End Try
    End Sub

    <Fact>
    Public Sub CodeGen_DecodesWhatItEncodes()
        Dim CG As New CodeGen
        Dim text As String = "Grüße; 12:34 äöü ß!"
        Dim coded As String = CG.Code(text, 4711)
        ' The coded form is expected to be only groups of a space and two uppercase hex digits.
        ' Decoding with the neighbouring key 4712 must not give the text back.
        Assert.Matches("^( [0-9A-F]{2})+$", coded)
        Assert.Equal(text, CG.Decode(coded, 4711))
        Assert.NotEqual(text, CG.Decode(coded, 4712))
        ' The code read back splits into AppNr, Version and EndDat, which together give the input
        ' text again, yet CodeOK is still expected to be False for this code.
        Dim info As CodeInfo = CG.ReadCode(CG.GenerateCode("Hallo Welt 1234", "11;22;ACME"), "11;22;ACME")
        Assert.Equal("Hallo Welt 1234", info.AppNr & info.Version & info.EndDat)
        Assert.False(info.CodeOK)
    End Sub
End Class
