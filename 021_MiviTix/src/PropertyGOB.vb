Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports PT.Logging
Imports PT.Errors.ErrorHandler


''' <summary>
''' Overlay compensation settings. Setters raise CompensationChanged only when the value
''' actually changes.
''' </summary>
<Guid("3C2C3D4F-FC77-4979-BDCD-BCA42C7F7500"), ComVisible(True), ComSourceInterfaces(GetType(IPropertyChangedEvents))> _
Public Class OverlayCompensation
    Inherits System.ComponentModel.Component
    Implements IOverlayCompensation

#Region "Windows NOT Visible variables"
    <ComVisible(False)> Private mbolEnabled As Boolean = False
    <ComVisible(False)> Private msngValue As Single = 0.0
#End Region

#Region "Public properties/events/methods visible through the COM interface"
#Region "Delegates section for OverlayCompensation through COM"
    'PropertyChangedDelegate is a "catch all", capable of handling ALL property changes at once
    Event CompensationChanged As PropertyChangedDelegate
#End Region

#Region "Constructors/Destructors section for OverlayCompensation"
    ''' <summary>
    ''' Friend, so only code in this assembly can create one.
    ''' </summary>
    Friend Sub New(ByVal Enabled As Boolean, ByVal Value As Single)
        MyBase.New
        mbolEnabled = Enabled
        msngValue = Value
    End Sub
#End Region

#Region "Methods section for OverlayCompensation"
    Public Sub PropertyChanged() Implements IPropertyChangedEvents.PropertyChanged
    End Sub
#End Region

#Region "Properties section for OverlayCompensation through COM"
    Public Property Value() As Single Implements IOverlayCompensation.Value
        Get
            Return msngValue
        End Get
        Set(ByVal Value As Single)
            ' Assigning the current value again raises no event.
            If msngValue = Value Then Exit Property
            'if changed, set the new value and
            msngValue = Value
            'Use the is the GOB inteneded to this property changed event to notify Attached devices of the change
            RaiseEvent CompensationChanged()
        End Set
    End Property

    Public Property Enabled() As Boolean Implements IOverlayCompensation.Enabled
        Get
            Enabled = mbolEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value = mbolEnabled Then Exit Property
            'if changed, set the new value and
            mbolEnabled = Value
            'Use the is the GOB inteneded to this property changed event to notify Attached devices of the change
            RaiseEvent CompensationChanged()
        End Set
    End Property
#End Region
#End Region
End Class

''' <summary>
''' Lateral flag that can be turned on only while Enabled. Enabled is set from inside this
''' assembly through SetEnabled.
''' </summary>
<ComVisible(True), ComSourceInterfaces(GetType(IPropertyChangedEvents)), Guid("B18909BA-18EF-4703-AA65-0250D3CE0ECA")> _
Public Class LateralInfo
    Implements COMInterop.ILateralInfo

#Region "Windows NOT Visible variables"
    <ComVisible(False)> Private mbolEnabled As Boolean = False
    <ComVisible(False)> Private mbolValue As Boolean = False
#End Region

#Region "Public properties/events/methods visible through the COM interface"

#Region "Delegates section for LateralInfo through COM"
    'PropertyChangedDelegate is a "catch all", capable of handling ALL property changes at once
    Event LateralChanged As PropertyChangedDelegate
#End Region

#Region "Properties section for LateralInfo"
    ''' <summary>
    ''' Disabling does not clear a stored True Value; it is reset only by the next Value
    ''' assignment made while disabled. LateralChanged is raised on a real change.
    ''' </summary>
    Friend WriteOnly Property SetEnabled() As Boolean
        Set(ByVal Value As Boolean)
            If mbolEnabled = Value Then Exit Property
            'if changed, set the new value and
            mbolEnabled = Value
            'Use the is the GOB inteneded to this property changed event to notify Attached devices of the change
            RaiseEvent LateralChanged()
        End Set
    End Property
    Public ReadOnly Property Enabled() As Boolean Implements ILateralInfo.Enabled
        Get
            Return mbolEnabled
        End Get
    End Property
    Public Property Value() As Boolean Implements ILateralInfo.Value
        Get
            Return mbolValue
        End Get
        Set(ByVal Value As Boolean)
            ' While disabled, any assignment stores False and raises no event, so Value can
            ' become True only while Enabled.
            If mbolEnabled Then
                If mbolValue = Value Then Exit Property
                'if changed, set the new value and
                mbolValue = Value
                'Use this GOB property changed event to notify Attached devices
                RaiseEvent LateralChanged()
            Else
                mbolValue = False
            End If
        End Set
    End Property
#End Region

#End Region
#Region "Methods section for LateralInfo"
    ''' <summary>
    ''' Raises LateralChanged without any value change, so listeners can be made to refresh.
    ''' </summary>
    Public Sub PropertyChanged() Implements IPropertyChangedEvents.PropertyChanged
        RaiseEvent LateralChanged()
    End Sub
#End Region

End Class

''' <summary>
''' Volume reading and its display settings. VolumeChanged covers value, units, enabled and
''' TicksPerUnit; Record has its own RecordChanged event, and DecimalPlaces raises neither.
''' </summary>
<Guid("5A27BDA6-FE44-4b3c-9201-7436B443EA8E"), ComVisible(True), ComSourceInterfaces(GetType(IPropertyChangedEvents))> _
Public Class Volume
    Inherits System.ComponentModel.Component
    Implements COMInterop.IVolume

#Region "Windows NOT Visible variables"
    <ComVisible(False)> Private mbolEnabled As Boolean = False
    ''' <summary>
    ''' Friend, so code in this assembly can set Record without raising RecordChanged.
    ''' </summary>
    <ComVisible(False)> Friend mbolRecord As Boolean = False
    <ComVisible(False)> Private msngValue As Single = 0.0
    <ComVisible(False)> Private mintDecimalPlaces As Integer = 1
    <ComVisible(False)> Private mintTicksperUnit As Integer = 0
    <ComVisible(False)> Private menuUnits As IVolume.VolumeUnits = IVolume.VolumeUnits.Gallons
#End Region

#Region "Public properties/events/methods visible through the COM interface for VOLUME"

#Region "Delegates section for Volume through COM"
    'PropertyChangedDelegate is a "catch all", capable of handling ALL property changes at once
    Event VolumeChanged As PropertyChangedDelegate
    Public Delegate Sub RecordChangedEventHandler()
    Event RecordChanged As RecordChangedEventHandler
#End Region

#Region "Constructors/Destructors sections for Volume"
    ''' <summary>
    ''' Friend, so instances are created only inside this assembly.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        mbolEnabled = False
        msngValue = 0
        menuUnits = IVolume.VolumeUnits.Gallons
    End Sub

#End Region

#Region "Methods section for VOLUME"
    ''' <summary>
    ''' Raises VolumeChanged without any value change, so listeners can be made to refresh.
    ''' </summary>
    Public Sub PropertyChanged() Implements IPropertyChangedEvents.PropertyChanged
        RaiseEvent VolumeChanged()
    End Sub
#End Region

#Region "Properties section for Volume"
    Public ReadOnly Property Enabled() As Boolean Implements COMInterop.IVolume.Enabled
        Get
            Enabled = mbolEnabled
        End Get
    End Property
    ''' <summary>
    ''' Public but not part of IVolume; through the interface Enabled is read-only.
    ''' </summary>
    Public WriteOnly Property SetEnabled() As Boolean
        Set(ByVal Value As Boolean)
            If Value = mbolEnabled Then Exit Property
            'if changed, set the new value and
            mbolEnabled = Value
            'Use the is the GOB inteneded to this property changed event to notify Attached devices of the change
            RaiseEvent VolumeChanged()
        End Set
    End Property
    Public Property Units() As IVolume.VolumeUnits Implements COMInterop.IVolume.Units
        Get
            Units = menuUnits
        End Get
        Set(ByVal Value As IVolume.VolumeUnits)
            If Value = menuUnits Then Exit Property
            'if changed, set the new value and
            menuUnits = Value
            'Use the is the GOB inteneded to this property changed event to notify Attached devices of the change
            RaiseEvent VolumeChanged()
        End Set
    End Property
    ''' <summary>
    ''' Updates the value without raising VolumeChanged and without the range check in Value, so
    ''' negative values are accepted here.
    ''' </summary>
    Public WriteOnly Property SetValue() As Single
        Set(ByVal Value As Single)
            If msngValue = Value Then Exit Property
            'if changed, set the new value and
            msngValue = Value
        End Set
    End Property
    Public Property Value() As Single Implements COMInterop.IVolume.Value
        Get
            Return msngValue
        End Get
        Set(ByVal Value As Single)
            ' Negative values and NaN are ignored, because Not (Value >= 0) is True for NaN.
            ' Example: assigning -1 leaves the value as it was.
            If msngValue = Value Or Not (Value >= 0) Then Exit Property
            'if changed, set the new value and
            msngValue = Value
            'Use the is the GOB inteneded to this property changed event to notify Attached devices of the change
            RaiseEvent VolumeChanged()
        End Set
    End Property
    ''' <summary>
    ''' The format follows DecimalPlaces. The "gal  " and "liters  " suffixes carry two trailing
    ''' spaces, and other units get no suffix. Example: 7.26 gallons with 1 place gives "7.3 gal
    ''' ".
    ''' </summary>
    Public ReadOnly Property ValueString() As String Implements COMInterop.IVolume.ValueString
        Get
            Select Case mintDecimalPlaces
                Case 0
                    If menuUnits = IVolume.VolumeUnits.Gallons Then
                        Return msngValue.ToString("0") & " gal  "
                    ElseIf menuUnits = IVolume.VolumeUnits.Liters Then
                        Return msngValue.ToString("0") & " liters  "
                    Else
                        Return msngValue.ToString("0")
                    End If
                Case 1
                    If menuUnits = IVolume.VolumeUnits.Gallons Then
                        Return msngValue.ToString("0.0") & " gal  "
                    ElseIf menuUnits = IVolume.VolumeUnits.Liters Then
                        Return msngValue.ToString("0.0") & " liters  "
                    Else
                        Return msngValue.ToString("0.0")
                    End If
                Case 2
                    If menuUnits = IVolume.VolumeUnits.Gallons Then
                        Return msngValue.ToString("0.00") & " gal  "
                    ElseIf menuUnits = IVolume.VolumeUnits.Liters Then
                        Return msngValue.ToString("0.00") & " liters  "
                    Else
                        Return msngValue.ToString("0.00")
                    End If
                ' Not reachable through DecimalPlaces, which allows only 0 to 2; it falls back
                ' to one place, like the default.
                Case Else
                    If menuUnits = IVolume.VolumeUnits.Gallons Then
                        Return msngValue.ToString("0.0") & " gal  "
                    ElseIf menuUnits = IVolume.VolumeUnits.Liters Then
                        Return msngValue.ToString("0.0") & " liters  "
                    Else
                        Return msngValue.ToString("0.0")
                    End If
            End Select
        End Get
    End Property
    Public Property Record() As Boolean Implements COMInterop.IVolume.Record
        Get
            Return mbolRecord
        End Get
        Set(ByVal Value As Boolean)
            ' Raises RecordChanged, not VolumeChanged.
            If mbolRecord = Value Then Exit Property
            'if changed, set the new value and
            mbolRecord = Value
            'Use the is the GOB inteneded to this property changed event to notify Attached devices of the change
            RaiseEvent RecordChanged()

        End Set
    End Property
    Public Property TicksPerUnit() As Integer Implements COMInterop.IVolume.TicksPerUnit
        Get
            Return mintTicksperUnit
        End Get
        Set(ByVal Value As Integer)
            ' Any integer, including 0 or a negative one, is stored.
            If Value = mintTicksperUnit Then Exit Property
            'if changed, set the new value and
            mintTicksperUnit = Value
            'Use the IGOB intended GOB Property Changed Event to notify attached devices of the change
            RaiseEvent VolumeChanged()
        End Set
    End Property
    Public Property DecimalPlaces() As Integer Implements COMInterop.IVolume.DecimalPlaces
        Get
            Return mintDecimalPlaces
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 2 are ignored silently, and a valid change raises no event.
            If mintDecimalPlaces = Value Or Value < 0 Or Value > 2 Then Exit Property
            'if changed, set the new value and
            mintDecimalPlaces = Value
        End Set
    End Property
#End Region

#End Region
End Class
