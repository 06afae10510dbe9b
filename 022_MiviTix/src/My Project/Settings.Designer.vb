Option Strict On
Option Explicit On

' The GPS port settings (ConfigureComm, GPSConfigure) and the dialog's last position.
Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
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
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property COMPortName() As String
            Get
                Return CType(Me("COMPortName"), String)
            End Get
            Set(ByVal value As String)
                Me("COMPortName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
        Public Property ConfigureFormLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("ConfigureFormLocation"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("ConfigureFormLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("4800")> _
        Public Property COMPortBaud() As Integer
            Get
                Return CType(Me("COMPortBaud"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("COMPortBaud") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("8")> _
        Public Property COMPortDataBits() As Integer
            Get
                Return CType(Me("COMPortDataBits"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("COMPortDataBits") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("None")> _
        Public Property COMPortHandshake() As Global.System.IO.Ports.Handshake
            Get
                Return CType(Me("COMPortHandshake"), Global.System.IO.Ports.Handshake)
            End Get
            Set(ByVal value As Global.System.IO.Ports.Handshake)
                Me("COMPortHandshake") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("None")> _
        Public Property COMPortParity() As Global.System.IO.Ports.Parity
            Get
                Return CType(Me("COMPortParity"), Global.System.IO.Ports.Parity)
            End Get
            Set(ByVal value As Global.System.IO.Ports.Parity)
                Me("COMPortParity") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("One")> _
        Public Property COMPortStopBits() As Global.System.IO.Ports.StopBits
            Get
                Return CType(Me("COMPortStopBits"), Global.System.IO.Ports.StopBits)
            End Get
            Set(ByVal value As Global.System.IO.Ports.StopBits)
                Me("COMPortStopBits") = value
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
        Friend ReadOnly Property Settings() As Global.MiviTix.My.MySettings
            Get
                Return Global.MiviTix.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
