' Wraps one Win32_ComputerSystem instance from the WMI root\CIMV2 namespace as a designer-friendly
' Component with typed properties, and lets callers enumerate, create, update, delete and invoke
' methods on such instances. Every property reads and writes through curObj, which points either
' at a bound ManagementObject (PrivateLateBoundObject) or, for an embedded object, at a
' ManagementBaseObject that is never saved; in that second mode the isEmbedded flag turns saving,
' Scope, Path and the method wrappers into no-ops returning Nothing or 0. Writable properties save
' at once through Put while AutoCommit is True, and otherwise wait for CommitObject. Shared
' GetInstances overloads return a ComputerSystemCollection that wraps each result only when read,
' StaticScope gives shared members a default scope, and nested helpers convert DMTF dates, render
' WMI nulls in property grids and expose WMI system properties.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Globalization
Imports System.Management

Namespace ROOT.CIMV2

    ' The ComputerSystem class represents a computer system running Windows.
    Public Class ComputerSystem
        Inherits System.ComponentModel.Component

        'Private property to hold the WMI namespace in which the class resides.
        Private Shared CreatedWmiNamespace As String = "ROOT\CIMV2"

        'Private property to hold the name of WMI class which created this class.
        Private Shared CreatedClassName As String = "Win32_ComputerSystem"

        'Private property to hold the underlying WMI management object
        Private PrivateLateBoundObject As System.Management.ManagementObject

        'Private property to hold the overridden scope for WMI operations on static members for this class.
        Private Shared statMgmtScope As System.Management.ManagementScope = Nothing

        'Private property to hold the AutoCommit behavior for actions like Put() and Delete()
        Private AutoCommitProp As Boolean

        'Private variables to hold the embedded property representing the WMI object
        Private embeddedObj As System.Management.ManagementBaseObject
        ''' <summary>
        ''' The object every typed property reads and writes. It is assigned the same reference as
        ''' PrivateLateBoundObject or embeddedObj, so edits made through properties are also seen
        ''' through LateBoundObject and SystemProperties.
        ''' </summary>
        Private curObj As System.Management.ManagementBaseObject
        ''' <summary>
        ''' True only after the ManagementBaseObject constructor has passed its class check; it
        ''' selects the no-save mode that each writer and method wrapper tests.
        ''' </summary>
        Private isEmbedded As Boolean

        ''' <summary>
        ''' Creates a ManagementObject with no scope, path or options. InitializeObject validates
        ''' only non-null paths, so no class check happens and the wrapper refers to no particular
        ''' instance until Path is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.InitializeObject(Nothing, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Builds the key path from a Name value through ConstructPath, e.g. keyName "SERVER01"
        ''' gives ROOT\CIMV2:Win32_ComputerSystem.Name="SERVER01". No scope is passed, so
        ''' StaticScope is not consulted here.
        ''' </summary>
        Public Sub New(ByVal keyName As String)
            MyBase.New()
            Me.InitializeObject(Nothing, New System.Management.ManagementPath(ComputerSystem.ConstructPath(keyName)), Nothing)
        End Sub

        ''' <summary>
        ''' Same key path as the single-argument overload, but the given scope decides the machine
        ''' and connection settings; a Nothing scope makes it behave like that overload.
        ''' </summary>
        Public Sub New(ByVal mgmtScope As System.Management.ManagementScope, ByVal keyName As String)
            MyBase.New()
            Me.InitializeObject(mgmtScope, New System.Management.ManagementPath(ComputerSystem.ConstructPath(keyName)), Nothing)
        End Sub

        ''' <summary>
        ''' Passing getOptions controls how the instance is fetched, both by the class check inside
        ''' InitializeObject and by later property reads, for example through a timeout.
        ''' </summary>
        Public Sub New(ByVal path As System.Management.ManagementPath, ByVal getOptions As System.Management.ObjectGetOptions)
            MyBase.New()
            Me.InitializeObject(Nothing, path, getOptions)
        End Sub

        ''' <summary>
        ''' Scope plus path without get options; the options stay Nothing, so defaults apply to
        ''' every fetch.
        ''' </summary>
        Public Sub New(ByVal mgmtScope As System.Management.ManagementScope, ByVal path As System.Management.ManagementPath)
            MyBase.New()
            Me.InitializeObject(mgmtScope, path, Nothing)
        End Sub

        Public Sub New(ByVal path As System.Management.ManagementPath)
            MyBase.New()
            Me.InitializeObject(Nothing, path, Nothing)
        End Sub

        ''' <summary>
        ''' The general form the other path constructors reduce to: any argument may be Nothing. A
        ''' non-null path whose class name differs from Win32_ComputerSystem makes the class check
        ''' fetch the object to read its __CLASS and __DERIVATION, so an unreachable or missing
        ''' instance can fail here rather than on first property access.
        ''' </summary>
        Public Sub New(ByVal mgmtScope As System.Management.ManagementScope, ByVal path As System.Management.ManagementPath, ByVal getOptions As System.Management.ObjectGetOptions)
            MyBase.New()
            Me.InitializeObject(mgmtScope, path, getOptions)
        End Sub

        ''' <summary>
        ''' Wraps an object that is already retrieved; GetInstances results, CopyTo, the enumerator
        ''' and CreateInstance all come through here. The object stays bound, so Put, Delete and
        ''' method calls work. A variable typed as ManagementObject selects this overload over the
        ''' ManagementBaseObject one because VB prefers the more derived parameter type.
        ''' </summary>
        Public Sub New(ByVal theObject As System.Management.ManagementObject)
            ' Initialize is called directly because InitializeObject is bypassed, yet AutoCommit
            ' and isEmbedded still need their starting values.
            Initialize()
            ' Accepts the exact class or any class whose __DERIVATION lists Win32_ComputerSystem,
            ' compared without regard to case; anything else throws and no wrapper is returned.
            If (CheckIfProperClass(theObject) = True) Then
                PrivateLateBoundObject = theObject
                ' The system-properties view is built over the same object reference, so it
                ' reflects later changes made through this wrapper.
                PrivateSystemProperties = New ManagementSystemProperties(PrivateLateBoundObject)
                curObj = PrivateLateBoundObject
            Else
                Throw New System.ArgumentException("Class name does not match.")
            End If
        End Sub

        ''' <summary>
        ''' For objects that arrive as embedded values rather than addressable instances. Such a
        ''' wrapper has no PrivateLateBoundObject, so property writes change only the in-memory
        ''' object, and Scope, Path, CommitObject and the WMI method wrappers do nothing.
        ''' </summary>
        Public Sub New(ByVal theObject As System.Management.ManagementBaseObject)
            Initialize()
            If (CheckIfProperClass(theObject) = True) Then
                embeddedObj = theObject
                PrivateSystemProperties = New ManagementSystemProperties(theObject)
                curObj = embeddedObj
                ' Set last, after the class check has passed; every save and method call keys off
                ' this flag.
                isEmbedded = True
            Else
                Throw New System.ArgumentException("Class name does not match.")
            End If
        End Sub

        ''' <summary>
        ''' Returns a literal, not the namespace of the wrapped object, so it reads ROOT\CIMV2 even
        ''' when a scope or path points elsewhere.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property OriginatingNamespace() As String
            Get
                Return "ROOT\CIMV2"
            End Get
        End Property

        ''' <summary>
        ''' Reports the real WMI class of the wrapped object when it can, so a subclass instance
        ''' reports the subclass name. Before curObj exists, or when the object has no class path or
        ''' __CLASS comes back as Nothing or String.Empty, it falls back to Win32_ComputerSystem.
        ''' Both CheckIfProperClass overloads compare against this value.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ManagementClassName() As String
            Get
                Dim strRet As String = CreatedClassName
                If (Not (curObj) Is Nothing) Then
                    ' ClassPath is tested before __CLASS is read, so an object without a class
                    ' path keeps the fallback name.
                    If (Not (curObj.ClassPath) Is Nothing) Then
                        strRet = CStr(curObj("__CLASS"))
                        If ((Not (strRet) Is Nothing) AndAlso (Not (strRet) Is Global.System.String.Empty)) = False Then
                            strRet = CreatedClassName
                        End If
                    End If
                End If
                Return strRet
            End Get
        End Property

        ''' <summary>
        ''' Returns the view each constructor built over the same object as curObj, giving typed
        ''' read access to the double-underscore WMI system properties.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SystemProperties() As ManagementSystemProperties
            Get
                Return PrivateSystemProperties
            End Get
        End Property
        ''' <summary>
        ''' Assigned in every constructor path right after the target of curObj is chosen, so it is
        ''' never left Nothing by a constructor that returns.
        ''' </summary>
        Private PrivateSystemProperties As ManagementSystemProperties

        ''' <summary>
        ''' Exposes the raw object for anything without a typed member here. Writes made through it
        ''' bypass AutoCommit; for a bound wrapper they reach WMI only at the next Put, for example
        ''' from CommitObject or an AutoCommit setter.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property LateBoundObject() As System.Management.ManagementBaseObject
            Get
                Return curObj
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the bound object's own scope, so a change applies to this one instance
        ''' only, unlike StaticScope. For an embedded wrapper the getter returns Nothing and the
        ''' setter is ignored.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Scope() As System.Management.ManagementScope
            Get
                If isEmbedded = False Then
                    Return PrivateLateBoundObject.Scope
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As System.Management.ManagementScope)
                If isEmbedded = False Then
                    PrivateLateBoundObject.Scope = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' When False, setters and Reset methods change only curObj and nothing reaches WMI until
        ''' CommitObject. Embedded wrappers never save, whatever this holds.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property AutoCommit() As Boolean
            Get
                Return AutoCommitProp
            End Get
            Set(ByVal value As Boolean)
                AutoCommitProp = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the bound object's path, or Nothing when embedded. The setter runs
        ''' CheckIfProperClass on the new path before assigning it, so a path of the wrong class
        ''' throws and the old path stays; for an embedded wrapper the assignment is dropped without
        ''' error.
        ''' </summary>
        <Browsable(True)> _
        Public Property Path() As System.Management.ManagementPath
            Get
                If isEmbedded = False Then
                    Return PrivateLateBoundObject.Path
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As System.Management.ManagementPath)
                If isEmbedded = False Then
                    If (CheckIfProperClass(Nothing, value, Nothing) <> True) Then
                        Throw New Global.System.ArgumentException("Class name does not match.")
                    End If
                    PrivateLateBoundObject.Path = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Process-wide default used only by the shared GetInstances overloads and CreateInstance
        ''' when they receive no scope; objects built by constructors and existing wrappers are not
        ''' affected by changing it.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shared Property StaticScope() As System.Management.ManagementScope
            Get
                Return statMgmtScope
            End Get
            Set(ByVal Value As System.Management.ManagementScope)
                statMgmtScope = Value
            End Set
        End Property

        ''' <summary>
        ''' Each Is...Null property tests the raw value in curObj for Nothing, which is how a WMI
        ''' null arrives. The typed getters substitute a default for null, so these are the only
        ''' exact way to tell absence from that default; the matching ShouldSerialize methods read
        ''' them.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsAdminPasswordStatusNull() As Boolean
            Get
                If curObj("AdminPasswordStatus") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' The stored integer is cast to the enum with no range check: 1 reads as Enabled and 3 as
        ''' Unknown0, while a null reads as NULL_ENUM_VALUE, whose value 4 follows the four defined
        ''' states.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The AdminPasswordStatus property identifies the system-wide hardware security settings for Administrator Password Status.")> _
        Public ReadOnly Property AdminPasswordStatus() As AdminPasswordStatusValues
            Get
                If (curObj("AdminPasswordStatus") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(AdminPasswordStatusValues.NULL_ENUM_VALUE), AdminPasswordStatusValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("AdminPasswordStatus")), AdminPasswordStatusValues)
            End Get
        End Property

        ''' <summary>
        ''' AutomaticResetBootOption reads a null as False, so this is what separates an unset
        ''' option from a disabled one.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsAutomaticResetBootOptionNull() As Boolean
            Get
                If curObj("AutomaticResetBootOption") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' The getter reads a null as False. The setter stores the value in curObj and, for a bound
        ''' wrapper with AutoCommit on, saves at once with Put; Put writes the whole object, so any
        ''' other pending edits in curObj are saved in the same call.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The AutomaticResetBootOption property determines whether the automatic reset boot option is enabled, i.e. whether the machine will try to reboot after a system failure." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Values: TRUE or FALSE. If TRUE, the automatic reset boot option is enabled.")> _
        Public Property AutomaticResetBootOption() As Boolean
            Get
                If (curObj("AutomaticResetBootOption") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("AutomaticResetBootOption"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                curObj("AutomaticResetBootOption") = value
                If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                    PrivateLateBoundObject.Put()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Needed because the typed getter below turns a null into False.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsAutomaticResetCapabilityNull() As Boolean
            Get
                If curObj("AutomaticResetCapability") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Read-only, so it has a ShouldSerialize method but no Reset method; a null reads as
        ''' False.
        ''' </summary>
        <Browsable(True)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The AutomaticResetCapability property determines whether the auto reboot feature is available with this machine. This capability is available on Windows NT but not on Windows 95." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Values: TRUE or FALSE. If TRUE, the automatic reset is enabled.")> _
        Public ReadOnly Property AutomaticResetCapability() As Boolean
            Get
                If (curObj("AutomaticResetCapability") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("AutomaticResetCapability"), Boolean)
            End Get
        End Property

        ''' <summary>
        ''' Distinguishes a real null from a stored 4; both read as NULL_ENUM_VALUE through the
        ''' typed getter.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsBootOptionOnLimitNull() As Boolean
            Get
                If curObj("BootOptionOnLimit") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Values 0 to 3 map in order to Reserved, Operating_system, System_utilities and
        ''' Do_not_reboot; a null becomes NULL_ENUM_VALUE, 4. Convert.ToInt32 accepts whatever
        ''' integer type the boxed WMI value uses before the cast to the enum.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("Boot Option on Limit. Identifies the system action to be taken when the Reset Limit is reached.")> _
        Public ReadOnly Property BootOptionOnLimit() As BootOptionOnLimitValues
            Get
                If (curObj("BootOptionOnLimit") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(BootOptionOnLimitValues.NULL_ENUM_VALUE), BootOptionOnLimitValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("BootOptionOnLimit")), BootOptionOnLimitValues)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsBootOptionOnWatchDogNull() As Boolean
            Get
                If curObj("BootOptionOnWatchDog") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Uses BootOptionOnWatchDogValues, numbered like BootOptionOnLimitValues: a stored 2 reads
        ''' as System_utilities and a null as NULL_ENUM_VALUE, 4.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The BootOptionOnWatchDog Property indicates the type of re-boot action to be taken after the time on the watchdog timer has elapsed.")> _
        Public ReadOnly Property BootOptionOnWatchDog() As BootOptionOnWatchDogValues
            Get
                If (curObj("BootOptionOnWatchDog") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(BootOptionOnWatchDogValues.NULL_ENUM_VALUE), BootOptionOnWatchDogValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("BootOptionOnWatchDog")), BootOptionOnWatchDogValues)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsBootROMSupportedNull() As Boolean
            Get
                If curObj("BootROMSupported") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' A null reads as False, the same as an explicit FALSE; IsBootROMSupportedNull tells them
        ''' apart.
        ''' </summary>
        <Browsable(True)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The BootROMSupported property determines whether a boot ROM is supported." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Values are TRUE or FALSE. If BootROMSupported equals TRUE, then a boot ROM i" & _
        "s supported.")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property BootROMSupported() As Boolean
            Get
                If (curObj("BootROMSupported") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("BootROMSupported"), Boolean)
            End Get
        End Property

        ''' <summary>
        ''' String properties have no Is...Null partner, ShouldSerialize method or converter: a null
        ''' comes back as Nothing directly, so callers test the result for Nothing themselves.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The BootupState property specifies how the system was started. Fail-safe boot (also called SafeBoot) bypasses the user's startup files. " & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Constraints: Must have a value.")> _
        Public ReadOnly Property BootupState() As String
            Get
                Return CType(curObj("BootupState"), String)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The Caption property is a short textual description (one-line string) of the object.")> _
        Public ReadOnly Property Caption() As String
            Get
                Return CType(curObj("Caption"), String)
            End Get
        End Property

        ''' <summary>
        ''' The exact null test for ChassisBootupState, because in its enum NULL_ENUM_VALUE and a
        ''' stored 0 share the same number.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsChassisBootupStateNull() As Boolean
            Get
                If curObj("ChassisBootupState") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' ChassisBootupStateValues puts NULL_ENUM_VALUE at 0 and the real states at 1 to 6, so a
        ''' null reads as 0 while a stored 3 reads as Safe.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The ChassisBootupState property indicates the enclosure's bootup state.")> _
        Public ReadOnly Property ChassisBootupState() As ChassisBootupStateValues
            Get
                If (curObj("ChassisBootupState") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(ChassisBootupStateValues.NULL_ENUM_VALUE), ChassisBootupStateValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("ChassisBootupState")), ChassisBootupStateValues)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The CreationClassName property indicates the name of the class or the subclass used in the creation " & _
        "of an instance. When used with the other key properties of this class, this prop" & _
        "erty allows all instances of this class and its subclasses to be uniquely identi" & _
        "fied.")> _
        Public ReadOnly Property CreationClassName() As String
            Get
                Return CType(curObj("CreationClassName"), String)
            End Get
        End Property

        ''' <summary>
        ''' The typed getter returns 0 for null, which is also a legitimate zero offset; this flag
        ''' separates the two.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsCurrentTimeZoneNull() As Boolean
            Get
                If curObj("CurrentTimeZone") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' A null reads as 0. The setter stores a Short in curObj and, under AutoCommit on a bound
        ''' wrapper, saves at once; ResetCurrentTimeZone stores Nothing through the same path to
        ''' make the WMI value null again.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The CurrentTimeZone property  indicates the amount of time the unitary computer system is offset fr" & _
        "om Coordinated Universal Time.")> _
        Public Property CurrentTimeZone() As Short
            Get
                If (curObj("CurrentTimeZone") Is Nothing) Then
                    Return CType(System.Convert.ToInt16(0), Short)
                End If
                Return CType(curObj("CurrentTimeZone"), Short)
            End Get
            Set(ByVal value As Short)
                curObj("CurrentTimeZone") = value
                If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                    PrivateLateBoundObject.Put()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Paired with DaylightInEffect, whose getter hides a null behind False.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsDaylightInEffectNull() As Boolean
            Get
                If curObj("DaylightInEffect") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Read-only; a null reads as False, so check IsDaylightInEffectNull before treating False
        ''' as a confirmed state.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The DaylightInEffect property specifies if the daylight savings is in effect. " & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Values: TRUE or FALSE.  If TRUE, daylight savings is presently being observ" & _
        "ed.  In most cases this means that the current time is one hour earlier than the" & _
        " standard time.")> _
        Public ReadOnly Property DaylightInEffect() As Boolean
            Get
                If (curObj("DaylightInEffect") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("DaylightInEffect"), Boolean)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The Description property provides a textual description of the object. ")> _
        Public ReadOnly Property Description() As String
            Get
                Return CType(curObj("Description"), String)
            End Get
        End Property

        ''' <summary>
        ''' Returned exactly as stored; Nothing when WMI holds no value.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The Domain property indicates the name of the domain to which the computer belongs.")> _
        Public ReadOnly Property Domain() As String
            Get
                Return CType(curObj("Domain"), String)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsDomainRoleNull() As Boolean
            Get
                If curObj("DomainRole") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Values 0 to 5 run from Standalone_Workstation to Primary_Domain_Controller, so a stored
        ''' 1 reads as Member_Workstation and a stored 4 as Backup_Domain_Controller; a null reads
        ''' as NULL_ENUM_VALUE, 6.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The DomainRole property indicates the role this computer plays within its assigned domain-workgrou" & _
        "p. The domain-workgroup is a collection of computers on the same network.  For e" & _
        "xample, the DomainRole property may show this computer is a ""Member Workstation"" (v" & _
        "alue of [1]).")> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        Public ReadOnly Property DomainRole() As DomainRoleValues
            Get
                If (curObj("DomainRole") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(DomainRoleValues.NULL_ENUM_VALUE), DomainRoleValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("DomainRole")), DomainRoleValues)
            End Get
        End Property

        ''' <summary>
        ''' Lets a caller tell the unknown state apart from FALSE, since the getter reports both as
        ''' False.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsEnableDaylightSavingsTimeNull() As Boolean
            Get
                If curObj("EnableDaylightSavingsTime") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' The getter maps null to False and the setter follows the same store-then-Put pattern as
        ''' the other writers. ResetEnableDaylightSavingsTime stores Nothing, so the WMI value
        ''' returns to null rather than to False.
        ''' </summary>
        <Browsable(True)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The EnableDaylightSavingsTime property indicates whether Daylight Savings Time is recognized on thi" & _
        "s machine.  FALSE - time does not move an hour ahead or behind in the year.  NUL" & _
        "L - the status of DST is unknown on this system")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property EnableDaylightSavingsTime() As Boolean
            Get
                If (curObj("EnableDaylightSavingsTime") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("EnableDaylightSavingsTime"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                curObj("EnableDaylightSavingsTime") = value
                If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                    PrivateLateBoundObject.Put()
                End If
            End Set
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsFrontPanelResetStatusNull() As Boolean
            Get
                If curObj("FrontPanelResetStatus") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Shares the numbering of the password-status enums: 0 Disabled, 1 Enabled, 2
        ''' Not_Implemented, 3 Unknown0, and NULL_ENUM_VALUE 4 for null.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The FrontPanelResetStatus property identifies the hardware security settings for the reset button o" & _
        "n the machine.")> _
        Public ReadOnly Property FrontPanelResetStatus() As FrontPanelResetStatusValues
            Get
                If (curObj("FrontPanelResetStatus") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(FrontPanelResetStatusValues.NULL_ENUM_VALUE), FrontPanelResetStatusValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("FrontPanelResetStatus")), FrontPanelResetStatusValues)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsInfraredSupportedNull() As Boolean
            Get
                If curObj("InfraredSupported") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' A null reads as False; IsInfraredSupportedNull is the exact null test.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The InfraredSupported property determines whether an infrared (IR) port exists on the computer sys" & _
        "tem." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Values are TRUE or FALSE. If InfraredSupported equals TRUE, then an IR port e" & _
        "xists.")> _
        Public ReadOnly Property InfraredSupported() As Boolean
            Get
                If (curObj("InfraredSupported") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("InfraredSupported"), Boolean)
            End Get
        End Property

        ''' <summary>
        ''' Array properties cast the WMI array straight to String(); a null yields Nothing rather
        ''' than an empty array.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("This object contains the data needed to find either the initial load device (its key) or the boot se" & _
        "rvice to request the operating system to start up. In addition, the load paramet" & _
        "ers (ie, a pathname and parameters) may also be specified.")> _
        Public ReadOnly Property InitialLoadInfo() As String()
            Get
                Return CType(curObj("InitialLoadInfo"), String())
            End Get
        End Property

        ''' <summary>
        ''' The exact absence test for InstallDate, whose getter returns Date.MinValue both for a
        ''' null and for an all-wildcard DMTF string.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsInstallDateNull() As Boolean
            Get
                If curObj("InstallDate") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' A present value is a DMTF string that ToDateTime parses and shifts into local time; a
        ''' null returns the default Date, Date.MinValue. A malformed string makes this getter throw
        ''' ArgumentOutOfRangeException from ToDateTime.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The InstallDate property is datetime value indicating when the object was installed. A lack of a v" & _
        "alue does not indicate that the object is not installed.")> _
        Public ReadOnly Property InstallDate() As Date
            Get
                If (Not (curObj("InstallDate")) Is Nothing) Then
                    Return ToDateTime(CType(curObj("InstallDate"), String))
                Else
                    Return CType(Nothing, Date)
                End If
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsKeyboardPasswordStatusNull() As Boolean
            Get
                If curObj("KeyboardPasswordStatus") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same mapping as AdminPasswordStatus, in its own enum type: 2 reads as Not_Implemented
        ''' and a null as NULL_ENUM_VALUE, 4.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The KeyboardPasswordStatus property identifies the system-wide hardware security settings for Keybo" & _
        "ard Password Status.")> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        Public ReadOnly Property KeyboardPasswordStatus() As KeyboardPasswordStatusValues
            Get
                If (curObj("KeyboardPasswordStatus") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(KeyboardPasswordStatusValues.NULL_ENUM_VALUE), KeyboardPasswordStatusValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("KeyboardPasswordStatus")), KeyboardPasswordStatusValues)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("This object contains the data identifying either the initial load device (its key) or the boot serv" & _
        "ice that requested the last operating system load. In addition, the load paramet" & _
        "ers (ie, a pathname and parameters) may also be specified.")> _
        Public ReadOnly Property LastLoadInfo() As String
            Get
                Return CType(curObj("LastLoadInfo"), String)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The Manufacturer property indicates the name of the computer manufacturer." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Example: Acme")> _
        Public ReadOnly Property Manufacturer() As String
            Get
                Return CType(curObj("Manufacturer"), String)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The Model property indicates the product name of the computer given by the manufacturer.")> _
        Public ReadOnly Property Model() As String
            Get
                Return CType(curObj("Model"), String)
            End Get
        End Property

        ''' <summary>
        ''' Name is the key ConstructPath builds instance paths from, so the value read here is what
        ''' the keyName constructors take to bind to the same instance again.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The Name property defines the label by which the object is known. When subclassed, the Name propert" & _
        "y can be overridden to be a Key property.")> _
        Public ReadOnly Property Name() As String
            Get
                Return CType(curObj("Name"), String)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The CIM_ComputerSystem object and its derivatives are Top Level Objects of CIM. They provide the sc" & _
        "ope for numerous components. Having unique CIM_System keys is required. A heuris" & _
        "tic is defined to create the CIM_ComputerSystem name to attempt to always genera" & _
        "te the same name, independent of discovery protocol. This prevents inventory and" & _
        " management problems where the same asset or entity is discovered multiple times" & _
        ", but can not be resolved to a single object. Use of the heuristic is optional, " & _
        "but recommended. " & _
        Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(10) & _
        " The NameFormat property identifies how the computer system name is generated, us" & _
        "ing a heuristic. The heuristic is outlined, in detail, in the CIM V2 Common Mode" & _
        "l specification. It assumes that the documented rules are traversed in order, to" & _
        " determine and assign a name. The NameFormat values list defines the precedence " & _
        "order for assigning the computer system name. Several rules do map to the same V" & _
        "alue. " & _
        Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(10) & _
        " Note that the CIM_ComputerSystem Name calculated using the heuristic is the sys" & _
        "tem's key value. Other names can be assigned and used for the CIM_ComputerSystem" & _
        " that better suit the business, using Aliases.")> _
        Public ReadOnly Property NameFormat() As String
            Get
                Return CType(curObj("NameFormat"), String)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsNetworkServerModeEnabledNull() As Boolean
            Get
                If curObj("NetworkServerModeEnabled") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' A null reads as False; check IsNetworkServerModeEnabledNull before relying on a False.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The NetworkServerModeEnabled property determines whether Network Server Mode is enabled." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Values: TRUE or FALSE.  If TRUE, Network Server Mode is enabled.")> _
        Public ReadOnly Property NetworkServerModeEnabled() As Boolean
            Get
                If (curObj("NetworkServerModeEnabled") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("NetworkServerModeEnabled"), Boolean)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsNumberOfLogicalProcessorsNull() As Boolean
            Get
                If curObj("NumberOfLogicalProcessors") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' A null reads as 0, so check IsNumberOfLogicalProcessorsNull before treating 0 as a
        ''' count.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The NumberOfLogicalProcessors property indicates the number of logical processors currently availab" & _
        "le on the system.")> _
        Public ReadOnly Property NumberOfLogicalProcessors() As UInteger
            Get
                If (curObj("NumberOfLogicalProcessors") Is Nothing) Then
                    Return CType(System.Convert.ToUInt32(0), UInteger)
                End If
                Return CType(curObj("NumberOfLogicalProcessors"), UInteger)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsNumberOfProcessorsNull() As Boolean
            Get
                If curObj("NumberOfProcessors") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same null-to-0 rule as NumberOfLogicalProcessors; IsNumberOfProcessorsNull separates a
        ''' null from a real 0.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The NumberOfProcessors property indicates the number of processors currently available on the sys" & _
        "tem. This is the number of processors whose status is ""enabled"" - versus simply " & _
        "the number of processors for the computer system. The former can be determined b" & _
        "y enumerating the number of processor instances associated with the computer sys" & _
        "tem object, using the Win32_ComputerSystemProcessor association.")> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        Public ReadOnly Property NumberOfProcessors() As UInteger
            Get
                If (curObj("NumberOfProcessors") Is Nothing) Then
                    Return CType(System.Convert.ToUInt32(0), UInteger)
                End If
                Return CType(curObj("NumberOfProcessors"), UInteger)
            End Get
        End Property

        ''' <summary>
        ''' Returns the raw bytes with no decoding or conversion; a null yields Nothing.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The OEMLogoBitmap array holds the data for a bitmap created by the OEM.")> _
        Public ReadOnly Property OEMLogoBitmap() As Byte()
            Get
                Return CType(curObj("OEMLogoBitmap"), Byte())
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("This structure contains free form strings defined by the OEM. Examples of this are: Part Numbers fo" & _
        "r Reference Documents for the system, contact information for the manufacturer, " & _
        "etc.")> _
        Public ReadOnly Property OEMStringArray() As String()
            Get
                Return CType(curObj("OEMStringArray"), String())
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsPartOfDomainNull() As Boolean
            Get
                If curObj("PartOfDomain") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Null and False both read as False here although they mean different things;
        ''' IsPartOfDomainNull separates them, and Workgroup is the value to read when this is a
        ''' real False.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The PartOfDomain property indicates whether the computer is part of a domain or workgroup.  If TRUE" & _
        ", the computer is part of a domain.  If FALSE, the computer is part of a workgrou" & _
        "p.  If NULL, the computer is not part of a network group, or is unknown.")> _
        Public ReadOnly Property PartOfDomain() As Boolean
            Get
                If (curObj("PartOfDomain") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("PartOfDomain"), Boolean)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsPauseAfterResetNull() As Boolean
            Get
                If curObj("PauseAfterReset") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returned as Long; a null reads as 0, not as the -1 the value itself uses for unknown, so
        ''' 0 here can mean either a zero delay or a null.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The PauseAfterReset property identifies the time delay before the reboot is initiated.  It is used " & _
        "after a system power cycle, system reset (local or remote), and automatic system " & _
        "reset.  A value of -1 indicates that the pause value is unknown")> _
        Public ReadOnly Property PauseAfterReset() As Long
            Get
                If (curObj("PauseAfterReset") Is Nothing) Then
                    Return CType(System.Convert.ToInt64(0), Long)
                End If
                Return CType(curObj("PauseAfterReset"), Long)
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(True)> _
        <Description("Indicates the specific power-related capabilities of a computer system and its associated running " & _
        "operating system. The values, 0=""Unknown"", 1=""Not Supported"", and 2=""Disabled"" are " & _
        "self-explanatory. The value, 3=""Enabled"" indicates that the power management feat" & _
        "ures are currently enabled but the exact feature set is unknown or the informati" & _
        "on is unavailable. ""Power Saving Modes Entered Automatically"" (4) describes that " & _
        "a system can change its power state based on usage or other criteria. ""Power Stat" & _
        "e Settable"" (5) indicates that the SetPowerState method is supported. ""Power Cycl" & _
        "ing Supported"" (6) indicates that the SetPowerState method can be invoked with th" & _
        "e PowerState parameter set to 5 (""Power Cycle""). ""Timed Power On Supported"" (7)" & _
        " indicates that the SetPowerState method can be invoked with the PowerState param" & _
        "eter set to 5 (""Power Cycle"") and the Time parameter set to a specific date and ti" & _
        "me, or interval, for power-on.")> _
        Public ReadOnly Property PowerManagementCapabilities() As PowerManagementCapabilitiesValues()
            Get
                ' Converts each element of the WMI integer array to the enum, so a stored array
                ' {3, 5} becomes {Enabled, Power_State_Settable}. Values outside 0 to 8 are cast
                ' unchanged rather than rejected.
                Dim arrEnumVals As System.Array = CType(curObj("PowerManagementCapabilities"), System.Array)
                ' VB array declarations take the upper bound, so Length - 1 gives exactly Length
                ' elements; for an empty WMI array the bound is -1 and the result is an empty
                ' array.
                Dim arrRetEnums(arrEnumVals.Length - 1) As PowerManagementCapabilitiesValues
                Dim i As Integer = 0
                Do While (i < arrEnumVals.Length)
                    arrRetEnums(i) = CType(System.Convert.ToInt32(arrEnumVals.GetValue(i)), PowerManagementCapabilitiesValues)
                    i = (i + 1)
                Loop
                Return arrRetEnums
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsPowerManagementSupportedNull() As Boolean
            Get
                If curObj("PowerManagementSupported") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' A null reads as False; IsPowerManagementSupportedNull separates the two.
        ''' </summary>
        <Browsable(True)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("Boolean indicating that the ComputerSystem, with its running OperatingSystem, supports power manage" & _
        "ment. This boolean does not indicate that power management features are currentl" & _
        "y enabled, or if enabled, what features are supported. Refer to the PowerManageme" & _
        "ntCapabilities array for this information. If this boolean is false, the integer" & _
        " value 1 for the string, ""Not Supported"", should be the only entry in the PowerMa" & _
        "nagementCapabilities array.")> _
        Public ReadOnly Property PowerManagementSupported() As Boolean
            Get
                If (curObj("PowerManagementSupported") Is Nothing) Then
                    Return CType(System.Convert.ToBoolean(0), Boolean)
                End If
                Return CType(curObj("PowerManagementSupported"), Boolean)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsPowerOnPasswordStatusNull() As Boolean
            Get
                If curObj("PowerOnPasswordStatus") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same numbering as the other password-status enums: 0 Disabled, 1 Enabled, 2
        ''' Not_Implemented, 3 Unknown0, and NULL_ENUM_VALUE 4 for null.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The PowerOnPasswordStatus property identifies the system-wide hardware security settings for Power " & _
        "On Password Status.")> _
        Public ReadOnly Property PowerOnPasswordStatus() As PowerOnPasswordStatusValues
            Get
                If (curObj("PowerOnPasswordStatus") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(PowerOnPasswordStatusValues.NULL_ENUM_VALUE), PowerOnPasswordStatusValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("PowerOnPasswordStatus")), PowerOnPasswordStatusValues)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsPowerStateNull() As Boolean
            Get
                If curObj("PowerState") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Values 0 to 9 map in order from Unknown0 through Power_Save_Soft_Off, so a stored 3
        ''' reads as Power_Save_Standby and a stored 8 as Power_Save_Hibernate; a null reads as
        ''' NULL_ENUM_VALUE, 10.
        ''' </summary>
        <Browsable(True)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("Indicates the current power state of the computer system and its associated operating system. Rega" & _
        "rding the power saving states, these are defined as follows: Value 4 (Unknown) in" & _
        "dicates that the system is known to be in a power save mode, but its exact statu" & _
        "s in this mode is unknown; 2 (Low Power Mode) indicates that the system is in a " & _
        "power save state but still functioning, and may exhibit degraded performance; 3 " & _
        "(Standby) describes that the system is not functioning but could be brought to f" & _
        "ull power 'quickly'; and value 7 (Warning) indicates that the computerSystem is " & _
        "in a warning state, though also in a power save mode.")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property PowerState() As PowerStateValues
            Get
                If (curObj("PowerState") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(PowerStateValues.NULL_ENUM_VALUE), PowerStateValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("PowerState")), PowerStateValues)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsPowerSupplyStateNull() As Boolean
            Get
                If curObj("PowerSupplyState") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Numbered like ChassisBootupStateValues: a null reads as NULL_ENUM_VALUE, 0, and a stored
        ''' 4 reads as Warning.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The PowerSupplyState identifies the state of the enclosure's power supply (or supplies) when last" & _
        " booted.")> _
        Public ReadOnly Property PowerSupplyState() As PowerSupplyStateValues
            Get
                If (curObj("PowerSupplyState") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(PowerSupplyStateValues.NULL_ENUM_VALUE), PowerSupplyStateValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("PowerSupplyState")), PowerSupplyStateValues)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("A string that provides information on how the primary system owner can be reached (e.g. phone numbe" & _
        "r, email address, ...).")> _
        Public ReadOnly Property PrimaryOwnerContact() As String
            Get
                Return CType(curObj("PrimaryOwnerContact"), String)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The name of the primary system owner.")> _
        Public ReadOnly Property PrimaryOwnerName() As String
            Get
                Return CType(curObj("PrimaryOwnerName"), String)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsResetCapabilityNull() As Boolean
            Get
                If curObj("ResetCapability") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' ResetCapabilityValues places NULL_ENUM_VALUE at 0 and real values at 1 to 5, so a stored
        ''' 4 reads as Enabled, 3 as Disabled and a null as 0.
        ''' </summary>
        <Browsable(True)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("If enabled (value = 4), the unitary computer system can be reset via hardware (e.g. the power and" & _
        " reset buttons). If disabled (value = 3), hardware reset is not allowed. In addit" & _
        "ion to Enabled and Disabled, other values for the property are also defined - ""N" & _
        "ot Implemented"" (5), ""Other"" (1) and ""Unknown"" (2).")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ResetCapability() As ResetCapabilityValues
            Get
                If (curObj("ResetCapability") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(ResetCapabilityValues.NULL_ENUM_VALUE), ResetCapabilityValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("ResetCapability")), ResetCapabilityValues)
            End Get
        End Property

        ''' <summary>
        ''' The exact null test for ResetCount, whose getter turns a null into 0.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsResetCountNull() As Boolean
            Get
                If curObj("ResetCount") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returned as Short; a null reads as 0, while a stored -1 passes through unchanged.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The ResetCount property indicates the number of automatic resets since the last intentional reset. " & _
        " A value of -1 indicates that the count is unknown.")> _
        Public ReadOnly Property ResetCount() As Short
            Get
                If (curObj("ResetCount") Is Nothing) Then
                    Return CType(System.Convert.ToInt16(0), Short)
                End If
                Return CType(curObj("ResetCount"), Short)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsResetLimitNull() As Boolean
            Get
                If curObj("ResetLimit") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same rules as ResetCount: a null reads as 0 and a stored -1 passes through;
        ''' IsResetLimitNull is the exact null test.
        ''' </summary>
        <Browsable(True)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The ResetLimit property indicates the number of consecutive time the system reset will be attempted" & _
        ". A value of -1 indicates that the limit is unknown")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ResetLimit() As Short
            Get
                If (curObj("ResetLimit") Is Nothing) Then
                    Return CType(System.Convert.ToInt16(0), Short)
                End If
                Return CType(curObj("ResetLimit"), Short)
            End Get
        End Property

        ''' <summary>
        ''' Writable array property: the setter stores the array in curObj and, under AutoCommit on
        ''' a bound wrapper, saves at once. Assigning Nothing, or calling ResetRoles, makes the WMI
        ''' value null, and the getter then returns Nothing.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("An array (bag) of strings that specify the roles this System plays in the IT-environment. Subclasse" & _
        "s of System may override this property to define explicit Roles values. Alternate" & _
        "ly, a Working Group may describe the heuristics, conventions and guidelines for " & _
        "specifying Roles. For example, for an instance of a networking system, the Roles" & _
        " property might contain the string, '" & _
        "Switch' or 'Bridge'.")> _
        Public Property Roles() As String()
            Get
                Return CType(curObj("Roles"), String())
            End Get
            Set(ByVal value() As String)
                curObj("Roles") = value
                If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                    PrivateLateBoundObject.Put()
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The Status property is a string indicating the current status of the object. Various operational a" & _
        "nd non-operational statuses can be defined. Operational statuses are ""OK"", ""Degra" & _
        "ded"" and ""Pred Fail"". ""Pred Fail"" indicates that an element may be functioning pr" & _
        "operly but predicting a failure in the near future. An example is a SMART-enable" & _
        "d hard drive. Non-operational statuses can also be specified. These are ""Error"", " & _
        """Starting"", ""Stopping"" and ""Service"". The latter, ""Service"", could apply during m" & _
        "irror-resilvering of a disk, reload of a user permissions list, or other adminis" & _
        "trative work. Not all such work is on-line, yet the managed element is neither """ & _
        "OK"" nor in one of the other states.")> _
        Public ReadOnly Property Status() As String
            Get
                Return CType(curObj("Status"), String)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The SupportContactDescription property is an array that indicates the support contact information " & _
        "for the Win32 computer system.")> _
        Public ReadOnly Property SupportContactDescription() As String()
            Get
                Return CType(curObj("SupportContactDescription"), String())
            End Get
        End Property

        ''' <summary>
        ''' Needed because SystemStartupDelay reads a null as 0.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsSystemStartupDelayNull() As Boolean
            Get
                If curObj("SystemStartupDelay") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returned as UShort, so it is never negative; a null reads as 0. The setter follows the
        ''' store-then-Put pattern, and ResetSystemStartupDelay stores Nothing the same way.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The SystemStartupDelay property indicates the time to delay before starting the operating system" & _
        Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "Note:  The SE_SYSTEM_ENVIRONMENT_NAME privilege is required on IA64bit machines. Th" & _
        "is privilege is not required for 32bit systems.")> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        Public Property SystemStartupDelay() As UShort
            Get
                If (curObj("SystemStartupDelay") Is Nothing) Then
                    Return CType(System.Convert.ToUInt16(0), UShort)
                End If
                Return CType(curObj("SystemStartupDelay"), UShort)
            End Get
            Set(ByVal value As UShort)
                curObj("SystemStartupDelay") = value
                If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                    PrivateLateBoundObject.Put()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Writable string array with the same store-then-Put setter as Roles; a null reads as
        ''' Nothing.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The SystemStartupOptions property array indicates the options for starting up the computer system. " & _
        "Note that this property is not writable on IA64 bit machines. " & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Constraints: Must have a value." & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "Note:  The SE_SYSTEM_ENVIRONMENT_NAME privilege is required on IA64bit machines. Th" & _
        "is privilege is not required for other systems.")> _
        Public Property SystemStartupOptions() As String()
            Get
                Return CType(curObj("SystemStartupOptions"), String())
            End Get
            Set(ByVal value() As String)
                curObj("SystemStartupOptions") = value
                If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                    PrivateLateBoundObject.Put()
                End If
            End Set
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsSystemStartupSettingNull() As Boolean
            Get
                If curObj("SystemStartupSetting") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returned as Byte, so stored values must fit 0 to 255 for the cast to succeed; a null
        ''' reads as 0, which is also the usual stored index, so IsSystemStartupSettingNull is the
        ''' only way to tell them apart.
        ''' </summary>
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The SystemStartupSetting property indicates the index of the default start profile. This value is '" & _
        "calculated' so that it usually returns zero (0) because at write-time, the profi" & _
        "le string is physically moved to the top of the list. (This is how Windows NT de" & _
        "termines which value is the default.)" & _
        Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(10) & "Note:  The SE_SYSTEM_ENVIRONMENT_NAME privilege is requ" & _
        "ired on IA64bit machines. This privilege is not required for 32bit systems.")> _
        Public Property SystemStartupSetting() As Byte
            Get
                If (curObj("SystemStartupSetting") Is Nothing) Then
                    Return CType(System.Convert.ToByte(0), Byte)
                End If
                Return CType(curObj("SystemStartupSetting"), Byte)
            End Get
            Set(ByVal value As Byte)
                curObj("SystemStartupSetting") = value
                If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                    PrivateLateBoundObject.Put()
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The SystemType property indicates the type of system running on the Win32 computer." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Constraints: Must have a value")> _
        Public ReadOnly Property SystemType() As String
            Get
                Return CType(curObj("SystemType"), String)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsThermalStateNull() As Boolean
            Get
                If curObj("ThermalState") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Numbered like the other enclosure-state enums: NULL_ENUM_VALUE 0 for null, 1 Other0
        ''' through 6 Non_recoverable; a stored 5 reads as Critical.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The ThermalState property identifies the enclosure's thermal state when last booted.")> _
        Public ReadOnly Property ThermalState() As ThermalStateValues
            Get
                If (curObj("ThermalState") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(ThermalStateValues.NULL_ENUM_VALUE), ThermalStateValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("ThermalState")), ThermalStateValues)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsTotalPhysicalMemoryNull() As Boolean
            Get
                If curObj("TotalPhysicalMemory") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' ULong carries the full unsigned 64-bit WMI value; a null reads as 0.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(True)> _
        <Description("The TotalPhysicalMemory property indicates the total size of physical memory." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Example: 67108864")> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        Public ReadOnly Property TotalPhysicalMemory() As ULong
            Get
                If (curObj("TotalPhysicalMemory") Is Nothing) Then
                    Return CType(System.Convert.ToUInt64(0), ULong)
                End If
                Return CType(curObj("TotalPhysicalMemory"), ULong)
            End Get
        End Property

        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The UserName property indicates the name of the currently-logged-on user." & _
        Global.Microsoft.VisualBasic.ChrW(10) & "Constraints: Must have a value. " & Global.Microsoft.VisualBasic.ChrW(10) & "Example: johnsmith")> _
        Public ReadOnly Property UserName() As String
            Get
                Return CType(curObj("UserName"), String)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsWakeUpTypeNull() As Boolean
            Get
                If curObj("WakeUpType") Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Values 0 Reserved through 8 AC_Power_Restored are cast in order, so a stored 6 reads as
        ''' Power_Switch; a null reads as NULL_ENUM_VALUE, 9.
        ''' </summary>
        <Browsable(True)> _
        <TypeConverter(GetType(WMIValueTypeConverter))> _
        <Description("The WakeUpType property indicates the event that caused the system to power up.")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property WakeUpType() As WakeUpTypeValues
            Get
                If (curObj("WakeUpType") Is Nothing) Then
                    Return CType(System.Convert.ToInt32(WakeUpTypeValues.NULL_ENUM_VALUE), WakeUpTypeValues)
                End If
                Return CType(System.Convert.ToInt32(curObj("WakeUpType")), WakeUpTypeValues)
            End Get
        End Property

        ''' <summary>
        ''' Writable string with the store-then-Put setter; assigning Nothing or calling
        ''' ResetWorkgroup makes the WMI value null.
        ''' </summary>
        <Browsable(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("The Workgroup property contains the name of the workgroup.  This value is only valid if the PartOfD" & _
        "omain property is FALSE.")> _
        Public Property Workgroup() As String
            Get
                Return CType(curObj("Workgroup"), String)
            End Get
            Set(ByVal value As String)
                curObj("Workgroup") = value
                If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                    PrivateLateBoundObject.Put()
                End If
            End Set
        End Property

        ''' <summary>
        ''' A cheap check comes first: when the path's class name equals ManagementClassName,
        ''' ignoring case under the invariant culture, no WMI call is made, so
        ''' "win32_computersystem" passes. Otherwise, including when the path is Nothing, it builds
        ''' a ManagementObject for the path and hands it to the object overload, whose reads of
        ''' __CLASS and __DERIVATION fetch the instance; this is how a path naming a subclass is
        ''' still accepted.
        ''' </summary>
        Private Function CheckIfProperClass(ByVal mgmtScope As System.Management.ManagementScope, ByVal path As System.Management.ManagementPath, ByVal OptionsParam As System.Management.ObjectGetOptions) As Boolean
            If ((path Is Nothing) OrElse (String.Compare(path.ClassName, Me.ManagementClassName, True, CultureInfo.InvariantCulture) <> 0)) Then
                Return CheckIfProperClass(New System.Management.ManagementObject(mgmtScope, path, OptionsParam))
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Accepts the object when its own __CLASS matches ManagementClassName, or when any entry
        ''' of __DERIVATION, the list of its parent class names, does; the comparison ignores case.
        ''' An object of a class deriving from Win32_ComputerSystem finds that name among its
        ''' parents and passes, while an unrelated class falls through to False.
        ''' </summary>
        Private Function CheckIfProperClass(ByVal theObj As System.Management.ManagementBaseObject) As Boolean
            If ((Not (theObj) Is Nothing) AndAlso (String.Compare(CStr(theObj("__CLASS")), Me.ManagementClassName, True, CultureInfo.InvariantCulture) = 0)) Then
                Return True
            Else
                Dim ParentClasses As System.Array = CType(theObj("__DERIVATION"), System.Array)
                ' A Nothing derivation array is treated as no parents, so only the direct __CLASS
                ' match could have accepted the object.
                If (Not (ParentClasses) Is Nothing) Then
                    Dim Count As Integer = 0
                    Do While (Count < ParentClasses.Length)
                        If (String.Compare(CStr(ParentClasses.GetValue(Count)), Me.ManagementClassName, True, CultureInfo.InvariantCulture) = 0) Then
                            Return True
                        End If
                        Count = (Count + 1)
                    Loop
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' ShouldSerialize and Reset methods are found by name through ComponentModel reflection
        ''' even though they are Private. Designers and property grids call them to decide whether a
        ''' property has a value to show as set or persist, and WMIValueTypeConverter relies on that
        ''' answer to render nulls.
        ''' </summary>
        Private Function ShouldSerializeAdminPasswordStatus() As Boolean
            If (Me.IsAdminPasswordStatusNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Paired with ResetAutomaticResetBootOption: when this returns True the grid treats the
        ''' property as set and can offer its Reset command.
        ''' </summary>
        Private Function ShouldSerializeAutomaticResetBootOption() As Boolean
            If (Me.IsAutomaticResetBootOptionNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Writes Nothing so the WMI property becomes null rather than False, then saves under
        ''' AutoCommit exactly like the setter; afterwards IsAutomaticResetBootOptionNull is True.
        ''' </summary>
        Private Sub ResetAutomaticResetBootOption()
            curObj("AutomaticResetBootOption") = Nothing
            If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        ''' <summary>
        ''' Read-only properties get only a ShouldSerialize method; each of the eight writable
        ''' properties has a Reset method, and three of those (Roles, SystemStartupOptions,
        ''' Workgroup) have no ShouldSerialize method.
        ''' </summary>
        Private Function ShouldSerializeAutomaticResetCapability() As Boolean
            If (Me.IsAutomaticResetCapabilityNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeBootOptionOnLimit() As Boolean
            If (Me.IsBootOptionOnLimitNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeBootOptionOnWatchDog() As Boolean
            If (Me.IsBootOptionOnWatchDogNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeBootROMSupported() As Boolean
            If (Me.IsBootROMSupportedNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeChassisBootupState() As Boolean
            If (Me.IsChassisBootupStateNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeCurrentTimeZone() As Boolean
            If (Me.IsCurrentTimeZoneNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Same null-and-save pattern; afterwards CurrentTimeZone reads 0 and IsCurrentTimeZoneNull
        ''' is True.
        ''' </summary>
        Private Sub ResetCurrentTimeZone()
            curObj("CurrentTimeZone") = Nothing
            If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        Private Function ShouldSerializeDaylightInEffect() As Boolean
            If (Me.IsDaylightInEffectNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeDomainRole() As Boolean
            If (Me.IsDomainRoleNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeEnableDaylightSavingsTime() As Boolean
            If (Me.IsEnableDaylightSavingsTimeNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Turns EnableDaylightSavingsTime back into a WMI null, the state its getter cannot show
        ''' because it reports it as False.
        ''' </summary>
        Private Sub ResetEnableDaylightSavingsTime()
            curObj("EnableDaylightSavingsTime") = Nothing
            If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        Private Function ShouldSerializeFrontPanelResetStatus() As Boolean
            If (Me.IsFrontPanelResetStatusNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeInfraredSupported() As Boolean
            If (Me.IsInfraredSupportedNull = False) Then
                Return True
            End If
            Return False
        End Function

        'Converts a given datetime in DMTF format to System.DateTime object.
        Public Shared Function ToDateTime(ByVal dmtfDate As String) As Date
            ' Each date and time field starts from the matching part of Date.MinValue, so a field
            ' written as asterisks, the DMTF wildcard, keeps year 1, month 1, day 1 or zero for
            ' the time parts, and a wildcard fraction keeps 0 ticks.
            Dim initializer As Date = Date.MinValue
            Dim year As Integer = initializer.Year
            Dim month As Integer = initializer.Month
            Dim day As Integer = initializer.Day
            Dim hour As Integer = initializer.Hour
            Dim minute As Integer = initializer.Minute
            Dim second As Integer = initializer.Second
            Dim ticks As Long = 0
            Dim dmtf As String = dmtfDate
            Dim dateValue As Date = Date.MinValue
            Dim tempString As String = String.Empty
            ' Only a string of exactly 25 characters passes: 14 digits of date and time, a
            ' separator, 6 digits of microseconds, a sign and 3 digits of UTC offset in minutes.
            ' Nothing, empty and any other length all throw ArgumentOutOfRangeException.
            If (dmtf Is Nothing) Then
                Throw New System.ArgumentOutOfRangeException()
            End If
            If (dmtf.Length = 0) Then
                Throw New System.ArgumentOutOfRangeException()
            End If
            If (dmtf.Length <> 25) Then
                Throw New System.ArgumentOutOfRangeException()
            End If
            Try
                ' Fields are sliced by fixed position: 0-3 year, 4-5 month, 6-7 day, 8-9 hour,
                ' 10-11 minute, 12-13 second; character 14, the separator, is never examined.
                tempString = dmtf.Substring(0, 4)
                If ("****" <> tempString) Then
                    year = Integer.Parse(tempString)
                End If
                tempString = dmtf.Substring(4, 2)
                If ("**" <> tempString) Then
                    month = Integer.Parse(tempString)
                End If
                tempString = dmtf.Substring(6, 2)
                If ("**" <> tempString) Then
                    day = Integer.Parse(tempString)
                End If
                tempString = dmtf.Substring(8, 2)
                If ("**" <> tempString) Then
                    hour = Integer.Parse(tempString)
                End If
                tempString = dmtf.Substring(10, 2)
                If ("**" <> tempString) Then
                    minute = Integer.Parse(tempString)
                End If
                tempString = dmtf.Substring(12, 2)
                If ("**" <> tempString) Then
                    second = Integer.Parse(tempString)
                End If
                ' Positions 15-20 hold microseconds; multiplying by 10 converts them to
                ' 100-nanosecond ticks, so "000250" gives 2500 ticks.
                tempString = dmtf.Substring(15, 6)
                If ("******" <> tempString) Then
                    ticks = (Long.Parse(tempString) * 10)
                End If
                ' A negative field can only come from text such as "-1" in a two-character slot,
                ' which Integer.Parse accepts; this rejects it.
                If ((year < 0) OrElse (month < 0) OrElse (day < 0) OrElse (hour < 0) OrElse (minute < 0) OrElse (minute < 0) OrElse (second < 0) OrElse (ticks < 0)) Then
                    Throw New System.ArgumentOutOfRangeException()
                End If
            Catch e As System.Exception
                Throw New System.ArgumentOutOfRangeException(Nothing, e.Message)
            End Try
            ' Built outside the Try, so numbers that parse but make no date, such as month 13 or
            ' day 00, throw ArgumentOutOfRangeException from the Date constructor itself, without
            ' the wrapped message.
            dateValue = New Date(year, month, day, hour, minute, second, 0)
            dateValue = dateValue.AddTicks(ticks)
            ' The local offset is taken for the parsed moment, so it follows daylight saving rules
            ' for that date rather than for the current time.
            Dim tickOffset As System.TimeSpan = System.TimeZone.CurrentTimeZone.GetUtcOffset(dateValue)
            Dim UTCOffset As Integer = 0
            Dim OffsetToBeAdjusted As Integer = 0
            Dim OffsetMins As Long = CType((tickOffset.Ticks / System.TimeSpan.TicksPerMinute), Long)
            ' Only characters 22-24 are tested for the wildcard; when they hold digits the sign at
            ' 21 is parsed too, so "-300" gives -300 minutes and "+060" gives 60.
            tempString = dmtf.Substring(22, 3)
            If (tempString <> "***") Then
                tempString = dmtf.Substring(21, 4)
                Try
                    UTCOffset = Integer.Parse(tempString)
                Catch e As System.Exception
                    Throw New System.ArgumentOutOfRangeException(Nothing, e.Message)
                End Try
                ' Shifts from the string's offset to local time by adding local offset minus
                ' source offset: with a local offset of +60 minutes and a source offset of -300,
                ' 360 minutes are added. A wildcard offset skips this, so the value is returned as
                ' if it were already local.
                OffsetToBeAdjusted = CType((OffsetMins - UTCOffset), Integer)
                dateValue = dateValue.AddMinutes(CType(OffsetToBeAdjusted, Double))
            End If
            Return dateValue
        End Function

        'Converts a given System.DateTime object to DMTF datetime format.
        Public Shared Function ToDmtfDateTime(ByVal [date] As Date) As String
            ' Produces the 25-character layout ToDateTime parses: fourteen digits of date and
            ' time, a dot, six microsecond digits, then a signed three-digit offset in minutes
            ' taken from the local time zone for that date.
            Dim utcString As String = String.Empty
            Dim tickOffset As System.TimeSpan = System.TimeZone.CurrentTimeZone.GetUtcOffset([date])
            Dim OffsetMins As Long = CType((tickOffset.Ticks / System.TimeSpan.TicksPerMinute), Long)
            ' The offset field holds only three digits, so when the local offset exceeds 999
            ' minutes either way the time is converted to UTC and written with "+000".
            If (System.Math.Abs(OffsetMins) > 999) Then
                [date] = [date].ToUniversalTime()
                utcString = "+000"
            Else
                ' A non-negative offset is written with a plus sign and padded to three digits:
                ' +330 minutes gives "+330" and +60 gives "+060".
                If (tickOffset.Ticks >= 0) Then
                    utcString = ("+" & CType((tickOffset.Ticks / System.TimeSpan.TicksPerMinute), Long).ToString().PadLeft(3, "0"c))
                Else
                    ' For a negative offset the minus sign is stripped from the number's text
                    ' before padding, so -60 becomes "60", then "060", and the field reads "-060".
                    Dim strTemp As String = OffsetMins.ToString()
                    utcString = ("-" & strTemp.Substring(1, (strTemp.Length - 1)).PadLeft(3, "0"c))
                End If
            End If
            ' Each component is zero-padded to its fixed width so positions line up with the
            ' slices ToDateTime reads back.
            Dim dmtfDateTime As String = [date].Year.ToString().PadLeft(4, "0"c)
            dmtfDateTime = (dmtfDateTime & [date].Month.ToString().PadLeft(2, "0"c))
            dmtfDateTime = (dmtfDateTime & [date].Day.ToString().PadLeft(2, "0"c))
            dmtfDateTime = (dmtfDateTime & [date].Hour.ToString().PadLeft(2, "0"c))
            dmtfDateTime = (dmtfDateTime & [date].Minute.ToString().PadLeft(2, "0"c))
            dmtfDateTime = (dmtfDateTime & [date].Second.ToString().PadLeft(2, "0"c))
            dmtfDateTime = (dmtfDateTime & ".")
            ' dtTemp is the same moment cut down to whole seconds, so the tick difference below is
            ' only the sub-second part.
            Dim dtTemp As Date = New Date([date].Year, [date].Month, [date].Day, [date].Hour, [date].Minute, [date].Second, 0)
            ' Ticks times 1000 divided by TicksPerMillisecond (10000) equals ticks divided by 10,
            ' i.e. microseconds: 2500 leftover ticks give 250, written as "000250". The / operator
            ' divides as Double, and CType to Long rounds to a whole number.
            Dim microsec As Long = CType(((([date].Ticks - dtTemp.Ticks) * 1000) / System.TimeSpan.TicksPerMillisecond), Long)
            Dim strMicrosec As String = microsec.ToString()
            If (strMicrosec.Length > 6) Then
                strMicrosec = strMicrosec.Substring(0, 6)
            End If
            ' Padding on the left keeps the microsecond field at exactly six characters, so the
            ' offset always starts at position 21.
            dmtfDateTime = (dmtfDateTime & strMicrosec.PadLeft(6, "0"c))
            dmtfDateTime = (dmtfDateTime & utcString)
            Return dmtfDateTime
        End Function

        ''' <summary>
        ''' For InstallDate a False answer means the raw DMTF value is null, so the converter shows
        ''' an empty string rather than the Date.MinValue the getter returns.
        ''' </summary>
        Private Function ShouldSerializeInstallDate() As Boolean
            If (Me.IsInstallDateNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeKeyboardPasswordStatus() As Boolean
            If (Me.IsKeyboardPasswordStatusNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Lets the grid show a null NetworkServerModeEnabled as empty instead of False.
        ''' </summary>
        Private Function ShouldSerializeNetworkServerModeEnabled() As Boolean
            If (Me.IsNetworkServerModeEnabledNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeNumberOfLogicalProcessors() As Boolean
            If (Me.IsNumberOfLogicalProcessorsNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeNumberOfProcessors() As Boolean
            If (Me.IsNumberOfProcessorsNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Lets the grid show a null PartOfDomain as empty instead of False, which would otherwise
        ''' look like membership in a workgroup.
        ''' </summary>
        Private Function ShouldSerializePartOfDomain() As Boolean
            If (Me.IsPartOfDomainNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializePauseAfterReset() As Boolean
            If (Me.IsPauseAfterResetNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializePowerManagementSupported() As Boolean
            If (Me.IsPowerManagementSupportedNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializePowerOnPasswordStatus() As Boolean
            If (Me.IsPowerOnPasswordStatusNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializePowerState() As Boolean
            If (Me.IsPowerStateNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializePowerSupplyState() As Boolean
            If (Me.IsPowerSupplyStateNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeResetCapability() As Boolean
            If (Me.IsResetCapabilityNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeResetCount() As Boolean
            If (Me.IsResetCountNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeResetLimit() As Boolean
            If (Me.IsResetLimitNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Roles has no ShouldSerialize partner, but this still lets a grid's Reset command clear
        ''' it to a WMI null, saving under AutoCommit.
        ''' </summary>
        Private Sub ResetRoles()
            curObj("Roles") = Nothing
            If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        Private Function ShouldSerializeSystemStartupDelay() As Boolean
            If (Me.IsSystemStartupDelayNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Makes the WMI value null; the getter then returns 0 and IsSystemStartupDelayNull becomes
        ''' True.
        ''' </summary>
        Private Sub ResetSystemStartupDelay()
            curObj("SystemStartupDelay") = Nothing
            If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        ''' <summary>
        ''' Clears the whole startup-options array to a WMI null, saving at once under AutoCommit on
        ''' a bound wrapper.
        ''' </summary>
        Private Sub ResetSystemStartupOptions()
            curObj("SystemStartupOptions") = Nothing
            If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        Private Function ShouldSerializeSystemStartupSetting() As Boolean
            If (Me.IsSystemStartupSettingNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Makes SystemStartupSetting null; the getter then reads 0, the same as a stored index 0.
        ''' </summary>
        Private Sub ResetSystemStartupSetting()
            curObj("SystemStartupSetting") = Nothing
            If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        Private Function ShouldSerializeThermalState() As Boolean
            If (Me.IsThermalStateNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeTotalPhysicalMemory() As Boolean
            If (Me.IsTotalPhysicalMemoryNull = False) Then
                Return True
            End If
            Return False
        End Function

        Private Function ShouldSerializeWakeUpType() As Boolean
            If (Me.IsWakeUpTypeNull = False) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Clears Workgroup to a WMI null with the same save rule as its setter.
        ''' </summary>
        Private Sub ResetWorkgroup()
            curObj("Workgroup") = Nothing
            If (isEmbedded = False) AndAlso (AutoCommitProp = True) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        ''' <summary>
        ''' Saves every current value of the bound object in one Put and does nothing for an
        ''' embedded wrapper. This is the save step after edits made with AutoCommit False or
        ''' through LateBoundObject.
        ''' </summary>
        <Browsable(True)> _
        Public Sub CommitObject()
            If (isEmbedded = False) Then
                PrivateLateBoundObject.Put()
            End If
        End Sub

        ''' <summary>
        ''' Same as the parameterless overload, but passes PutOptions to the save, for example to
        ''' choose update-only or create-only behaviour.
        ''' </summary>
        <Browsable(True)> _
        Public Sub CommitObject(ByVal putOptions As System.Management.PutOptions)
            If (isEmbedded = False) Then
                PrivateLateBoundObject.Put(putOptions)
            End If
        End Sub

        ''' <summary>
        ''' Sets the two flags every constructor depends on. It clears isEmbedded, so the embedded
        ''' constructor calls it before, never after, setting that flag.
        ''' </summary>
        Private Sub Initialize()
            AutoCommitProp = True
            isEmbedded = False
        End Sub

        ''' <summary>
        ''' Produces Namespace:Class.Name="value", wrapping the key in double quotes; "SERVER01"
        ''' yields ROOT\CIMV2:Win32_ComputerSystem.Name="SERVER01". The key text is inserted as
        ''' given.
        ''' </summary>
        Private Shared Function ConstructPath(ByVal keyName As String) As String
            Dim strPath As String = "ROOT\CIMV2:Win32_ComputerSystem"
            strPath = String.Concat(strPath, String.Concat(".Name=", String.Concat("""", String.Concat(keyName, """"))))
            Return strPath
        End Function

        ''' <summary>
        ''' Order matters: the class check runs while curObj is still Nothing, so
        ''' ManagementClassName falls back to Win32_ComputerSystem and the path is compared with
        ''' that name. Only afterwards is the kept ManagementObject created and shared by curObj and
        ''' the system-properties view.
        ''' </summary>
        Private Sub InitializeObject(ByVal mgmtScope As System.Management.ManagementScope, ByVal path As System.Management.ManagementPath, ByVal getOptions As System.Management.ObjectGetOptions)
            Initialize()
            ' A Nothing path skips the check entirely and leaves an unbound ManagementObject.
            If (Not (path) Is Nothing) Then
                If (CheckIfProperClass(mgmtScope, path, getOptions) <> True) Then
                    Throw New Global.System.ArgumentException("Class name does not match.")
                End If
            End If
            ' Any object CheckIfProperClass built for its comparison is not reused; this new
            ' object is the one the wrapper keeps.
            PrivateLateBoundObject = New System.Management.ManagementObject(mgmtScope, path, getOptions)
            PrivateSystemProperties = New ManagementSystemProperties(PrivateLateBoundObject)
            curObj = PrivateLateBoundObject
        End Sub

        ''' <summary>
        ''' Returns all instances through the three-argument query overload with no condition and no
        ''' property list.
        ''' </summary>
        Public Shared Function GetInstances() As ComputerSystemCollection
            Return GetInstances(CType(Nothing, System.Management.ManagementScope), _
                                Nothing, _
                                Nothing)
        End Function

        ''' <summary>
        ''' condition is the WQL WHERE text without the keyword, for example "PartOfDomain = TRUE".
        ''' </summary>
        Public Shared Function GetInstances(ByVal condition As String) As ComputerSystemCollection
            Return GetInstances(CType(Nothing, System.Management.ManagementScope), _
                                condition, _
                                Nothing)
        End Function

        ''' <summary>
        ''' selectedProperties names the properties the SELECT asks for, for example {"Name",
        ''' "Domain"}.
        ''' </summary>
        Public Shared Function GetInstances(ByVal selectedProperties() As String) As ComputerSystemCollection
            Return GetInstances(CType(Nothing, System.Management.ManagementScope), _
                                Nothing, _
                                selectedProperties)
        End Function

        ''' <summary>
        ''' Combines both filters in one query, still with the default scope rules of the
        ''' three-argument overload.
        ''' </summary>
        Public Shared Function GetInstances(ByVal condition As String, ByVal selectedProperties() As String) As ComputerSystemCollection
            Return GetInstances(CType(Nothing, System.Management.ManagementScope), _
                                condition, _
                                selectedProperties)
        End Function

        ''' <summary>
        ''' Unlike the query overloads, this enumerates the class directly through
        ''' ManagementClass.GetInstances and so accepts the caller's full EnumerationOptions; only
        ''' when none are given does it create options with EnsureLocatable set.
        ''' </summary>
        Public Shared Function GetInstances( _
                                ByVal mgmtScope As System.Management.ManagementScope, _
                                ByVal enumOptions As System.Management.EnumerationOptions) _
                        As ComputerSystemCollection

            ' Scope resolution used by the shared members: an explicit scope wins, then
            ' StaticScope, then a new scope whose namespace is set to root\CIMV2.
            If (mgmtScope Is Nothing) Then
                If (statMgmtScope Is Nothing) Then
                    mgmtScope = New System.Management.ManagementScope
                    mgmtScope.Path.NamespacePath = "root\CIMV2"
                Else
                    mgmtScope = statMgmtScope
                End If
            End If
            Dim PathObj As New System.Management.ManagementPath()
            ' Class and namespace are fixed literals here, independent of CreatedClassName and
            ' CreatedWmiNamespace.
            PathObj.ClassName = "Win32_ComputerSystem"
            PathObj.NamespacePath = "root\CIMV2"
            Dim ClassObj As New System.Management.ManagementClass(mgmtScope, PathObj, Nothing)
            If (enumOptions Is Nothing) Then
                enumOptions = New System.Management.EnumerationOptions
                ' EnsureLocatable asks WMI to include full path information with each result, so
                ' wrappers around the results can be saved and addressed through Path.
                enumOptions.EnsureLocatable = True
            End If

            ' The collection wraps lazily: ComputerSystem objects are built only when the results
            ' are enumerated or copied.
            Return New ComputerSystemCollection(ClassObj.GetInstances(enumOptions))
        End Function

        Public Shared Function GetInstances(ByVal mgmtScope As System.Management.ManagementScope, ByVal condition As String) As ComputerSystemCollection
            Return GetInstances(mgmtScope, condition, Nothing)
        End Function

        Public Shared Function GetInstances(ByVal mgmtScope As System.Management.ManagementScope, ByVal selectedProperties() As String) As ComputerSystemCollection
            Return GetInstances(mgmtScope, Nothing, selectedProperties)
        End Function

        ''' <summary>
        ''' Builds a WQL SELECT from the class name, condition and property list, so condition
        ''' "PartOfDomain = TRUE" with properties {"Name"} becomes select Name from
        ''' Win32_ComputerSystem where PartOfDomain = TRUE. Nothing for either part means no WHERE
        ''' clause or all properties.
        ''' </summary>
        Public Shared Function GetInstances( _
                        ByVal mgmtScope As System.Management.ManagementScope, _
                        ByVal condition As String, _
                        ByVal selectedProperties() As String) As ComputerSystemCollection

            If (mgmtScope Is Nothing) Then
                If (statMgmtScope Is Nothing) Then
                    mgmtScope = New System.Management.ManagementScope
                    mgmtScope.Path.NamespacePath = "root\CIMV2"
                Else
                    mgmtScope = statMgmtScope
                End If
            End If
            Dim ObjectSearcher As New System.Management.ManagementObjectSearcher( _
                                mgmtScope, _
                                New System.Management.SelectQuery("Win32_ComputerSystem", condition, selectedProperties))

            ' These options are always new, so callers of the query overloads cannot change them;
            ' EnsureLocatable is set for the same reason as in the enumeration overload.
            Dim enumOptions As New System.Management.EnumerationOptions()
            enumOptions.EnsureLocatable = True

            ObjectSearcher.Options = enumOptions

            ' Get runs the query, and the returned collection is wrapped without being iterated
            ' here.
            Return New ComputerSystemCollection(ObjectSearcher.Get())
        End Function

        ''' <summary>
        ''' Spawns a new, unsaved instance through ManagementClass.CreateInstance and wraps it
        ''' through the ManagementObject constructor, so it is bound and AutoCommit is True: the
        ''' first property assignment already calls Put. It uses StaticScope when set, otherwise a
        ''' new scope on CreatedWmiNamespace.
        ''' </summary>
        <Browsable(True)> _
        Public Shared Function CreateInstance() As ComputerSystem

            Dim mgmtScope As System.Management.ManagementScope = Nothing
            If (statMgmtScope Is Nothing) Then
                mgmtScope = New System.Management.ManagementScope()
                mgmtScope.Path.NamespacePath = CreatedWmiNamespace
            Else
                mgmtScope = statMgmtScope
            End If
            Dim mgmtPath As New System.Management.ManagementPath(CreatedClassName)
            Dim tmpMgmtClass As New System.Management.ManagementClass( _
                            mgmtScope, mgmtPath, Nothing)

            Return New ComputerSystem(tmpMgmtClass.CreateInstance)
        End Function

        ''' <summary>
        ''' Deletes the instance in WMI through the bound object. It does not test isEmbedded, so it
        ''' needs a wrapper built from a ManagementObject or a path.
        ''' </summary>
        <Browsable(True)> _
        Public Sub Delete()
            PrivateLateBoundObject.Delete()
        End Sub

        ''' <summary>
        ''' Calls the WMI method of the same name on the bound instance: GetMethodParameters
        ''' supplies an in-parameters object shaped by the class definition, each argument is copied
        ''' in by name, and InvokeMethod runs it. The method's ReturnValue is converted to UInteger
        ''' and returned as is; nothing here inspects it. On an embedded wrapper nothing is invoked
        ''' and 0 is returned.
        ''' </summary>
        Public Function JoinDomainOrWorkgroup( _
                                ByVal AccountOU As String, _
                                ByVal FJoinOptions As UInteger, _
                                ByVal Name As String, _
                                ByVal Password As String, _
                                ByVal UserName As String) _
                        As UInteger

            If isEmbedded = False Then

                Dim inParams As System.Management.ManagementBaseObject = Nothing
                inParams = PrivateLateBoundObject.GetMethodParameters("JoinDomainOrWorkgroup")
                inParams("AccountOU") = AccountOU
                inParams("FJoinOptions") = FJoinOptions
                inParams("Name") = Name
                inParams("Password") = Password
                inParams("UserName") = UserName

                ' Nothing as the third argument means default InvokeMethodOptions.
                Dim outParams As System.Management.ManagementBaseObject = PrivateLateBoundObject.InvokeMethod("JoinDomainOrWorkgroup", inParams, Nothing)
                Return System.Convert.ToUInt32(outParams.Properties("ReturnValue").Value)
            Else
                Return System.Convert.ToUInt32(0)
            End If

        End Function

        ''' <summary>
        ''' Same pattern as JoinDomainOrWorkgroup with the Rename method's three parameters; an
        ''' embedded wrapper returns 0 without calling WMI.
        ''' </summary>
        Public Function Rename( _
                        ByVal Name As String, _
                        ByVal Password As String, _
                        ByVal UserName As String) _
                        As UInteger

            If isEmbedded = False Then
                Dim inParams As System.Management.ManagementBaseObject = Nothing
                inParams = PrivateLateBoundObject.GetMethodParameters("Rename")
                inParams("Name") = Name
                inParams("Password") = Password
                inParams("UserName") = UserName

                Dim outParams As System.Management.ManagementBaseObject = PrivateLateBoundObject.InvokeMethod("Rename", inParams, Nothing)
                Return System.Convert.ToUInt32(outParams.Properties("ReturnValue").Value)
            Else
                Return System.Convert.ToUInt32(0)
            End If

        End Function

        ''' <summary>
        ''' Same pattern; Time is sent as the 25-character DMTF string produced by ToDmtfDateTime,
        ''' carrying the local offset for that moment.
        ''' </summary>
        Public Function SetPowerState( _
                        ByVal PowerState As UShort, _
                        ByVal Time As DateTime) _
                        As UInteger

            If isEmbedded = False Then
                Dim inParams As System.Management.ManagementBaseObject = Nothing
                inParams = PrivateLateBoundObject.GetMethodParameters("SetPowerState")
                inParams("PowerState") = PowerState
                inParams("Time") = ToDmtfDateTime(Time)

                Dim outParams As System.Management.ManagementBaseObject = PrivateLateBoundObject.InvokeMethod("SetPowerState", inParams, Nothing)
                Return System.Convert.ToUInt32(outParams.Properties("ReturnValue").Value)
            Else
                Return System.Convert.ToUInt32(0)
            End If

        End Function

        ''' <summary>
        ''' Same pattern with the UnjoinDomainOrWorkgroup parameters; an embedded wrapper again
        ''' returns 0 without any call.
        ''' </summary>
        Public Function UnjoinDomainOrWorkgroup( _
                        ByVal FUnjoinOptions As UInteger, _
                        ByVal Password As String, _
                        ByVal UserName As String) _
                        As UInteger

            If isEmbedded = False Then
                Dim inParams As System.Management.ManagementBaseObject = Nothing
                inParams = PrivateLateBoundObject.GetMethodParameters("UnjoinDomainOrWorkgroup")
                inParams("FUnjoinOptions") = FUnjoinOptions
                inParams("Password") = Password
                inParams("UserName") = UserName

                Dim outParams As System.Management.ManagementBaseObject = PrivateLateBoundObject.InvokeMethod("UnjoinDomainOrWorkgroup", inParams, Nothing)
                Return System.Convert.ToUInt32(outParams.Properties("ReturnValue").Value)
            Else
                Return System.Convert.ToUInt32(0)
            End If

        End Function

        ''' <summary>
        ''' Adapts a ManagementObjectCollection to ICollection of ComputerSystem wrappers without
        ''' copying it: Count and enumeration go to the inner collection, and each element is
        ''' wrapped only when read.
        ''' </summary>
        Public Class ComputerSystemCollection
            Implements ICollection

            Private privColObj As ManagementObjectCollection

            Public Sub New(ByVal objCollection As ManagementObjectCollection)
                privColObj = objCollection
            End Sub

            Public Overridable ReadOnly Property Count() As Integer Implements ICollection.Count
                Get
                    Return privColObj.Count
                End Get
            End Property

            Public Overridable ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
                Get
                    Return privColObj.IsSynchronized
                End Get
            End Property

            ''' <summary>
            ''' Returns the wrapper itself rather than anything from the inner collection.
            ''' </summary>
            Public Overridable ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
                Get
                    Return Me
                End Get
            End Property

            ''' <summary>
            ''' Works in two passes: the inner CopyTo first writes the raw ManagementObjects into
            ''' array starting at index, then each of those slots is replaced by a ComputerSystem
            ''' around it. The array must accept both types, such as an Object array; with index 2
            ''' and three results, slots 2, 3 and 4 are rewritten.
            ''' </summary>
            Public Overridable Sub CopyTo(ByVal array As Global.System.Array, ByVal index As Integer) Implements ICollection.CopyTo
                privColObj.CopyTo(array, index)
                Dim nCtr As Integer
                For nCtr = index To index + privColObj.Count - 1
                    array.SetValue(New ComputerSystem(CType(array.GetValue(nCtr), System.Management.ManagementObject)), nCtr)
                Next nCtr
            End Sub

            ''' <summary>
            ''' Each call wraps a new enumerator from the inner collection.
            ''' </summary>
            Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return New ComputerSystemEnumerator(privColObj.GetEnumerator())
            End Function

            ''' <summary>
            ''' Forwards MoveNext and Reset to the WMI enumerator and wraps only on Current.
            ''' </summary>
            Public Class ComputerSystemEnumerator
                Implements IEnumerator

                Private privObjEnum As ManagementObjectCollection.ManagementObjectEnumerator

                Public Sub New(ByVal objEnum As ManagementObjectCollection.ManagementObjectEnumerator)
                    privObjEnum = objEnum
                End Sub

                ''' <summary>
                ''' Builds a new ComputerSystem on every read, so reading Current twice gives two
                ''' distinct wrappers over the same ManagementObject, each with its own AutoCommit
                ''' setting.
                ''' </summary>
                Public Overridable ReadOnly Property Current() As Object Implements IEnumerator.Current
                    Get
                        Return New ComputerSystem(CType(privObjEnum.Current, System.Management.ManagementObject))
                    End Get
                End Property

                Public Overridable Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                    Return privObjEnum.MoveNext
                End Function

                Public Overridable Sub Reset() Implements IEnumerator.Reset
                    privObjEnum.Reset()
                End Sub

            End Class 'ComputerSystemEnumerator 

        End Class 'ComputerSystemCollection 

        ''' <summary>
        ''' Members carry the integer values WMI stores; NULL_ENUM_VALUE follows the last real value
        ''' and is what the getter returns for a null.
        ''' </summary>
        Public Enum AdminPasswordStatusValues
            Disabled = 0
            Enabled = 1
            Not_Implemented = 2
            Unknown0 = 3
            NULL_ENUM_VALUE = 4
        End Enum

        Public Enum BootOptionOnLimitValues
            Reserved = 0
            Operating_system = 1
            System_utilities = 2
            Do_not_reboot = 3
            NULL_ENUM_VALUE = 4
        End Enum

        Public Enum BootOptionOnWatchDogValues
            Reserved = 0
            Operating_system = 1
            System_utilities = 2
            Do_not_reboot = 3
            NULL_ENUM_VALUE = 4
        End Enum

        ''' <summary>
        ''' This enum, like the other enclosure-state enums and ResetCapabilityValues, starts real
        ''' states at 1 and gives NULL_ENUM_VALUE the free value 0.
        ''' </summary>
        Public Enum ChassisBootupStateValues
            Other0 = 1
            Unknown0 = 2
            Safe = 3
            Warning = 4
            Critical = 5
            Non_recoverable = 6
            NULL_ENUM_VALUE = 0
        End Enum

        Public Enum DomainRoleValues
            Standalone_Workstation = 0
            Member_Workstation = 1
            Standalone_Server = 2
            Member_Server = 3
            Backup_Domain_Controller = 4
            Primary_Domain_Controller = 5
            NULL_ENUM_VALUE = 6
        End Enum

        Public Enum FrontPanelResetStatusValues
            Disabled = 0
            Enabled = 1
            Not_Implemented = 2
            Unknown0 = 3
            NULL_ENUM_VALUE = 4
        End Enum

        Public Enum KeyboardPasswordStatusValues
            Disabled = 0
            Enabled = 1
            Not_Implemented = 2
            Unknown0 = 3
            NULL_ENUM_VALUE = 4
        End Enum

        ''' <summary>
        ''' Used element by element by PowerManagementCapabilities, whose getter has no null branch,
        ''' so NULL_ENUM_VALUE, 8, is never produced by it.
        ''' </summary>
        Public Enum PowerManagementCapabilitiesValues
            Unknown0 = 0
            Not_Supported = 1
            Disabled = 2
            Enabled = 3
            Power_Saving_Modes_Entered_Automatically = 4
            Power_State_Settable = 5
            Power_Cycling_Supported = 6
            Timed_Power_On_Supported = 7
            NULL_ENUM_VALUE = 8
        End Enum

        Public Enum PowerOnPasswordStatusValues
            Disabled = 0
            Enabled = 1
            Not_Implemented = 2
            Unknown0 = 3
            NULL_ENUM_VALUE = 4
        End Enum

        ''' <summary>
        ''' Ten real states 0 to 9, then NULL_ENUM_VALUE at 10 for null.
        ''' </summary>
        Public Enum PowerStateValues
            Unknown0 = 0
            Full_Power = 1
            Power_Save_Low_Power_Mode = 2
            Power_Save_Standby = 3
            Power_Save_Unknown = 4
            Power_Cycle = 5
            Power_Off = 6
            Power_Save_Warning = 7
            Power_Save_Hibernate = 8
            Power_Save_Soft_Off = 9
            NULL_ENUM_VALUE = 10
        End Enum

        Public Enum PowerSupplyStateValues
            Other0 = 1
            Unknown0 = 2
            Safe = 3
            Warning = 4
            Critical = 5
            Non_recoverable = 6
            NULL_ENUM_VALUE = 0
        End Enum

        Public Enum ResetCapabilityValues
            Other0 = 1
            Unknown0 = 2
            Disabled = 3
            Enabled = 4
            Not_Implemented = 5
            NULL_ENUM_VALUE = 0
        End Enum

        Public Enum ThermalStateValues
            Other0 = 1
            Unknown0 = 2
            Safe = 3
            Warning = 4
            Critical = 5
            Non_recoverable = 6
            NULL_ENUM_VALUE = 0
        End Enum

        ''' <summary>
        ''' Real values 0 to 8, then NULL_ENUM_VALUE at 9 for null.
        ''' </summary>
        Public Enum WakeUpTypeValues
            Reserved = 0
            Other0 = 1
            Unknown0 = 2
            APM_Timer = 3
            Modem_Ring = 4
            LAN_Remote = 5
            Power_Switch = 6
            PCI_PME_ = 7
            AC_Power_Restored = 8
            NULL_ENUM_VALUE = 9
        End Enum

        ''' <summary>
        ''' Wraps the standard converter for a property's type and forwards every member to it,
        ''' changing only ConvertTo so that WMI nulls show as "NULL_ENUM_VALUE" or an empty string
        ''' instead of the default the getter substitutes. Its Type-taking constructor lets the
        ''' property descriptor pass in the type of the property the attribute is on.
        ''' </summary>
        Public Class WMIValueTypeConverter
            Inherits TypeConverter

            Private baseConverter As TypeConverter
            Private baseType As System.Type

            ''' <summary>
            ''' baseConverter is the converter TypeDescriptor already supplies for that type, for
            ''' example an EnumConverter for an enum property.
            ''' </summary>
            Public Sub New(ByVal inBaseType As System.Type)
                Me.baseConverter = TypeDescriptor.GetConverter(inBaseType)
                Me.baseType = inBaseType
            End Sub

            Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal srcType As Global.System.Type) As Boolean

                Return baseConverter.CanConvertFrom(context, srcType)

            End Function

            Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As Global.System.Type) As Boolean

                Return baseConverter.CanConvertTo(context, destinationType)

            End Function

            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As Global.System.Globalization.CultureInfo, ByVal value As Object) As Object

                Return baseConverter.ConvertFrom(context, culture, value)

            End Function

            Public Overrides Function CreateInstance(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal dictionary As Global.System.Collections.IDictionary) As Object

                Return baseConverter.CreateInstance(context, dictionary)

            End Function

            Public Overrides Function GetCreateInstanceSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return baseConverter.GetCreateInstanceSupported(context)

            End Function

            Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributeVar() As Global.System.Attribute) As System.ComponentModel.PropertyDescriptorCollection

                Return baseConverter.GetProperties(context, value, attributeVar)

            End Function

            Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return baseConverter.GetPropertiesSupported(context)

            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Return baseConverter.GetStandardValues(context)

            End Function

            Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return baseConverter.GetStandardValuesExclusive(context)

            End Function

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return baseConverter.GetStandardValuesSupported(context)

            End Function

            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As Global.System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Global.System.Type) As Object
                ' Three cases by type: enums, Boolean, and everything else. The null tests call
                ' the descriptor's ShouldSerializeValue, which reaches this class's private
                ' ShouldSerialize method for the property, so the answer follows the matching
                ' Is...Null property. With a Nothing context no null handling happens.
                If (baseType.BaseType Is GetType(System.Enum)) Then
                    ' Converting an enum to its own type returns it unchanged.
                    If (value.GetType Is destinationType) Then
                        Return value
                    End If
                    ' With Option Strict Off, value = Nothing compares with the type's default, so
                    ' for an enum it holds when the value is 0; with nothing to serialize, that is
                    ' a null in enums whose NULL_ENUM_VALUE is 0. For enums whose null value is 4,
                    ' 6, 8, 9 or 10, that value is itself named NULL_ENUM_VALUE, so the base
                    ' converter produces the same text.
                    If ((value = Nothing) _
                                AndAlso ((Not (context) Is Nothing) _
                                AndAlso (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) = False))) Then
                        Return "NULL_ENUM_VALUE"
                    End If
                    Return baseConverter.ConvertTo(context, culture, value, destinationType)
                End If
                ' A null Boolean reads as False, so a False value whose property has nothing to
                ' serialize is shown as an empty string instead.
                If ((Me.baseType Is GetType(Boolean)) _
                            AndAlso (Me.baseType.BaseType Is GetType(System.ValueType))) Then
                    If ((value = Nothing) _
                                AndAlso ((Not (context) Is Nothing) _
                                AndAlso (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) = False))) Then
                        Return ""
                    End If
                    Return baseConverter.ConvertTo(context, culture, value, destinationType)
                End If
                ' Every other type, such as the numeric properties, shows an empty string whenever
                ' its property has nothing to serialize, whatever the value, since their getters
                ' turn nulls into 0.
                If ((Not (context) Is Nothing) _
                            AndAlso (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) = False)) Then
                    Return ""
                End If
                Return baseConverter.ConvertTo(context, culture, value, destinationType)

            End Function

        End Class

        ''' <summary>
        ''' Read-only view of the WMI system properties, those named with two leading underscores,
        ''' of the object it was built over; ExpandableObjectConverter lets a property grid show it
        ''' as an expandable node under SystemProperties.
        ''' </summary>
        <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
        Public Class ManagementSystemProperties

            ''' <summary>
            ''' Holds the same object as the outer wrapper's curObj, the embedded object included;
            ''' it is a separate field from the outer class's PrivateLateBoundObject.
            ''' </summary>
            Private PrivateLateBoundObject As System.Management.ManagementBaseObject

            Public Sub New(ByVal ManagedObject As System.Management.ManagementBaseObject)
                PrivateLateBoundObject = ManagedObject
            End Sub

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property GENUS() As Integer
                Get
                    ' Each getter reads one system property by name and casts it; a missing value
                    ' comes back as Nothing or, for the Integer ones, as 0.
                    Return CType(PrivateLateBoundObject("__GENUS"), Integer)
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property [CLASS]() As String
                Get
                    Return CType(PrivateLateBoundObject("__CLASS"), String)
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property SUPERCLASS() As String
                Get
                    Return CType(PrivateLateBoundObject("__SUPERCLASS"), String)
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property DYNASTY() As String
                Get
                    Return CType(PrivateLateBoundObject("__DYNASTY"), String)
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property RELPATH() As String
                Get
                    ' The relative path without server and namespace, in the Class.Key="value"
                    ' shape ConstructPath also produces.
                    Return CType(PrivateLateBoundObject("__RELPATH"), String)
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property PROPERTY_COUNT() As Integer
                Get
                    Return CType(PrivateLateBoundObject("__PROPERTY_COUNT"), Integer)
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property DERIVATION() As String()
                Get
                    ' The same parent-class list CheckIfProperClass scans when the class name does
                    ' not match directly.
                    Return CType(PrivateLateBoundObject("__DERIVATION"), String())
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property SERVER() As String
                Get
                    Return CType(PrivateLateBoundObject("__SERVER"), String)
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property [NAMESPACE]() As String
                Get
                    Return CType(PrivateLateBoundObject("__NAMESPACE"), String)
                End Get
            End Property

            <System.ComponentModel.Browsable(True)> _
            Public ReadOnly Property PATH() As String
                Get
                    ' The full object path including server and namespace; EnsureLocatable is what
                    ' asks WMI to supply it for enumeration and query results.
                    Return CType(PrivateLateBoundObject("__PATH"), String)
                End Get
            End Property

        End Class

    End Class 'ComputerSystem 
End Namespace
