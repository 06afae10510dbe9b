''' <summary>
''' Tracks a page count and the current page and raises PagesChanged when either changes. Both
''' setters are limited to this assembly, so outside code and COM clients can only read them or call
''' PropertyChanged to force a notification.
''' </summary>
<Runtime.InteropServices.ComSourceInterfaces(GetType(IPropertyChangedEvents)), Runtime.InteropServices.Guid("5CF2C675-515C-4fc4-9BA5-22B705E9E56C"), Runtime.InteropServices.ComVisible(True)> _
Public Class Pages
  Inherits System.ComponentModel.Component
  Implements IPages

#Region "Class Members"
  <Runtime.InteropServices.ComVisible(False)> Private mintCount As Integer = 1
  <Runtime.InteropServices.ComVisible(False)> Private mintPage As Integer = 1
#End Region

#Region "Class Events"
  Public Event PagesChanged As PropertyChangedDelegate
#End Region

  ''' <summary>
  ''' A Friend constructor means only code in this assembly can create instances with New.
  ''' </summary>
  Friend Sub New()
  End Sub

#Region "Class Methods"
  Public Sub PropertyChanged() Implements IPages.PropertyChanged
    RaiseEvent PagesChanged()
  End Sub
#End Region

#Region "Class Properties"
  Public ReadOnly Property Count() As Integer Implements IPages.Count
    Get
      Return mintCount
    End Get
  End Property

  Protected Friend Property SetCount() As Integer
    Get
      Return mintCount
    End Get
    Set(ByVal Value As Integer)
      If mintCount <> Value Then
        mintCount = Value
        RaiseEvent PagesChanged()
      End If
    End Set
  End Property

  Public Property Page() As Integer
    Get
      Return mintPage
    End Get
    Friend Set(ByVal Value As Integer)
      ' Page is not checked against Count, so page 3 with Count 2 is stored as given.
      If mintPage <> Value Then
        mintPage = Value
        RaiseEvent PagesChanged()
      End If
    End Set
  End Property
#End Region
End Class
