' My.Settings of the LorriLia Library Agent: the user settings that the forms read and write
' (typed from their uses; LibraryType holds a Globals.DatabaseType, TransferBehavior a
' General.TransferBehavior value).
Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        Protected Overrides Sub OnSettingsSaving(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CancelEventArgs)
            ' Mono writes every setting, one not set in this run as a blank value that the next
            ' start reads instead of the default: each is set to its value so that it is written.
            For Each value As Global.System.Configuration.SettingsPropertyValue In PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
            MyBase.OnSettingsSaving(sender, e)
        End Sub

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AutoDelete() As Boolean
            Get
                Return CType(Me("AutoDelete"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutoDelete") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AutoLaunchView() As Boolean
            Get
                Return CType(Me("AutoLaunchView"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutoLaunchView") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property AutoSearch() As Boolean
            Get
                Return CType(Me("AutoSearch"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutoSearch") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CallUpgrade() As Boolean
            Get
                Return CType(Me("CallUpgrade"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CallUpgrade") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DBPassword() As String
            Get
                Return CType(Me("DBPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("DBPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DBUsername() As String
            Get
                Return CType(Me("DBUsername"), String)
            End Get
            Set(ByVal value As String)
                Me("DBUsername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("999")> _
        Public Property DeleteAfter() As Integer
            Get
                Return CType(Me("DeleteAfter"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DeleteAfter") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property GroupByData() As Boolean
            Get
                Return CType(Me("GroupByData"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("GroupByData") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property GroupChrono() As Boolean
            Get
                Return CType(Me("GroupChrono"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("GroupChrono") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Year")> _
        Public Property GroupChronoLevel() As String
            Get
                Return CType(Me("GroupChronoLevel"), String)
            End Get
            Set(ByVal value As String)
                Me("GroupChronoLevel") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property GroupFieldName() As String
            Get
                Return CType(Me("GroupFieldName"), String)
            End Get
            Set(ByVal value As String)
                Me("GroupFieldName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property LibraryMergeEnabled() As Boolean
            Get
                Return CType(Me("LibraryMergeEnabled"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("LibraryMergeEnabled") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property LibraryStatusCheck() As Boolean
            Get
                Return CType(Me("LibraryStatusCheck"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("LibraryStatusCheck") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property LibraryType() As Integer
            Get
                Return CType(Me("LibraryType"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("LibraryType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
        Public Property Location() As Global.System.Drawing.Point
            Get
                Return CType(Me("Location"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("Location") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUArchiveDir() As String
            Get
                Return CType(Me("MRUArchiveDir"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUArchiveDir") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRULibrary() As String
            Get
                Return CType(Me("MRULibrary"), String)
            End Get
            Set(ByVal value As String)
                Me("MRULibrary") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUMergeDir() As String
            Get
                Return CType(Me("MRUMergeDir"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUMergeDir") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property MRUOptionTab() As Integer
            Get
                Return CType(Me("MRUOptionTab"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("MRUOptionTab") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUServerConnectionString() As String
            Get
                Return CType(Me("MRUServerConnectionString"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUServerConnectionString") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUStagingDir() As String
            Get
                Return CType(Me("MRUStagingDir"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUStagingDir") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUTemplateFilter() As String
            Get
                Return CType(Me("MRUTemplateFilter"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUTemplateFilter") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MySQLDatabase() As String
            Get
                Return CType(Me("MySQLDatabase"), String)
            End Get
            Set(ByVal value As String)
                Me("MySQLDatabase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MySQLServer() As String
            Get
                Return CType(Me("MySQLServer"), String)
            End Get
            Set(ByVal value As String)
                Me("MySQLServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property NoLibrary() As Boolean
            Get
                Return CType(Me("NoLibrary"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("NoLibrary") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("832, 618")> _
        Public Property Size() As Global.System.Drawing.Size
            Get
                Return CType(Me("Size"), Global.System.Drawing.Size)
            End Get
            Set(ByVal value As Global.System.Drawing.Size)
                Me("Size") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("2")> _
        Public Property TransferBehavior() As Integer
            Get
                Return CType(Me("TransferBehavior"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("TransferBehavior") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property TransferDisabled() As Boolean
            Get
                Return CType(Me("TransferDisabled"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("TransferDisabled") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property TransferOnly() As Boolean
            Get
                Return CType(Me("TransferOnly"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("TransferOnly") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property UNCPaths() As Boolean
            Get
                Return CType(Me("UNCPaths"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("UNCPaths") = value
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
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
