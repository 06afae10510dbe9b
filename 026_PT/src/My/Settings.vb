' The program's user settings (My.Settings), read and written under these names by RalnoVo, License,
' Settings, Import and PanomorphToolbox, with the product the licence is checked for.
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' One instance serves the whole process. Synchronized wraps it so reads and writes of its
        ''' values go through a lock, and Default hands out this wrapper.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>Mono writes a setting that is not read, or keeps its default, as a blank value, so each is set to its value before a save.</summary>
        Public Overrides Sub Save()
            ' Reading each value through the indexer loads it, or its default if nothing is
            ' stored, and writing it back marks it as set. This gives the base Save a value for
            ' every property, so the loop must run before MyBase.Save.
            For Each prop As Global.System.Configuration.SettingsProperty In Me.Properties
                Me(prop.Name) = Me(prop.Name)
            Next
            ' Writes the user-scoped values to the user's configuration store.
            MyBase.Save()
        End Sub

        ''' <summary>The product the program runs as and is licensed for.</summary>
        Public Enum Products
            ''' <summary>
            ''' The default text "None" is converted to this member by name, so renaming a member
            ''' changes which stored text reads back.
            ''' </summary>
            None
            MIRAVEL
            Aries
            DigiSewer
        End Enum

        ''' <summary>
        ''' Stored under the key LicensedProduct. The getter's CType turns the stored object back
        ''' into Products.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("None")>
        Public Property LicensedProduct() As Products
            Get
                Return CType(Me("LicensedProduct"), Products)
            End Get
            Set(ByVal value As Products)
                Me("LicensedProduct") = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty string rather than Nothing.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastRunVersion() As String
            Get
                Return CType(Me("LastRunVersion"), String)
            End Get
            Set(ByVal value As String)
                Me("LastRunVersion") = value
            End Set
        End Property

        ''' <summary>
        ''' The default text "False" is converted to Boolean on first read, as with the other flags.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property AutoSave() As Boolean
            Get
                Return CType(Me("AutoSave"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutoSave") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property OverrideIPFTypeCheck() As Boolean
            Get
                Return CType(Me("OverrideIPFTypeCheck"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("OverrideIPFTypeCheck") = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the flags above it, this one starts as True.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property ImportPACP() As Boolean
            Get
                Return CType(Me("ImportPACP"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ImportPACP") = value
            End Set
        End Property

        ''' <summary>
        ''' Directory and template paths stay empty until one is assigned.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property IPFOpenLastDirectory() As String
            Get
                Return CType(Me("IPFOpenLastDirectory"), String)
            End Get
            Set(ByVal value As String)
                Me("IPFOpenLastDirectory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastTemplatePath() As String
            Get
                Return CType(Me("LastTemplatePath"), String)
            End Get
            Set(ByVal value As String)
                Me("LastTemplatePath") = value
            End Set
        End Property

        ''' <summary>
        ''' The default is a fixed Windows path. It is only a starting value and is replaced when
        ''' set.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("C:\Program Files\MIRAVEL\MIRAVEL Scanner.exe")>
        Public Property MIRAVELScannerLocation() As String
            Get
                Return CType(Me("MIRAVELScannerLocation"), String)
            End Get
            Set(ByVal value As String)
                Me("MIRAVELScannerLocation") = value
            End Set
        End Property

        ''' <summary>
        ''' Empty until a path is assigned. Nothing here checks that the file exists.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PointCloudAppPath() As String
            Get
                Return CType(Me("PointCloudAppPath"), String)
            End Get
            Set(ByVal value As String)
                Me("PointCloudAppPath") = value
            End Set
        End Property

        ''' <summary>
        ''' The four splitter sizes start at 0. In each property, the key used by the getter and the
        ''' setter must equal the property name, because the settings base finds values by that
        ''' name.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property MainHorizontalSplitterSize() As Integer
            Get
                Return CType(Me("MainHorizontalSplitterSize"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("MainHorizontalSplitterSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property MainVerticalSplitterSize() As Integer
            Get
                Return CType(Me("MainVerticalSplitterSize"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("MainVerticalSplitterSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property InletOutletHorizontalSplitterSize() As Integer
            Get
                Return CType(Me("InletOutletHorizontalSplitterSize"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("InletOutletHorizontalSplitterSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property InletOutletVerticalSplitterSize() As Integer
            Get
                Return CType(Me("InletOutletVerticalSplitterSize"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("InletOutletVerticalSplitterSize") = value
            End Set
        End Property

        ''' <summary>
        ''' "0, 0" is parsed into the origin Point. The same text gives a zero Size for the size
        ''' settings.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property LastLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("LastLocation"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("LastLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property LastSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("LastSize"), Global.System.Drawing.Size)
            End Get
            Set(ByVal value As Global.System.Drawing.Size)
                Me("LastSize") = value
            End Set
        End Property

        ''' <summary>
        ''' The viewer window locations are kept apart from LastLocation, so each window restores to
        ''' its own place.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property LastPanomorphLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("LastPanomorphLocation"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("LastPanomorphLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property LastUnfoldedLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("LastUnfoldedLocation"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("LastUnfoldedLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property LastUnfoldedSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("LastUnfoldedSize"), Global.System.Drawing.Size)
            End Get
            Set(ByVal value As Global.System.Drawing.Size)
                Me("LastUnfoldedSize") = value
            End Set
        End Property

        ''' <summary>
        ''' "Normal" is parsed by name into FormWindowState.Normal.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Normal")>
        Public Property LastUnfoldedWindowState() As Global.System.Windows.Forms.FormWindowState
            Get
                Return CType(Me("LastUnfoldedWindowState"), Global.System.Windows.Forms.FormWindowState)
            End Get
            Set(ByVal value As Global.System.Windows.Forms.FormWindowState)
                Me("LastUnfoldedWindowState") = value
            End Set
        End Property

        ''' <summary>
        ''' Has no DefaultSettingValue, so its starting value comes from the settings system rather
        ''' than from this file. The same applies to the local orientation below.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property LargeUnfoldedOrientation() As Global.PT.Media.UnfoldedView.Orientation
            Get
                Return CType(Me("LargeUnfoldedOrientation"), Global.PT.Media.UnfoldedView.Orientation)
            End Get
            Set(ByVal value As Global.PT.Media.UnfoldedView.Orientation)
                Me("LargeUnfoldedOrientation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property LocalUnfoldedOrientation() As Global.PT.Media.UnfoldedView.Orientation
            Get
                Return CType(Me("LocalUnfoldedOrientation"), Global.PT.Media.UnfoldedView.Orientation)
            End Get
            Set(ByVal value As Global.PT.Media.UnfoldedView.Orientation)
                Me("LocalUnfoldedOrientation") = value
            End Set
        End Property

        ''' <summary>
        ''' Numeric defaults are given as text and converted to Integer on first read. Nothing here
        ''' limits their range.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100")>
        Public Property CameraSpeedStep() As Integer
            Get
                Return CType(Me("CameraSpeedStep"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("CameraSpeedStep") = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at 50. The value is stored as given, with no check against zero.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("50")>
        Public Property AccelDivisor() As Integer
            Get
                Return CType(Me("AccelDivisor"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("AccelDivisor") = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at 100. The control's own PlayRate is a separate property from this setting.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100")>
        Public Property PlayRate() As Integer
            Get
                Return CType(Me("PlayRate"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("PlayRate") = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as True.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property ShowTickMarks() As Boolean
            Get
                Return CType(Me("ShowTickMarks"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowTickMarks") = value
            End Set
        End Property

        ''' <summary>
        ''' Holds a whole InspectionInfo object, written with the other settings when Save runs.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property LastInspection() As Global.My.InspectionInfo
            Get
                Return CType(Me("LastInspection"), Global.My.InspectionInfo)
            End Get
            Set(ByVal value As Global.My.InspectionInfo)
                Me("LastInspection") = value
            End Set
        End Property

        ''' <summary>
        ''' Holds a whole list of CustomerInfo as one setting, so Save writes the list as a single
        ''' value.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property CustomersInfo() As Global.System.Collections.Generic.List(Of Global.My.CustomerInfo)
            Get
                Return CType(Me("CustomersInfo"), Global.System.Collections.Generic.List(Of Global.My.CustomerInfo))
            End Get
            Set(ByVal value As Global.System.Collections.Generic.List(Of Global.My.CustomerInfo))
                Me("CustomersInfo") = value
            End Set
        End Property

    End Class

    ''' <summary>The last inspection started: its template's name and its inspection type.</summary>
    Public Class InspectionInfo
        ''' <summary>
        ''' Initialized to an empty string, so a new instance never has a Nothing name.
        ''' </summary>
        Public Property Name As String = ""
        ''' <summary>
        ''' Has no initializer, so it starts at 0.
        ''' </summary>
        Public Property InspectionType As Integer
    End Class

    ''' <summary>A customer (template) by name, with the header field orders chosen for it.</summary>
    Public Class CustomerInfo
        Public Property Name As String = ""
        ''' <summary>
        ''' The three order lists have no initializer and are Nothing until assigned.
        ''' </summary>
        Public Property MainlineHeaderOrder As Global.System.Collections.Generic.List(Of String)
        Public Property ManholeHeaderOrder As Global.System.Collections.Generic.List(Of String)
        Public Property InletOutletHeaderOrder As Global.System.Collections.Generic.List(Of String)
    End Class

    ''' <summary>
    ''' HideModuleName lets code write My.Settings without naming this module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                ' Returns the single synchronized instance created with the class, not a new one
                ' per call.
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
