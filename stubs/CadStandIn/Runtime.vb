' Stand-in for the CAD host (AutoCAD / BricsCAD .NET API, Runtime): plug-in entry interface,
' command attribute and the class descriptor of database objects. Not the maker's library.
#If BRX Then
Namespace Teigha.Runtime
#Else
Namespace Autodesk.AutoCAD.Runtime
#End If

    ''' <summary>implemented by a plug-in; the host calls Initialize when it loads the assembly</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <Flags>
    Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        UsePickSet = 2
        Redraw = 4
        NoHistory = 8388608
        Session = 2097152
        Interruptible = 4194304
        NoBlockEditor = 33554432
    End Enum

    ''' <summary>marks a Shared or instance method as a command the host can run by its name</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags
        Public Sub New(ByVal globalName As String)
            Me.New(globalName, CommandFlags.Modal)
        End Sub
        Public Sub New(ByVal globalName As String, ByVal flags As CommandFlags)
            Me.GlobalName = globalName
            Me.Flags = flags
        End Sub
    End Class

    ''' <summary>class descriptor of a database object</summary>
    Public NotInheritable Class RXClass
        Public ReadOnly Property Name As String
        Public ReadOnly Property DxfName As String
        Friend Sub New(ByVal name As String, ByVal dxfName As String)
            Me.Name = name
            Me.DxfName = dxfName
        End Sub
    End Class

End Namespace
