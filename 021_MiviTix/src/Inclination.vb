' Holds one inclination reading with its display settings and turns changes into events. Code in
' this assembly pushes readings through SetValue and SetEnabled, which raise InclinationChanged.
' Reading Value first raises ValueRequest, so a handler can refresh the field before it is
' returned. VoltageRange and Record raise their own events on change. Zero only raises
' ZeroInclination and leaves any zeroing to its handler.
Imports System.Runtime.InteropServices

<ComVisible(True), ComSourceInterfaces(GetType(IPropertyChangedEvents)), Guid("F4E69B64-0C2F-47ea-A857-014B75F56D24")> _
Public Class Inclination
  Inherits System.ComponentModel.Component
  Implements IInclination

#Region "Class Members"
  <ComVisible(False)> Private mbolEnabled As Boolean = False
  <ComVisible(False)> Friend mbolRecord As Boolean = False
  <ComVisible(False)> Private msngValue As Single = 0
  <ComVisible(False)> Private mintDecimalPlaces As Integer = 1
  <ComVisible(False)> Private msngMaxValue As Single = 5
  <ComVisible(False)> Private msngMinValue As Single = -5
  <ComVisible(False)> Private menuVoltageRange As IInclination.InclinationVoltageRange = IInclination.InclinationVoltageRange.ZeroToFive
#End Region

#Region "Class Events"
  Public Event InclinationChanged As PropertyChangedDelegate
  Friend Event ZeroInclination()
  ''' <summary>
  ''' These two events are not public, so only code in this assembly can handle them.
  ''' </summary>
  Friend Event ValueRequest()
  Public Event RecordChanged()
  Public Event VoltageChanged()
#End Region

#Region "Class Properties"
  Public Property DecimalPlaces() As Integer Implements IInclination.DecimalPlaces
    Get
      Return mintDecimalPlaces
    End Get
    Set(ByVal Value As Integer)
      ' Values outside 0 to 2 are dropped without error and the old setting stays, so ValueString
      ' only meets 0, 1 or 2.
      If mintDecimalPlaces <> Value Then
        If Value >= 0 And Value <= 2 Then
          mintDecimalPlaces = Value
        End If
      End If
    End Set
  End Property
#End Region

#Region "Class Methods"
  ''' <summary>
  ''' Raises InclinationChanged without changing state. Callers can use it to make listeners re-read
  ''' after changing properties that raise nothing, such as DecimalPlaces or MaxValue.
  ''' </summary>
  Public Sub PropertyChanged() Implements IInclination.PropertyChanged
    RaiseEvent InclinationChanged()
  End Sub
#End Region

#Region "Class Dynamic Properties"
  Public ReadOnly Property Enabled() As Boolean Implements IInclination.Enabled
    Get
      Return mbolEnabled
    End Get
  End Property

  Public WriteOnly Property SetEnabled() As Boolean
    Set(ByVal Value As Boolean)
      If mbolEnabled <> Value Then
        mbolEnabled = Value
        RaiseEvent InclinationChanged()
      End If
    End Set
  End Property

  Public Property VoltageRange() As IInclination.InclinationVoltageRange Implements IInclination.VoltageRange
    Get
      Return menuVoltageRange
    End Get
    Set(ByVal Value As IInclination.InclinationVoltageRange)
      If menuVoltageRange <> Value Then
        menuVoltageRange = Value
        RaiseEvent VoltageChanged()
      End If
    End Set
  End Property

  Public Property Value() As Single Implements IInclination.Value
    Get
      ' Handlers run synchronously before the return, so a handler that calls SetValue makes this
      ' read return the fresh reading.
      RaiseEvent ValueRequest()
      Return msngValue
    End Get
    Set(ByVal Value As Single)
      msngValue = Value
    End Set
  End Property

  Public WriteOnly Property SetValue() As Single
    Set(ByVal Value As Single)
      ' The check compares the raw input before clamping. With MaxValue 5 and a stored 5, setting
      ' 7 still passes, stores 5 again and raises InclinationChanged. Only the upper bound is
      ' applied.
      If msngValue <> Value Then
        If Value <= Me.MaxValue Then
          msngValue = Value
        Else
          msngValue = Me.MaxValue
        End If
        RaiseEvent InclinationChanged()
      End If
    End Set
  End Property

  Public Property MaxValue() As Single Implements IInclination.MaxValue
    Get
      Return msngMaxValue
    End Get
    Set(ByVal Value As Single)
      If msngMaxValue <> Value Then
        msngMaxValue = Value
      End If
    End Set
  End Property

  Public Property MinValue() As Single Implements IInclination.MinValue
    Get
      Return msngMinValue
    End Get
    Set(ByVal Value As Single)
      If msngMinValue <> Value Then
        msngMinValue = Value
      End If
    End Set
  End Property

  Public Property Record() As Boolean Implements IInclination.Record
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

  Public Sub Zero() Implements IInclination.Zero
    RaiseEvent ZeroInclination()
  End Sub

  Public ReadOnly Property ValueString() As String Implements IInclination.ValueString
    Get
      ' With 1 decimal place, a value of 3.456 gives "3.5 deg  ". The format keeps the unit text
      ' and two trailing spaces.
      Select Case mintDecimalPlaces
        Case 0
          Return msngValue.ToString("0 deg  ")
        Case 1
          Return msngValue.ToString("0.0 deg  ")
        Case Else
          Return msngValue.ToString("0.00 deg  ")
      End Select
    End Get
  End Property
#End Region
End Class
