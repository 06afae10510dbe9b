' Represents a pin as an index and a name with the text form "index:name", and exposes it to COM
' under fixed class, interface and events identifiers. Index -1 with an empty name marks the empty
' pin, as built by Empty and tested by IsEmpty.
Namespace PT.Media
<ComClass(PinInfo.ClassId, PinInfo.InterfaceId, PinInfo.EventsId)>
Public Class PinInfo
    Implements IEquatable(Of PinInfo)
    Public Const ClassId As String = "0659DEDB-E894-4f78-9179-911E3DAB0CAF"
    Public Const InterfaceId As String = "97311417-AFE1-43f0-BA03-116D42B51E2E"
    Public Const EventsId As String = "E7B8B7EF-CC09-4c66-8CC0-3B23794B80DB"
    Private mintIndex As Integer = -1
    Private mstrName As String = ""
    Public Property Index() As Integer
        Get
            Return mintIndex
        End Get
        Set(ByVal value As Integer)
            mintIndex = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            mstrName = value
        End Set
    End Property

    ''' <summary>
    ''' Parses "index:name": "2:Capture" gives 2 and "Capture", "3" gives 3 with an empty name, and
    ''' "x:Out" gives 0 because a failed TryParse writes 0. Only the text between the first and
    ''' second colon becomes the name, so "1:a:b" gives "a"; null or empty input gives the empty
    ''' pin.
    ''' </summary>
    Public Sub New(ByVal FromString As String)

        If String.IsNullOrEmpty(FromString) Then
            Index = -1
            Name = ""
            Exit Sub
        ElseIf FromString.Split(":"c).Length >= 1 Then
            Integer.TryParse(FromString.Split(":"c)(0), Index)
        End If

        If FromString.Split(":"c).Length >= 2 Then
            Name = FromString.Split(":"c)(1)
        End If

    End Sub
    Public Sub New(ByVal Index As Integer, ByVal Name As String)
        Me.Index = Index
        Me.Name = Name
    End Sub
    Public Overloads Function IsEmpty() As Boolean
        If Index = -1 And Name = "" Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' obj must not be Nothing, because its fields are read without a check.
    ''' </summary>
    Public Overloads Shared Function IsEmpty(ByVal obj As PinInfo) As Boolean
        If obj.Index = -1 And obj.Name = "" Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Equal only when both Index and Name match; Nothing is never equal.
    ''' </summary>
    Public Overloads Function Equals(ByVal obj As PinInfo) As Boolean Implements IEquatable(Of PinInfo).Equals
        If obj Is Nothing Then
            Return False
        End If
        If obj.Index = Index And obj.Name = Name Then
            Return True
        End If
        Return False
    End Function
    Public Shared ReadOnly Property Empty() As PinInfo
        Get
            Return New PinInfo(-1, "")
        End Get
    End Property
    ''' <summary>
    ''' Round-trips through the string constructor unless the name contains a colon.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Index & ":" & Name
    End Function
End Class
End Namespace
