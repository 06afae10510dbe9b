' Holds one pressure reading with its unit, display precision and voltage range, and signals
' changes to listeners. Code in this assembly writes readings through SetValue and SetEnabled,
' which raise PressureChanged. Value is read-only and raises ValueRequest before returning, so a
' handler can refresh it first. ValueString formats the stored number by DecimalPlaces and Units.
' VoltageRange and Record raise their own events, while Units and MaxValue raise none.
Imports System.Runtime.InteropServices

<Guid("4F1F85EF-7B6C-45f7-8E1D-41115855EF65"), ComVisible(True), ComSourceInterfaces(GetType(IPropertyChangedEvents))> _
Public Class Pressure
  Inherits System.ComponentModel.Component
  Implements IPressure

#Region "Class Members"
  <ComVisible(False)> Private mbolEnabled As Boolean = False
  ''' <summary>
  ''' This field is Friend, so code in this assembly can write it directly and skip the
  ''' RecordChanged event that the Record setter raises.
  ''' </summary>
  <ComVisible(False)> Friend mbolRecord As Boolean = False
  <ComVisible(False)> Private mintDecimalPlaces As Integer = 1
  <ComVisible(False)> Private msngValue As Single = 0
  ''' <summary>
  ''' MaxValue starts at 0, so any positive SetValue is clamped until MaxValue is set: SetValue 12.5
  ''' stores 0. Set MaxValue before pushing readings.
  ''' </summary>
  <ComVisible(False)> Private msngMaxValue As Single = 0
  <ComVisible(False)> Private menuUnits As IPressure.PressureUnits = IPressure.PressureUnits.PSI
  <ComVisible(False)> Private menuVoltageRange As IPressure.PressureVoltageRange = IPressure.PressureVoltageRange.ZeroToFive
#End Region

#Region "Class Events"
  Public Event PressureChanged As PropertyChangedDelegate
  Friend Event ValueRequest()
  Public Event RecordChanged()
  Public Event VoltageChanged()
  Public Event ZeroPressureChanged()
#End Region

#Region "Class Methods"
  Public Sub PropertyChanged() Implements IPressure.PropertyChanged
    RaiseEvent PressureChanged()
  End Sub
#End Region

#Region "Class Dynamic Properties"
  Public ReadOnly Property Enabled() As Boolean Implements IPressure.Enabled
    Get
      Return mbolEnabled
    End Get
  End Property

  Public WriteOnly Property SetEnabled() As Boolean
    Set(ByVal Value As Boolean)
      If mbolEnabled <> Value Then
        mbolEnabled = Value
        RaiseEvent PressureChanged()
      End If
    End Set
  End Property

  Public Property VoltageRange() As IPressure.PressureVoltageRange Implements IPressure.VoltageRange
    Get
      Return menuVoltageRange
    End Get
    Set(ByVal Value As IPressure.PressureVoltageRange)
      If menuVoltageRange <> Value Then
        menuVoltageRange = Value
        RaiseEvent VoltageChanged()
      End If
    End Set
  End Property

  Public ReadOnly Property Value() As Single Implements IPressure.Value
    Get
      ' Any handler runs synchronously first, so one that calls SetValue makes this read return
      ' the refreshed number.
      RaiseEvent ValueRequest()
      Return msngValue
    End Get
  End Property

  Public WriteOnly Property SetValue() As Single
    Set(ByVal Value As Single)
      If msngValue <> Value Then
        ' Clamping happens after the change check. With MaxValue 10 and a stored 10, input 15
        ' still stores 10 and raises PressureChanged. No lower bound is applied.
        If Value <= Me.MaxValue Then
          msngValue = Value
        Else
          msngValue = Me.MaxValue
        End If
        RaiseEvent PressureChanged()
      End If
    End Set
  End Property

  Public Property MaxValue() As Single Implements IPressure.MaxValue
    Get
      Return msngMaxValue
    End Get
    Set(ByVal Value As Single)
      If msngMaxValue <> Value Then
        msngMaxValue = Value
      End If
    End Set
  End Property

  Public Property Record() As Boolean Implements IPressure.Record
    Get
      Return mbolRecord
    End Get
    Set(ByVal Value As Boolean)
      If mbolRecord <> Value Then
        mbolRecord = Value
        RaiseEvent RecordChanged()
      End If
    End Set
  End Property

  Public Property DecimalPlaces() As Integer Implements IPressure.DecimalPlaces
    Get
      Return mintDecimalPlaces
    End Get
    Set(ByVal Value As Integer)
      ' Out-of-range precision such as 3 or -1 is ignored silently, and the previous setting
      ' stays.
      If mintDecimalPlaces <> Value Then
        If Value >= 0 And Value <= 2 Then
          mintDecimalPlaces = Value
        End If
      End If
    End Set
  End Property

  Public ReadOnly Property ValueString() As String Implements IPressure.ValueString
    Get
      ' Case Else serves 2 places. For example, 14.7 with 1 place gives "14.7 psi  " for PSI or
      ' "14.7 bars  " for Bars. Any other unit gets the bare number.
      Select Case mintDecimalPlaces
        Case 0
          If Units = IPressure.PressureUnits.PSI Then
            Return msngValue.ToString("0 psi  ")
          ElseIf Units = IPressure.PressureUnits.Bars Then
            Return msngValue.ToString("0 bars  ")
          Else
            Return msngValue.ToString("0")
          End If
        Case 1
          If Units = IPressure.PressureUnits.PSI Then
            Return msngValue.ToString("0.0 psi  ")
          ElseIf Units = IPressure.PressureUnits.Bars Then
            Return msngValue.ToString("0.0 bars  ")
          Else
            Return msngValue.ToString("0.0")
          End If
        Case Else
          If Units = IPressure.PressureUnits.PSI Then
            Return msngValue.ToString("0.00 psi  ")
          ElseIf Units = IPressure.PressureUnits.Bars Then
            Return msngValue.ToString("0.00 bars  ")
          Else
            Return msngValue.ToString("0.00")
          End If
      End Select
    End Get
  End Property

  Public Property Units() As IPressure.PressureUnits Implements IPressure.Units
    Get
      Return menuUnits
    End Get
    Set(ByVal Value As IPressure.PressureUnits)
      ' Changing units only relabels the output; the stored number is not converted. No event is
      ' raised, so listeners learn of the change only after PropertyChanged.
      If menuUnits <> Value Then
        menuUnits = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Only raises ZeroPressureChanged; any zeroing of the reading is left to its handler.
  ''' </summary>
  Public Sub ZeroPressure() Implements IPressure.ZeroPressure
    RaiseEvent ZeroPressureChanged()
  End Sub
#End Region
End Class
