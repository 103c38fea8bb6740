Imports System.IO

Namespace Update
Public Class UpdateCFG
    Public ServerPathAbs As String = "http://update.example/downloads/TORTERIOUpdate/"
    Public ServerpathRel As String
    'Update
    Public ShowForm As Boolean = True 'Code=(2) '/w Show Form
    Public doBackup As Boolean = False 'Code=(3) '/b Backup:0 or 1
    Public doExchange As Boolean = True 'Code=(4) '/e Exchange New Files
    Public doDebug As Boolean = False 'Code=(5) '/g For debug reasons
    Public AddNewFiles As Boolean = False 'Code=(6) '/n: Add new files if not existing locally
    Public DoAppActivate As String = "" 'Code=(7) '/h Activate this app 
    Public SearchSubForlders As Boolean = True 'Code=(8) '/f: Search in Subfolders for Updates
    Public AskForUpdate As Boolean = False 'Code=(9) '/k: Update only if AskFuer Update is -1 (true)
    Public DeleteFiles As Boolean = True 'Code=(10) '/p: Delete files at Update-Operations
    Public WaitforMainExeToClose As Boolean = True 'Code=(11) '/x: Wait for the main exe to close
    Public RunSynchron As Boolean = True 'Code=(12) '/y: Run Updateprocess Synchron
    Public Silent As Boolean = False 'Code=(14) '/_silent: Silent update
    Public UseExternServer As Boolean = True 'Code=(15) '/*int: Use the external server
    Public FilesToIgnore As String = "" 'Code=(16) '/1: Files to ignore
    Public ShowSplash As Boolean = False 'Code=(17) '/?: ShowSplash

    Public AppID As Integer = 0
    Public AppName As String = False
    Public AppVer As String = False

    ''' <summary>
    ''' Builds the updater's command line. When IsOnlyCheck is True, the wait-for-close (-#k) and
    ''' activate (-r) switches are left out.
    ''' </summary>
    Public Function getCmds(localpath As String, IsOnlyCheck As Boolean) As String
        getCmds = ""

        '''''''''''''''''''UPDATE.EXE Parameters (After Start)''''''''''''''''''''''''''''''''
        Dim mtext As String
        mtext = "-s" & "'" & localpath & "'"
        ' The two parts are joined with no separator, so ServerPathAbs must end with "/" and
        ' ServerpathRel must not start with one.
        mtext = mtext & " -t" & "'" & ServerPathAbs & ServerpathRel & "'"
        mtext = mtext & " -w" & IIf(ShowForm, "+", "-") & " " 'Update Form anzeigen oder verstecken
        mtext = mtext & " -b" & IIf(doBackup, "bak", "-") & " " 'Backup Creation Yes/No
        mtext = mtext & IIf(doExchange, "-e+ ", "-e- ") 'Misses sometimes because of exe-running..

        If doDebug Then
            mtext = mtext & "-g " ': Debug Mode an, bedeutet: Update 5., PCDDEBUG
        End If

        If AddNewFiles Then mtext = mtext & " -n" ': Neue Dateien einfügen, die bis jetzt noch nicht im Verzeichnis sind.
        If SearchSubForlders Then mtext = mtext & " -f" ': In Subdirectories auch suchen.
        If AskForUpdate Then mtext = mtext & " -h" ': Nur aktualisieren wenn der File updatefile vorhanden ist
        If DeleteFiles Then mtext = mtext & " -#p" ': -#f' Löscht Files (nur sinnvoll wenn -e+ vorhanden ist)
        If Silent Then mtext = mtext & " -#silent" ': Silent Update immer wenn möglich
        'Als Start Prozess der Mainexe = Update Main EXE aktualisieren

        If Not IsOnlyCheck AndAlso WaitforMainExeToClose Then
            ' Passes this process's executable name without extension, e.g. "TORTERIO" for
            ' "TORTERIO.exe", so the updater can wait for it to close before replacing files.
            mtext = mtext & " -#k'" & IO.Path.GetFileNameWithoutExtension(Process.GetCurrentProcess.MainModule.FileName) & "'"
        End If

        If Not IsOnlyCheck AndAlso DoAppActivate <> String.Empty Then
            mtext = mtext & " -r" & "'" & DoAppActivate & "'" ': "Activate the Application onleft Windo") 'got no effekt...
        End If

        ' The switch is inverted: -#int is added only when the external server is off.
        If UseExternServer = False Then
            mtext = mtext & " -#int"
        End If

        ' A list of only separators, e.g. ";;", counts as empty and adds no -ignore switch.
        If FilesToIgnore.Replace(";", "").Length > 0 Then
            mtext = mtext & " -ignore" & "'" & FilesToIgnore & "'"
        End If

        getCmds = mtext
    End Function
End Class
End Namespace
