''' <summary>
''' Starts the refusing registration service stand-in (stubs/RegService) once for the class.
''' </summary>
Public Class RegServiceFixture
    Implements IDisposable
    ''' <summary>
    ''' One host serves every test of the class through IClassFixture: it is started in the
    ''' constructor and stopped in Dispose.
    ''' </summary>
    Private ReadOnly pService As New RegService.RegServiceHost

    Public Sub New()
        pService.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pService.Stop()
    End Sub
End Class

''' <summary>
''' Licence check and registration of a made-up application, silent, against the stand-in.
''' Needs MONO_IOMAP=all (the code builds "\REG_" paths) and a display (F_Message is a form).
''' </summary>
Public Class RegistrationTests
    Implements IClassFixture(Of RegServiceFixture), IDisposable
    ''' <summary>
    ''' The random eight-hex-digit suffix gives each test instance its own application name, so code
    ''' files and folders from other tests never collide.
    ''' </summary>
    Private ReadOnly pAppName As String = "RegUpdateTest_" & Guid.NewGuid.ToString("N").Substring(0, 8)
    ''' <summary>
    ''' GetCodeFileName gives the path the licence check reads; Dispose deletes the whole folder
    ''' that holds it.
    ''' </summary>
    Private ReadOnly pCodeFile As String = Registration.Registration.GetCodeFileName(pAppName)
    ' doWebregister also reads sibling folders: the direct calls get a folder tree of their own.
    Private ReadOnly pTempRoot As String = Path.Combine(Path.GetTempPath(), pAppName)
    Private ReadOnly pTempCodeFile As String = Path.Combine(pTempRoot, "App", "App.TORTERIOCod")
    Private ReadOnly pRegFile As String = Path.Combine(pTempRoot, "App", "REG_App.TORTERIOCod")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Both trees are removed recursively, taking the REG_ file that doWebregister writes
        ' beside the code file with them.
        If Directory.Exists(Path.GetDirectoryName(pCodeFile)) Then Directory.Delete(Path.GetDirectoryName(pCodeFile), True)
        If Directory.Exists(pTempRoot) Then Directory.Delete(pTempRoot, True)
    End Sub

    <Fact>
    Public Sub Check_RefusesWithoutCodeFileAndWithCodeNotReadingBackValid()
        ' This first call comes before any code file exists: it must answer False, and the next
        ' line checks that it also created no file.
        Assert.False(Registration.Registration.TORTERIO_isregistered(pAppName, "4711", "1", "20200101", False, True, "", False))
        Assert.False(File.Exists(pCodeFile))
        ' Sixteen equal hex pairs give a CODE line in the expected layout, followed by the Name
        ' and NR lines that doWebregister writes. Reading it back still gives CodeOK False, so the
        ' licence check refuses again.
        File.WriteAllLines(pCodeFile, {"CODE: " & String.Join(" ", Enumerable.Repeat("4F", 16)), "Name: ACME", "NR: 11", "NR: 22", "NR: ACME"})
        Assert.False(Registration.Registration.CheckCodeFromFile(pCodeFile).CodeOK)
        Assert.False(Registration.Registration.TORTERIO_isregistered(pAppName, "4711", "1", "20200101", False, True, "", False))
    End Sub

    <Fact>
    Public Sub Register_Silent_WritesRegFileAndGetsNoCodeWhenRefused()
        ' The last message ID is taken before and compared after the call; an unchanged ID means
        ' doWebregister reported no error.
        Dim lastID As Long = TORTERIOMessaging.MessagesLastID
        ' The service gives no code, so no code file appears at pTempCodeFile. The REG_ file in
        ' the same folder is still written.
        Dim info As CodeInfo = F_Message.doWebregister("4711", pAppName, "acme", "3", "11;22", pTempCodeFile, "11", "22", False, True)
        Assert.True(info Is Nothing OrElse Not info.CodeOK)
        Assert.Equal(lastID, TORTERIOMessaging.MessagesLastID) ' the stand-in answered: no error was reported
        Assert.False(File.Exists(pTempCodeFile))
        Dim lines() As String = File.ReadAllLines(pRegFile)
        Assert.Equal({"Applicationnumber: 4711", "Version:    3", "Ablaufdatum: "}, lines.Take(3))
        Assert.Equal({"Name: ACME", "'Anwender: ", "'eMail: ", "'Tel.:", "'Kommentar: ", "NR: 11", "NR: 22", "NR: ACME"}, lines.Skip(4))
    End Sub

    <Fact>
    Public Sub DoWebregister_FillsDialogFromExistingFileLines()
        Directory.CreateDirectory(Path.GetDirectoryName(pRegFile))
        ' The name argument of the call below is empty, so the name, user, mail and phone are
        ' expected to be taken over from this existing file.
        File.WriteAllLines(pRegFile, {"Applicationnumber: 4711", "Name: MUSTER GMBH", "'Anwender: Hans Muster", "'eMail: hans@muster.example", "'Tel.: 0123 4567", "NR: 11"})
        F_Message.doWebregister("4711", pAppName, "", "3", "11;22", pTempCodeFile, "11", "22", False, True)
        Dim lines() As String = File.ReadAllLines(pRegFile)
        Assert.Contains("Name: MUSTER GMBH", lines)
        Assert.Contains("'Anwender: Hans Muster", lines)
        Assert.Contains("'eMail: hans@muster.example", lines)
        ' The phone line comes back without the space after its colon, and the last NR line is now
        ' the name read from the file.
        Assert.Contains("'Tel.:0123 4567", lines)
        Assert.Equal("NR: MUSTER GMBH", lines.Last)
    End Sub
End Class
