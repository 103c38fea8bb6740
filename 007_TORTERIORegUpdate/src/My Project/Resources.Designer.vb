'------------------------------------------------------------------------------
' Strings of TORTERIORegUpdate (My.Resources), kept in step with Resources.resx.
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("TORTERIO.RegUpdate.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property msgRegTestVersion() As String
            Get
                Return ResourceManager.GetString("msgRegTestVersion", Culture)
            End Get
        End Property

        ''' <summary>Refusal text with the retry question; %CAUSE stands for the cause.</summary>
        Friend ReadOnly Property msgRegNotSuccessful() As String
            Get
                Return ResourceManager.GetString("msgRegNotSuccessful", Culture)
            End Get
        End Property

        Friend ReadOnly Property msgRegSuccessfull() As String
            Get
                Return ResourceManager.GetString("msgRegSuccessfull", Culture)
            End Get
        End Property

        Friend ReadOnly Property msgCopyToClipboard() As String
            Get
                Return ResourceManager.GetString("msgCopyToClipboard", Culture)
            End Get
        End Property

        Friend ReadOnly Property eMailCompanyRequestSubject() As String
            Get
                Return ResourceManager.GetString("eMailCompanyRequestSubject", Culture)
            End Get
        End Property

        Friend ReadOnly Property eMailCompanyRequestBody() As String
            Get
                Return ResourceManager.GetString("eMailCompanyRequestBody", Culture)
            End Get
        End Property
    End Module
End Namespace
