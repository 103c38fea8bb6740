' Stand-in for the CAD host (AutoCAD / BricsCAD .NET API, ApplicationServices and EditorInput):
' the application with its document manager (new and opened drawings, the active one), document
' locks, plug-in loading and commands, and the editor (messages to the console, current view
' with its twist). Not the maker's library.
#If BRX Then
Namespace Bricscad.ApplicationServices
#Else
Namespace Autodesk.AutoCAD.ApplicationServices
#End If

    Partial Public NotInheritable Class Application
        Private Shared ReadOnly pDocs As New DocumentCollection
        Private Shared ReadOnly pWindow As New Window
        Friend Shared ReadOnly pCommands As New Dictionary(Of String, Reflection.MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return pDocs
            End Get
        End Property
        Public Shared ReadOnly Property MainWindow As Window
            Get
                Return pWindow
            End Get
        End Property
        Public Shared Sub UpdateScreen()
            Console.Out.Flush()
        End Sub
        ''' <summary>stand-in for NETLOAD: starts each IExtensionApplication of the assembly and registers its commands</summary>
        Public Shared Sub NetLoad(ByVal plugin As Reflection.Assembly)
            For Each t As Type In plugin.GetTypes
                If GetType(IExtensionApplication).IsAssignableFrom(t) AndAlso Not t.IsAbstract Then CType(Activator.CreateInstance(t), IExtensionApplication).Initialize()
                For Each m As Reflection.MethodInfo In t.GetMethods
                    For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        pCommands(a.GlobalName) = m
                    Next
                Next
            Next
        End Sub
    End Class

    Public Class Window
        Public Sub Focus()
        End Sub
    End Class

    ''' <summary>the open drawings; Add and Open make the new document the active one</summary>
    Partial Public Class DocumentCollection
        Implements IEnumerable
        Private ReadOnly pList As New List(Of Document)
        Private pCount As Integer
        Public Property MdiActiveDocument As Document
        ''' <summary>new drawing (from the template file when it exists), named DrawingN.dwg until saved</summary>
        Public Function Add(ByVal templateFileName As String) As Document
            Dim db As New Database(True, False)
            If templateFileName <> "" AndAlso IO.File.Exists(templateFileName) Then db.ReadDwgFile(templateFileName, IO.FileShare.Read, True, "")
            pCount += 1
            db.SetFilename("Drawing" & pCount & ".dwg")
            Return Register(db)
        End Function
        Public Function Open(ByVal fileName As String, Optional ByVal forReadOnly As Boolean = False) As Document
            Dim db As New Database(False, False)
            db.ReadDwgFile(fileName, IO.FileShare.Read, True, "")
            Return Register(db)
        End Function
        Private Function Register(ByVal db As Database) As Document
            Dim RetVal As New Document(db)
            pList.Add(RetVal)
            MdiActiveDocument = RetVal
            Return RetVal
        End Function
        Friend Sub Remove(ByVal doc As Document)
            pList.Remove(doc)
            If MdiActiveDocument Is doc Then MdiActiveDocument = pList.LastOrDefault
        End Sub
        Public Sub CloseAll()
            pList.Clear()
            MdiActiveDocument = Nothing
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pList.ToList.GetEnumerator
        End Function
    End Class

    Partial Public Class Document
        Private ReadOnly pDb As Database
        Private ReadOnly pEd As Editor
        Private pCom As Object
        Friend Sub New(ByVal db As Database)
            pDb = db
            pEd = New Editor(Me)
        End Sub
        Public ReadOnly Property Database As Database
            Get
                Return pDb
            End Get
        End Property
        Public ReadOnly Property Editor As Editor
            Get
                Return pEd
            End Get
        End Property
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return pDb.TransactionManager
            End Get
        End Property
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function
        ''' <summary>the COM document (AcadDocument) of this drawing</summary>
        Public Function GetAcadDocument() As Object
            If pCom Is Nothing Then pCom = New AcadDocument(Me)
            Return pCom
        End Function
        ''' <summary>runs a command registered by NetLoad at once; a command without CommandFlags.Session runs with the document locked</summary>
        Public Sub SendStringToExecute(ByVal command As String, ByVal activate As Boolean, ByVal wrapUpInactiveDoc As Boolean, ByVal echoCommand As Boolean)
            Dim name As String = command.Trim
            If echoCommand Then pEd.WriteMessage(vbLf & "Command: " & name)
            If activate Then Application.DocumentManager.MdiActiveDocument = Me
            Dim m As Reflection.MethodInfo = Nothing
            If Not Application.pCommands.TryGetValue(name, m) Then
                pEd.WriteMessage(vbLf & "Unknown command """ & name.ToUpper & """.")
                Return
            End If
            Dim a As CommandMethodAttribute = CType(m.GetCustomAttributes(GetType(CommandMethodAttribute), False)(0), CommandMethodAttribute)
            Using l As DocumentLock = If((a.Flags And CommandFlags.Session) = 0, LockDocument(), Nothing)
                m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(m.DeclaringType)), Nothing)
            End Using
        End Sub
        Public Sub CloseAndDiscard()
            Application.DocumentManager.Remove(Me)
        End Sub
    End Class

    Public Class DocumentLock
        Implements IDisposable
        Friend Sub New()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

#If BRX Then
Namespace Bricscad.EditorInput
#Else
Namespace Autodesk.AutoCAD.EditorInput
#End If

    ''' <summary>command line of a document: messages go to the console</summary>
    Partial Public Class Editor
        Private ReadOnly pDoc As Document
        Friend Sub New(ByVal doc As Document)
            pDoc = doc
        End Sub
        Public Sub WriteMessage(ByVal message As String, ByVal ParamArray parameter() As Object)
            Console.Write(If(parameter.Length > 0, String.Format(message, parameter), message))
        End Sub
        Public Sub PostCommandPrompt()
            Console.Write(vbLf & "Command: ")
        End Sub
        Public Function GetCurrentView() As ViewTableRecord
            Return New ViewTableRecord With {.ViewTwist = pDoc.Database.pViewTwist}
        End Function
        Public Sub SetCurrentView(ByVal value As ViewTableRecord)
            pDoc.Database.pViewTwist = value.ViewTwist
        End Sub
    End Class

End Namespace
