Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' User settings of the BlockDefUpdate dialog (F_Main); each choice is saved by the dialog.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\")> _
        Public Property AppForm_BlockBaseDir() As String
            Get
                Return CType(Me("AppForm_BlockBaseDir"), String)
            End Get
            Set(ByVal value As String)
                Me("AppForm_BlockBaseDir") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AppForm_BlockSubDirSearch() As Boolean
            Get
                Return CType(Me("AppForm_BlockSubDirSearch"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppForm_BlockSubDirSearch") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AppForm_UpdateAllDrawings() As Boolean
            Get
                Return CType(Me("AppForm_UpdateAllDrawings"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppForm_UpdateAllDrawings") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AppForm_AttUpdateValue() As Boolean
            Get
                Return CType(Me("AppForm_AttUpdateValue"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppForm_AttUpdateValue") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AppForm_AttUpdateTextHeight() As Boolean
            Get
                Return CType(Me("AppForm_AttUpdateTextHeight"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppForm_AttUpdateTextHeight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AppForm_AttUpdateTextScale() As Boolean
            Get
                Return CType(Me("AppForm_AttUpdateTextScale"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppForm_AttUpdateTextScale") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AppForm_AttUpdatePosition() As Boolean
            Get
                Return CType(Me("AppForm_AttUpdatePosition"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppForm_AttUpdatePosition") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AppForm_AttUpdateRotation() As Boolean
            Get
                Return CType(Me("AppForm_AttUpdateRotation"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppForm_AttUpdateRotation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("TORTERIO_BlockDefUpdate_Warning")> _
        Public Property AppForm_WarningLayerName() As String
            Get
                Return CType(Me("AppForm_WarningLayerName"), String)
            End Get
            Set(ByVal value As String)
                Me("AppForm_WarningLayerName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property AppForm_WarningLayerColorIndex() As Short
            Get
                Return CType(Me("AppForm_WarningLayerColorIndex"), Short)
            End Get
            Set(ByVal value As Short)
                Me("AppForm_WarningLayerColorIndex") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.TORTERIO.My.MySettings
            Get
                Return Global.TORTERIO.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
