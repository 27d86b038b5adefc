Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ConxSQL() As String
            Get
                Return CType(Me("ConxSQL"), String)
            End Get
            Set
                Me("ConxSQL") = Value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property Serial() As String
            Get
                Return CType(Me("Serial"), String)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property EmpAct() As String
            Get
                Return CType(Me("EmpAct"), String)
            End Get
            Set
                Me("EmpAct") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PaisAct() As String
            Get
                Return CType(Me("PaisAct"), String)
            End Get
            Set
                Me("PaisAct") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property VerSaint() As String
            Get
                Return CType(Me("VerSaint"), String)
            End Get
            Set
                Me("VerSaint") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LicenSaintClient() As String
            Get
                Return CType(Me("LicenSaintClient"), String)
            End Get
            Set
                Me("LicenSaintClient") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property CodSucu() As String
            Get
                Return CType(Me("CodSucu"), String)
            End Get
            Set
                Me("CodSucu") = Value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("server=127.0.0.1;port=3306;database=nube;user id=nube;password=nube")>
        Public ReadOnly Property ConexNube() As String
            Get
                Return CType(Me("ConexNube"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")>
        Public ReadOnly Property CorreoHost() As String
            Get
                Return CType(Me("CorreoHost"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2525")>
        Public ReadOnly Property CorreoPuerto() As String
            Get
                Return CType(Me("CorreoPuerto"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("instalaciones@localhost")>
        Public ReadOnly Property CorreoEmail() As String
            Get
                Return CType(Me("CorreoEmail"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property CorreoPassword() As String
            Get
                Return CType(Me("CorreoPassword"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Instalación FTPMall")>
        Public ReadOnly Property CorreoTitulo() As String
            Get
                Return CType(Me("CorreoTitulo"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Ftpm.1234")>
        Public ReadOnly Property ClaveSOLDANEX() As String
            Get
                Return CType(Me("ClaveSOLDANEX"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property ApiKeySaint() As String
            Get
                Return CType(Me("ApiKeySaint"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.FTPMall.My.MySettings
            Get
                Return Global.FTPMall.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
