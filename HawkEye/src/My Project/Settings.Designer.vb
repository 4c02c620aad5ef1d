Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        ''' <summary>Each setting is written with its value: Mono's Save writes one never assigned empty (the paths of the next start were lost).</summary>
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each p As Global.System.Configuration.SettingsProperty In Properties
                Me(p.Name) = Me(p.Name)
            Next
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\HawkEye\UTM_HAWKEYE.mdf")>
        Public Property UTM_HAWKEYEFilePath() As String
            Get
                Return LocalPath(CType(Me("UTM_HAWKEYEFilePath"), String))
            End Get
            Set
                Me("UTM_HAWKEYEFilePath") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\HawkEye\ISCWSA.mdf")>
        Public Property ISCWSAFilePath() As String
            Get
                Return LocalPath(CType(Me("ISCWSAFilePath"), String))
            End Get
            Set
                Me("ISCWSAFilePath") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\HawkEye\WMM2015.MIF")>
        Public Property MagneticFile() As String
            Get
                Return CType(Me("MagneticFile"), String)
            End Get
            Set
                Me("MagneticFile") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("QuickstartGuide.pdf")>
        Public Property QuickStart() As String
            Get
                Return CType(Me("QuickStart"), String)
            End Get
            Set
                Me("QuickStart") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("UserManual.pdf")>
        Public Property Manual() As String
            Get
                Return CType(Me("Manual"), String)
            End Get
            Set
                Me("Manual") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://downloads.example/images/DOWNLOADS/TutorialVideos")>
        Public Property TutorialVideos() As String
            Get
                Return CType(Me("TutorialVideos"), String)
            End Get
            Set
                Me("TutorialVideos") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property QS_Images() As String
            Get
                Return CType(Me("QS_Images"), String)
            End Get
            Set
                Me("QS_Images") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2")>
        Public Property HotKeyMapVersion() As String
            Get
                Return CType(Me("HotKeyMapVersion"), String)
            End Get
            Set
                Me("HotKeyMapVersion") = Value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.HawkEye.My.MySettings
            Get
                Return Global.HawkEye.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
